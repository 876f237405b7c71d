' Adds, replaces and removes NTFS access rules for selected accounts on the file or folder held in
' SharedFolder. ReplaceSelectedModifierAccounts chooses the work by whether the path is a folder
' or a file, and by the traversal-mode flags. The per-target routines first load the path's access
' control into shared fields (_fileInfo, _fileSecurity, _directorySecurity, _inheritanceEnabled).
' They then pass each selected index or account to helpers that change the rule list. Non-local
' paths finally get ApplyInheritanceToPath with the inheritance state read at the start. Caught
' failures clear IsErrorFreeStatus, add to ErrorDescription and are logged through
' mGlob.WriteToLog.
Imports System.IO
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports NTFSManagerCommon


Partial Public Class PermissionManager

#Region "Private Variables"

#End Region
    ''' <summary>
    ''' Add selected account for file permission list.
    ''' </summary>
    Private Sub AddAccountsToFile()
        ' Builds one rule per entry of SelectedAccounts from the shared _rights and
        ' _accessControlType fields, which must be set before this runs. Each rule is applied
        ' through AddPermissionToFile against the security object loaded below.
        Dim modifieraccount As String

        Try
            ' The FileInfo and FileSecurity are loaded once and kept in class fields, so every
            ' account in the loop is passed the same objects.
            _fileInfo = New FileInfo(SharedFolder)
            _fileSecurity = File.GetAccessControl(SharedFolder, AccessControlSections.Access)
            ' A protected ACL means the file does not inherit from its parent. The flag is
            ' captured before any rule is added, so the state on entry is what reaches
            ' ApplyInheritanceToPath at the end.
            If _fileSecurity.AreAccessRulesProtected = True Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If
            For Each modifieraccount In SelectedAccounts
                _accountName = modifieraccount.Trim()
                Dim fsraddFile As FileSystemAccessRule

                SetStausTextnew(SharedFolder, _accountName, "Adding permissions for the selected accounts...", "")
                ' An empty result is treated as an unresolved account and sent to the error branch
                ' instead of building a rule.
                _accountSid = GetSidValue(_accountName, SharedFolder)
                If _accountSid <> String.Empty Then
                    'If path domain name and selected user account domain name is different, raise error and return
                    If Not IsAccountInSameDomain(SharedFolder, _accountName) AndAlso Not CheckUserAndShareDomain(SharedFolder, _accountName) Then
                        ' The domain mismatch only records a message. The rule is still built and
                        ' added at the next step, and IsErrorFreeStatus is left unchanged.
                        ErrorDescription.Add("The domains for the share path """ & SharedFolder & """ and the user name """ & _accountName & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ")
                        mGlob.WriteToLog(Err.Number, "The domains for the share path """ & Me.SharedFolder & """ and the user name """ & _accountName & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ", "DataCom-Permission Manager", "AddSelectedModifierAccountsforFile")
                    End If
                    ' InheritanceFlags.None and PropagationFlags.None are used because a file has
                    ' no children, so the rule applies to this file only.
                    fsraddFile = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), _rights, InheritanceFlags.None, PropagationFlags.None, _accessControlType)
                    AddPermissionToFile(fsraddFile, _fileSecurity, _fileInfo)
                Else
                    IsErrorFreeStatus = False
                    ' The Contains check keeps one copy of the message in ErrorDescription when
                    ' the same account fails again. The log still gets an entry on every failure.
                    If Not ErrorDescription.Contains("Unable to add the account """ & _accountName & """ to the file """ & SharedFolder & """permission list") Then
                        ErrorDescription.Add("Unable to add the account """ & _accountName & """ to the file """ & SharedFolder & """permission list")
                    End If
                    mGlob.WriteToLog(Err.Number, "Unable to add the account """ & _accountName & """ to the file """ & SharedFolder & """permission list", "DataCom-Permission Manager", "AddSelectedModifierAccountsforFile")
                End If
            Next
            ' Inheritance is reapplied only for paths not on a local drive, using the state
            ' captured before the loop.
            If IslocalDrive = False Then
                ApplyInheritanceToPath(SharedFolder, _inheritanceEnabled)
            End If
        Catch ex As Exception
            ' Inside a Catch the VB Err object reflects the caught exception, so Err.Description
            ' and Err.Number carry its message and code. An exception here also skips the
            ' remaining accounts and the inheritance step.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "AddSelectedModifierAccountsforFile")
        End Try

    End Sub

    ''' <summary>
    ''' Replace the account with the selected account.
    ''' </summary>
    Public Sub ReplaceSelectedModifierAccounts(ByVal ReplaceSid As SecurityIdentifier, ByVal ApplySubDirs As Boolean, ByVal ApplySubFiles As Boolean, ByVal ApplyLeafNodes As Boolean)

        ' The status text shows the path converted by GetPathNameFromUNCPath, whereas the per-path
        ' routines show the raw SharedFolder.
        SetStausTextnew(GetPathNameFromUNCPath(SharedFolder), "", "Replacing permissions for the selected accounts...", "")

        ' _currentFolder is set to the starting path before any traversal helper runs.
        _currentFolder = SharedFolder

        ' Directories are checked first, and the root folder itself is handled after all
        ' descendant passes. A path that is neither an existing directory nor an existing file is
        ' only recorded as an error, and nothing is changed.
        If Directory.Exists(SharedFolder) Then
            ' Only one traversal mode runs, tried in this order: leaf nodes, exactly level N, up
            ' to level N, after level N, then plain subfolders. For example, with ApplyLeafNodes
            ' and ApplyonNlevel both True, only TraverseDirsToReplaceOnLeafNodes runs. The level
            ' flags are class fields, not parameters, and must be set beforehand.
            If ApplyLeafNodes Then
                'should replace the ntfs permission for all leaf nodes.
                TraverseDirsToReplaceOnLeafNodes(ReplaceSid, SharedFolder, ApplySubFiles)
            ElseIf ApplyonNlevel Then
                'replace the ntfs permission for specified level 
                TraverseShareToNthLevel(ReplaceSid, SharedFolder, ApplySubFiles)
            ElseIf ApplyUptoNlevel Then
                'replace the ntfs permission for superior level to specified level 
                TraverseShareForSpecificLevel(ReplaceSid, SharedFolder, ApplySubFiles)
            ElseIf ApplyafterNlevel Then
                'replace the ntfs permission for specified level to infinite level
                TraverseSharesAfterNthLevel(ReplaceSid, SharedFolder, ApplySubFiles)
            ElseIf ApplySubDirs Then
                'replace the ntfs permission for sub folders alone
                TraverseShareToReplaceAccount(ReplaceSid, SharedFolder)
            End If
            ' The leaf and level modes already receive ApplySubFiles, so this separate file pass
            ' runs only when none of them is active. It does not depend on ApplySubDirs: with
            ' ApplySubDirs False and ApplySubFiles True, TraverseFilesToReplaceAccount runs while
            ' no subfolder pass does.
            If ApplySubFiles And (Not ApplyafterNlevel) And (Not ApplyUptoNlevel) And (Not ApplyonNlevel) And (Not ApplyLeafNodes) Then
                'replace the ntfs permission for subfiles under the domain
                TraverseFilesToReplaceAccount(ReplaceSid, SharedFolder)
            End If
            'replace the ntfs permission for selected folders
            ReplaceSelectedAccountsForRootDirectory(ReplaceSid, SharedFolder)
        ElseIf File.Exists(SharedFolder) Then
            'replace the ntfs permission for selected file
            ReplaceSelectedAccountsForRootFile(ReplaceSid, SharedFolder)
        Else
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(SharedFolder & " not found") Then
                ErrorDescription.Add(SharedFolder & " not found")
            End If
            mGlob.WriteToLog(Err.Number, SharedFolder & " not found", "DataCom-Permission Manager", "ReplaceSelectedModifierAccounts")
        End If

    End Sub

#Region "Replace Accounts for Directory"
    ''' <summary>
    ''' Replace account in the selected account from directory permission list.
    ''' </summary>
    Private Sub ReplaceAccountsInDirectory(ByVal ReplaceSid As SecurityIdentifier)

        ' For every selected entry index and every selected account, resolves the new account's
        ' SID. ReplaceSelectedAccountOnDirectory then swaps the entry stored under that index for
        ' it. The work is a full cross product: 2 selected indexes and 3 selected accounts give 6
        ' calls.
        Dim modifieraccounts As String

        Try
            ' The directory's security and inheritance state are read before any replacement, so
            ' _inheritanceEnabled reflects the ACL as it was on entry.
            _directoryInfo = New DirectoryInfo(SharedFolder)
            _directorySecurity = Directory.GetAccessControl(SharedFolder, AccessControlSections.Access)
            If _directorySecurity.AreAccessRulesProtected = True Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If
            ' The two branches differ only in the last argument to
            ' ReplaceSelectedAccountOnDirectory. It is True when more than one entry index is
            ' selected and False for a single one; with none selected the loops do nothing.
            If lstSelectedIndex.Count > 1 Then
                For Each SelectedIndex As Integer In lstSelectedIndex
                    For Each modifieraccounts In SelectedAccounts
                        _accountName = modifieraccounts.Trim()

                        SetStausTextnew(SharedFolder, _accountName, "Replacing permissions for the selected accounts...", "")
                        ' The SID is resolved again for each index, so one unresolvable account
                        ' fails once per selected index. The Contains check below still keeps a
                        ' single message.
                        _accountSid = GetSidValue(_accountName, SharedFolder)
                        If _accountSid <> String.Empty Then
                            ' _previousAccount is the name stored for this index. It is passed as
                            ' the old account to replace.
                            SelectedAccountIndex.TryGetValue(SelectedIndex, _previousAccount)
                            ReplaceSelectedAccountOnDirectory(SelectedIndex, _previousAccount, _accountSid, True)
                        Else
                            IsErrorFreeStatus = False
                            ' The old account name is looked up in this branch too, so the message
                            ' can name both accounts.
                            SelectedAccountIndex.TryGetValue(SelectedIndex, _previousAccount)
                            If Not ErrorDescription.Contains("Unable to replace '" & _previousAccount & "' with '" & _accountName & "' in the permission list of '" & SharedFolder & "' directory.") Then
                                ErrorDescription.Add("Unable to replace '" & _previousAccount & "' with '" & _accountName & "' in the permission list of '" & SharedFolder & "' directory.")
                            End If
                            mGlob.WriteToLog(Err.Number, "Unable to replace '" & _previousAccount & "' with '" & _accountName & "' in the permission list of '" & SharedFolder & "' directory.", "DataCom-Permission Manager", "ReplaceSelectedModifierAccountsforDir")
                        End If
                    Next
                Next
            Else
                For Each SelectedIndex As Integer In lstSelectedIndex
                    For Each modifieraccounts In SelectedAccounts
                        _accountName = modifieraccounts.Trim()

                        SetStausTextnew(SharedFolder, _accountName, "Replacing permissions for the selected accounts...", "")
                        _accountSid = GetSidValue(_accountName, SharedFolder)
                        If _accountSid <> String.Empty Then
                            SelectedAccountIndex.TryGetValue(SelectedIndex, _previousAccount)
                            ReplaceSelectedAccountOnDirectory(SelectedIndex, _previousAccount, _accountSid, False)
                        Else
                            IsErrorFreeStatus = False
                            SelectedAccountIndex.TryGetValue(SelectedIndex, _previousAccount)
                            If Not ErrorDescription.Contains("Unable to replace '" & _previousAccount & "' with '" & _accountName & "' in the permission list of '" & SharedFolder & "' directory.") Then
                                ErrorDescription.Add("Unable to replace '" & _previousAccount & "' with '" & _accountName & "' in the permission list of '" & SharedFolder & "' directory.")
                            End If
                            mGlob.WriteToLog(Err.Number, "Unable to replace '" & _previousAccount & "' with '" & _accountName & "' in the permission list of '" & SharedFolder & "' directory.", "DataCom-Permission Manager", "ReplaceSelectedModifierAccountsforDir")
                        End If
                    Next
                Next
            End If
            ' Applied only after all index and account pairs are done, and only for paths not on a
            ' local drive.
            If IslocalDrive = False Then
                ApplyInheritanceToPath(SharedFolder, _inheritanceEnabled)
            End If
        Catch ex As Exception
            ' Both loops sit inside this Try, so an exception from any pair stops the remaining
            ' pairs and skips ApplyInheritanceToPath.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ReplaceSelectedModifierAccountsforDir")
        End Try

    End Sub
#End Region

#Region "Replace Accounts for File"
    ''' <summary>
    ''' Replace account in the selected account from file permission list.
    ''' </summary>
    Private Sub ReplaceAccountsInFile(ByVal ReplaceSid As SecurityIdentifier)

        ' Uses the same cross product of selected indexes and selected accounts as the directory
        ' version. Each resolved pair goes to ReplaceSelectedAccountOnFile, which takes no
        ' argument based on the selection count.
        Dim modifieraccounts As String
        Try
            _fileInfo = New FileInfo(SharedFolder)
            ' Loaded before the loops so that _inheritanceEnabled holds the file's state on entry.
            _fileSecurity = File.GetAccessControl(SharedFolder, AccessControlSections.Access)
            If _fileSecurity.AreAccessRulesProtected = True Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If

            If lstSelectedIndex.Count > 1 Then
                For Each SelectedIndex As Integer In lstSelectedIndex
                    For Each modifieraccounts In SelectedAccounts
                        _accountName = modifieraccounts.Trim()

                        SetStausTextnew(SharedFolder, _accountName, "Replacing permissions for the selected accounts...", "")
                        ' As in the directory loop, an unresolvable account is reported for each
                        ' index. The Contains check keeps one copy of each distinct message.
                        _accountSid = GetSidValue(_accountName, SharedFolder)
                        If _accountSid <> String.Empty Then
                            SelectedAccountIndex.TryGetValue(SelectedIndex, _previousAccount)
                            ReplaceSelectedAccountOnFile(SelectedIndex, _previousAccount, _accountSid)
                        Else
                            IsErrorFreeStatus = False
                            SelectedAccountIndex.TryGetValue(SelectedIndex, _previousAccount)
                            If Not ErrorDescription.Contains("Unable to replace '" & _previousAccount & "' with '" & _accountName & "' in the permission list of '" & SharedFolder & "' directory.") Then
                                ErrorDescription.Add("Unable to replace '" & _previousAccount & "' with '" & _accountName & "' in the permission list of '" & SharedFolder & "' directory.")
                            End If
                            mGlob.WriteToLog(Err.Number, "Unable to replace '" & _previousAccount & "' with '" & _accountName & "' in the permission list of '" & SharedFolder & "' directory.", "DataCom-Permission Manager", "ReplaceSelectedModifierAccountsforfile")
                        End If
                    Next
                Next
            Else
                For Each SelectedIndex As Integer In lstSelectedIndex
                    For Each modifieraccounts In SelectedAccounts
                        _accountName = modifieraccounts.Trim()

                        SetStausTextnew(SharedFolder, _accountName, "Replacing permissions for the selected accounts...", "")
                        _accountSid = GetSidValue(_accountName, SharedFolder)
                        If _accountSid <> String.Empty Then
                            SelectedAccountIndex.TryGetValue(SelectedIndex, _previousAccount)
                            ReplaceSelectedAccountOnFile(SelectedIndex, _previousAccount, _accountSid)
                        Else
                            IsErrorFreeStatus = False
                            SelectedAccountIndex.TryGetValue(SelectedIndex, _previousAccount)
                            If Not ErrorDescription.Contains("Unable to replace '" & _previousAccount & "' with '" & _accountName & "' in the permission list of '" & SharedFolder & "' directory.") Then
                                ErrorDescription.Add("Unable to replace '" & _previousAccount & "' with '" & _accountName & "' in the permission list of '" & SharedFolder & "' directory.")
                            End If
                            mGlob.WriteToLog(Err.Number, "Unable to replace '" & _previousAccount & "' with '" & _accountName & "' in the permission list of '" & SharedFolder & "' directory.", "DataCom-Permission Manager", "ReplaceSelectedModifierAccountsforfile")
                        End If
                    Next
                Next
            End If
            ' Non-local paths get the inheritance state captured at the start.
            If IslocalDrive = False Then
                ApplyInheritanceToPath(SharedFolder, _inheritanceEnabled)
            End If
        Catch ex As Exception
            ' Any exception ends all remaining replacements for this file and skips the
            ' inheritance step.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ReplaceSelectedModifierAccountsforfile")
        End Try

    End Sub
#End Region

#Region "Remove Accounts for Directory"
    Private Sub RemoveAccountsFromDirectory()
        ' For every selected entry index, removes the account stored under that index in
        ' SelectedAccountIndex. No SID lookup is done here; the index and name go straight to
        ' RemoveSelectedAccountFromDirectory.
        Dim modifieraccount As String = String.Empty

        Try
            _directoryInfo = New DirectoryInfo(SharedFolder)
            ' Security and inheritance are read before any removal, so the later
            ' ApplyInheritanceToPath gets the state on entry.
            _directorySecurity = Directory.GetAccessControl(SharedFolder, AccessControlSections.Access)
            If _directorySecurity.AreAccessRulesProtected = True Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If
            ' True is passed when more than one index is selected, False otherwise; the loops are
            ' otherwise the same.
            If lstSelectedIndex.Count > 1 Then
                For Each SelectedIndex As Integer In lstSelectedIndex
                    SelectedAccountIndex.TryGetValue(SelectedIndex, modifieraccount)
                    SetStausTextnew(SharedFolder, modifieraccount, "Removing the selected account...", "")
                    RemoveSelectedAccountFromDirectory(SelectedIndex, modifieraccount, True)
                Next
            Else
                For Each SelectedIndex As Integer In lstSelectedIndex
                    SelectedAccountIndex.TryGetValue(SelectedIndex, modifieraccount)
                    SetStausTextnew(SharedFolder, modifieraccount, "Removing the selected account...", "")
                    RemoveSelectedAccountFromDirectory(SelectedIndex, modifieraccount, False)
                Next
            End If
            ' Reapplies the captured inheritance state for non-local paths after all removals.
            If IslocalDrive = False Then
                ApplyInheritanceToPath(SharedFolder, _inheritanceEnabled)
            End If
        Catch ex As Exception
            ' An exception from any index stops the remaining removals and skips the inheritance
            ' step.
            IsErrorFreeStatus = False

            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description,
                "DataCom-Permission Manager", "RemoveSelectedModifierAccountstoRemoveforDir")
        End Try

    End Sub
#End Region

#Region "Remove Accounts for File"
    ''' <summary>
    ''' Remove the selected account.
    ''' </summary>
    Private Sub RemoveAccountsFromFile()

        ' Loads the file's security into _fileSecurity and _fileInfo. RemoveAccountFromFile then
        ' edits and writes back these same fields, so this load must happen before the loop.
        Dim modifieraccount As String = String.Empty
        Try
            _fileInfo = New FileInfo(SharedFolder)
            _fileSecurity = File.GetAccessControl(SharedFolder, AccessControlSections.Access)
            If _fileSecurity.AreAccessRulesProtected = True Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If
            ' Both branches pass each selected index and its stored account name to
            ' RemoveAccountFromFile.
            If lstSelectedIndex.Count > 1 Then
                For Each SelectedIndex As Integer In lstSelectedIndex
                    SelectedAccountIndex.TryGetValue(SelectedIndex, modifieraccount)
                    SetStausTextnew(SharedFolder, modifieraccount, "Removing the selected account...", "")
                    RemoveAccountFromFile(SelectedIndex, modifieraccount)
                Next
            Else
                For Each SelectedIndex As Integer In lstSelectedIndex
                    SelectedAccountIndex.TryGetValue(SelectedIndex, modifieraccount)
                    SetStausTextnew(SharedFolder, modifieraccount, "Removing the selected account...", "")
                    RemoveAccountFromFile(SelectedIndex, modifieraccount)
                Next
            End If
            ' Applied once, after every selected index has been processed.
            If IslocalDrive = False Then
                ApplyInheritanceToPath(SharedFolder, _inheritanceEnabled)
            End If
        Catch ex As Exception
            ' Only failures in the load or the inheritance step reach here, because
            ' RemoveAccountFromFile catches its own errors.
            IsErrorFreeStatus = False

            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description,
                "DataCom-Permission Manager", "RemoveSelectedModifierAccountstoRemoveforFile")
        End Try

    End Sub

#End Region

#Region "checkandRemoveSelectedAccountforFile(Limitation)"

    ''' <summary>
    ''' Check the account type and remove the account
    ''' </summary>
    Private Sub RemoveAccountFromFile(ByVal index As Integer, ByVal account As String)
        ' Reads the entry at index in mGlob.shareEnum.Shares, so index must be a position in that
        ' list. The rule is removed from the class-level _fileSecurity loaded by
        ' RemoveAccountsFromFile and saved at once, so each removal is persisted before the next
        ' index.
        Dim fsrRemoveaccess As FileSystemAccessRule

        Try

            ' Inherited entries come from the parent's ACL and cannot be removed from this file's
            ' own list, so they are reported instead.
            If Not mGlob.shareEnum.Shares(index).Isinherited Then
                ' The SID comes from the stored entry rather than a name lookup, so the trustee
                ' shown in the list is the one removed.
                _accountSid = mGlob.shareEnum.Shares(index).Sidvalue.ToString()

                ' When the stored rights equal one of three specific raw values,
                ' RemoveAccessRuleAll drops every rule for this SID with the same access control
                ' type. Otherwise RemoveAccessRule removes the FullControl rights from this SID's
                ' rules whose type and flags match.
                If Not (mGlob.shareEnum.Shares(index).Permissions = CType(&HA0000000, FileSystemRights) Or mGlob.shareEnum.Shares(index).Permissions = CType(&HE0010000, FileSystemRights) Or mGlob.shareEnum.Shares(index).Permissions = CType(&H10000000, FileSystemRights)) Then

                    ' The rule is rebuilt from the stored inheritance flags, propagation flags and
                    ' access type so that it matches the existing entry.
                    fsrRemoveaccess = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), FileSystemRights.FullControl, CType(mGlob.shareEnum.Shares(index).inheritanceflag, InheritanceFlags), CType(mGlob.shareEnum.Shares(index).Propagationflag, PropagationFlags), CType(mGlob.shareEnum.Shares(index).AccessType, AccessControlType))
                    _fileSecurity.RemoveAccessRule(fsrRemoveaccess)
                    ' SetAccessControl writes the modified security back to the file immediately.
                    _fileInfo.SetAccessControl(_fileSecurity)
                Else
                    fsrRemoveaccess = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), FileSystemRights.FullControl, CType(mGlob.shareEnum.Shares(index).inheritanceflag, InheritanceFlags), CType(mGlob.shareEnum.Shares(index).Propagationflag, PropagationFlags), CType(mGlob.shareEnum.Shares(index).AccessType, AccessControlType))
                    _fileSecurity.RemoveAccessRuleAll(fsrRemoveaccess)
                    _fileInfo.SetAccessControl(_fileSecurity)
                End If
            Else
                ' This branch adds its message without a Contains check, so each inherited entry
                ' adds its own line.
                IsErrorFreeStatus = False
                ErrorDescription.Add("Unable to remove the account: " & account & " from the file " & SharedFolder & " permission list, because the account permissions are inherited from its parent")
                mGlob.WriteToLog(Err.Number, "Unable to remove the account: " & account & " from the file " & SharedFolder & " permission list, because the account permissions are inherited from its parent", "DataCom-Permission Manager", "checkandRemoveSelectedAccountforFile")
            End If

        Catch ex As Exception
            ' A failure for one index is caught here, so the caller's loop continues with the next
            ' index.
            IsErrorFreeStatus = False

            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description,
                "DataCom-Permission Manager", "checkandRemoveSelectedAccountforFile")
        End Try

    End Sub

#End Region

End Class
