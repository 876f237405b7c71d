' Replaces one security identifier in NTFS access rules with the accounts in SelectedAccounts, for
' folders and files chosen by depth below a starting path. Two walkers choose the targets:
' ProcessFoldersToNthLevel acts on folders at exactly one depth, while TraverseSharesAfterNthLevel
' and ProcessFoldersAfterNthLevel descend past a level and pass the deeper folders to traversal
' methods. The per-object methods remove each matching explicit rule, add one rule per resolvable
' account with the same rights and type, and put the removed rule back when no account resolves.
' All of them share class fields (_directorySecurity, _fileSecurity, _fileRights, _accountName,
' _accountSid and the info objects), so calls must not overlap. Failures are not thrown: they set
' IsErrorFreeStatus to False, add a message to ErrorDescription and are written to the log.
Imports NTFSManagerCommon
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.DirectoryServices
Imports System.Windows.Forms
Imports System.Management.Automation
Imports System.Management.Automation.Runspaces
Imports System.Data.OleDb

Partial Public Class PermissionManager

#Region "Declaration"

#End Region

#Region "Replace or Deny Account "
    'for sub dirs
    Private Sub ProcessFoldersToNthLevel(ByVal Path As String, ByVal Subfoldersdepth As Integer, ByVal SelectedHexValues As SecurityIdentifier, ByVal replacesubfolders As Boolean)
        ' Only a depth of exactly 1 changes anything; larger depths just recurse with the depth
        ' reduced by one. Traced with depth 3 on a root: the root (3) and its children (2) are
        ' skipped, the grandchildren (1) and their files are processed, and the
        ' great-grandchildren get depth 0, which neither branch acts on. So only folders N-1
        ' levels below Path are touched.
        Dim _directoy As DirectoryInfo = Nothing
        Try
            Dim _files As FileInfo
            Dim _directory As DirectoryInfo
            ' The folder is handled before its files, and only at depth 1, so a caller passing 1
            ' gets just Path and, with replacesubfolders, the files directly inside it.
            If Subfoldersdepth = 1 Then
                _directoy = New DirectoryInfo(Path)
                SetStausTextnew(GetPathNameFromUNCPath(Path), "", "Replacing permissions for the selected accounts...", "")
                ReplaceAccountOnPathIfMatched(SelectedHexValues, Path)
                ' Only files directly in this folder are listed; deeper files are reached only
                ' through the recursion, when their own folder arrives at depth 1.
                If replacesubfolders Then
                    'process files
                    'to set the permission for the files
                    For Each _files In _directoy.GetFiles()
                        SetStausTextnew(GetPathNameFromUNCPath(_files.FullName), "", "Replacing permissions for the selected accounts...", "")
                        ReplaceSelectedAccountsForFile(SelectedHexValues, _files.FullName)
                    Next
                End If
            End If
            ' At depth 1 this still lists the children and recurses with depth 0, where both tests
            ' fail, so those calls return without changes.
            If Subfoldersdepth > 0 Then
                _directoy = New DirectoryInfo(Path)
                If _directoy.GetDirectories().Count() <> 0 Then

                    ' iterate through folders
                    For Each _directory In _directoy.GetDirectories()

                        SetStausTextnew(GetPathNameFromUNCPath(_directory.FullName), "", "Replacing permissions for the selected accounts...", "")
                        ' Each child call has its own Try, so a failure in one subtree is recorded
                        ' there and this loop goes on with the next sibling; a failure in
                        ' GetDirectories itself ends this folder's loop.
                        ProcessFoldersToNthLevel(_directory.FullName, Subfoldersdepth - 1, SelectedHexValues, replacesubfolders)

                    Next
                End If
            End If

        Catch ex As Exception
            ' The same error pattern is used throughout: clear the overall success flag, keep
            ' ErrorDescription free of duplicate texts, and log with a method tag, so one bad path
            ' does not stop the run.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ProcessFoldersOnNthlevel")
        End Try
    End Sub

    'to replace the account in the permission lists of the subfolders after the Nth level
    Private Sub TraverseSharesAfterNthLevel(ByVal SelectedHexValues As SecurityIdentifier, ByVal sharepath As String, ByVal replacesubfolders As Boolean)
        ' Starts one level below sharepath: each immediate child is passed to
        ' ProcessFoldersAfterNthLevel with the class-level Subfolderlevel, not a parameter, so the
        ' depth is whatever that field holds when this is called.
        Try
            Dim _directory As DirectoryInfo = Nothing
            Dim directoryPath As String = String.Empty

            _directory = New DirectoryInfo(sharepath)
            ' A share with no subfolders does nothing here; files directly in sharepath are not
            ' handled by this method.
            If _directory.GetDirectories().Count() <> 0 Then
                ' iterate through folders
                Dim _subDirectory As DirectoryInfo
                For Each _subDirectory In _directory.GetDirectories()
                    directoryPath = _subDirectory.FullName
                    SetStausTextnew(GetPathNameFromUNCPath(directoryPath), "", "Replacing permissions for the selected accounts...", "")
                    'Replacing permissions for folders
                    ProcessFoldersAfterNthLevel(directoryPath, Subfolderlevel, SelectedHexValues, replacesubfolders)
                Next
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseSharesAfterNthleveltoReplaceModifierAccount")
        End Try
    End Sub

    ''' <summary>
    ''' Descends while the depth is above zero and acts only at zero. With Subfolderlevel 2 and a
    ''' share child C, C (2) and its children (1) are passed through, and C's grandchildren (0) go
    ''' to TraverseShareToReplaceAccount, plus TraverseFilesToReplaceAccount when replacesubfolders
    ''' is set. Branches with too few levels below them are never acted on.
    ''' </summary>
    Private Sub ProcessFoldersAfterNthLevel(ByVal Path As String, ByVal Subfoldersdepth As Integer, ByVal SelectedHexValues As SecurityIdentifier, ByVal replacesubfolders As Boolean)
        Dim _rootDirectory As DirectoryInfo = Nothing
        Dim _directory As DirectoryInfo
        Try
            ' A depth that starts at zero or below goes straight to the Else branch, so Path
            ' itself is processed.
            If Subfoldersdepth > 0 Then
                _rootDirectory = New DirectoryInfo(Path)
                If _rootDirectory.GetDirectories().Count() <> 0 Then
                    ' iterate through folders
                    For Each _directory In _rootDirectory.GetDirectories()
                        SetStausTextnew(GetPathNameFromUNCPath(_directory.FullName), "", "Replacing permissions for the selected accounts...", "")
                        ProcessFoldersAfterNthLevel(_directory.FullName, Subfoldersdepth - 1, SelectedHexValues, replacesubfolders)
                    Next
                End If
            Else
                SetStausTextnew(GetPathNameFromUNCPath(Path), "", "Replacing permissions for the selected accounts...", "")
                ' This method only chooses where the traversal starts; what gets changed from this
                ' folder down is decided by TraverseShareToReplaceAccount and
                ' TraverseFilesToReplaceAccount.
                TraverseShareToReplaceAccount(SelectedHexValues, Path)

                If replacesubfolders Then
                    SetStausTextnew(GetPathNameFromUNCPath(Path), "", "Replacing permissions for the selected accounts...", "")
                    TraverseFilesToReplaceAccount(SelectedHexValues, Path)
                End If
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ProcessFoldersOnAfterNthlevel")
        End Try
    End Sub

    'to check the inheritance for only for the Directory , not for the files and replace the account
    ' to replace the account in the permission lists of the directories. Assume that the protected file permission can be manipulated
    Private Sub ReplaceSelectedAccountsForDirectory(ByVal SelectedHexValues As SecurityIdentifier, ByVal Directorypath As String)
        ' Handles explicit rules only: GetAccessRules(True, False, ...) leaves out inherited
        ' entries, so no inheritance error is raised here, unlike
        ' ReplaceSelectedAccountsForRootDirectory.
        Dim sdnewRuleforAdd As FileSystemAccessRule
        Dim newAuthrulesd As AuthorizationRuleCollection
        Try
            ' These fields are shared with the helper calls below, so they are loaded fresh for
            ' each directory before any rule is touched.
            _directoryInfo = New DirectoryInfo(Directorypath)
            _directorySecurity = Directory.GetAccessControl(Directorypath, AccessControlSections.Access)
            ' The protection state is read before any change so ApplyInheritanceToPath can put the
            ' same setting back after rules are removed and added.
            If _directorySecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If

            ' The rule collection is taken once, so removing and adding rules on
            ' _directorySecurity inside the loop does not change which rules are visited.
            newAuthrulesd = _directorySecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
            For Each dirauthRule As FileSystemAccessRule In newAuthrulesd
                ' Only rules whose identity is exactly the selected SID are replaced; a directory
                ' with several matching explicit rules, for example one Allow and one Deny, goes
                ' through the remove-and-add sequence once per rule.
                If dirauthRule.IdentityReference = SelectedHexValues Then

                    'For Directory:
                    sdnewRuleforAdd = New FileSystemAccessRule(New SecurityIdentifier(dirauthRule.IdentityReference.ToString()), GetRights(dirauthRule), _
                     dirauthRule.InheritanceFlags, dirauthRule.PropagationFlags, dirauthRule.AccessControlType)
                    'this rule can be used either for deleting or adding a rule, as fields Inheritance flags and propagation flags are same
                    RemoveSpecificRuleFromDirectory(_fileRights, _directorySecurity, sdnewRuleforAdd, _directoryInfo)
                    ' The removal call above runs before any SID lookup. A lookup that fails below
                    ' is reported, and the original entry is put back when no replacement was added.
                    Dim replacementAdded As Boolean = False
                    ' One rule is added per account that resolves, each with the removed rule's
                    ' inheritance, propagation and Allow/Deny type. With accounts A and B both
                    ' resolving, the single removed entry becomes two entries; if only B resolves,
                    ' one entry for B is added and A is reported.
                    For Each accountEntry As String In SelectedAccounts
                        ' Entries are trimmed so " user1" and "user1" resolve the same way; an
                        ' entry that is blank after trimming is still passed to GetSidValue.
                        _accountName = accountEntry.Trim()

                        'to replace the new selected account with same permissions as the deleted
                        SetStausTextnew(GetPathNameFromUNCPath(Directorypath), _accountName, "Replacing permissions for the selected accounts...", "")
                        _accountSid = GetSidValue(_accountName, Directorypath)
                        ' An empty SID means the lookup failed; that account is skipped with an
                        ' error while the other accounts in the list still go through.
                        If _accountSid <> String.Empty Then
                            ' Rights come from the shared _fileRights field, the same field handed
                            ' to the removal call above.
                            Dim copyfsrule As New FileSystemAccessRule(New SecurityIdentifier(_accountSid), _fileRights, _
                                                                         dirauthRule.InheritanceFlags, dirauthRule.PropagationFlags, dirauthRule.AccessControlType)
                            AddPermissionToDirectory(copyfsrule, _directorySecurity, _directoryInfo)
                            replacementAdded = True
                        Else
                            IsErrorFreeStatus = False
                            'this error message is for perm replace
                            If Not ErrorDescription.Contains("Unable to replace " & "'" & _accountName & "' in the permission list of " & "'" & Directorypath & "'" & " directory.") Then
                                ErrorDescription.Add("Unable to replace " & "'" & _accountName & "' in the permission list of " & "'" & Directorypath & "'" & " directory.")
                            End If
                            mGlob.WriteToLog(Err.Number, "Unable to replace the account: " & _accountName & " in the directory " & Directorypath & " permission list", "DataCom-Permission Manager", "ReplaceSelectedModifierAccountsforDir")
                        End If
                    Next
                    ' The fallback re-adds the entry built from the original rule, so the
                    ' directory does not end up without the selected SID's entry when no
                    ' replacement was added.
                    If Not replacementAdded Then
                        AddPermissionToDirectory(sdnewRuleforAdd, _directorySecurity, _directoryInfo)
                    End If
                End If
            Next
            'set the inheritance on the directory after replacing the permission

            If Not IslocalDrive Then
                ' Inheritance is reapplied only for non-local paths, using the state read before
                ' the changes; local paths keep whatever the remove and add calls left.
                ApplyInheritanceToPath(Directorypath, _inheritanceEnabled)
            End If
        Catch ex As Exception
            ' Any exception, including one from GetAccessControl on a missing path, ends work on
            ' this directory; rules removed or added before the failure stay as they are, since
            ' nothing here reverts them.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ReplaceSelectedModifierDirAccounts")
        End Try

    End Sub

    ' to check the inheritance for files in the root and replace the account
    ' to replace the account in the permission lists of the files. Assume that the protected file permission can be manipulated
    Private Sub ReplaceSelectedAccountsForRootFile(ByVal SelectedHexValues As SecurityIdentifier, ByVal filepath As String)

        ' Unlike ReplaceSelectedAccountsForFile, this reads inherited rules too
        ' (GetAccessRules(True, True, ...)) so an inherited match can be reported instead of
        ' passing unnoticed.
        Dim sdnewRuleforAdd As FileSystemAccessRule
        Dim newAuthrulesf As AuthorizationRuleCollection
        Try
            ' _fileInfo and _fileSecurity are shared fields; they are reloaded for each file so
            ' the helper calls work on this file's rules.
            _fileInfo = New FileInfo(filepath)
            _fileSecurity = File.GetAccessControl(filepath, AccessControlSections.Access)
            newAuthrulesf = _fileSecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            For Each Rule As FileSystemAccessRule In newAuthrulesf
                If Rule.IdentityReference = SelectedHexValues Then
                    ' Only explicit entries are changed; an inherited match goes to the Else
                    ' branch and is reported.
                    If Not Rule.IsInherited Then

                        ' Built from SelectedHexValues rather than Rule.IdentityReference; both
                        ' are the same SID because of the test above, so this rule serves for the
                        ' removal and as the fallback.
                        sdnewRuleforAdd = New FileSystemAccessRule(New SecurityIdentifier(SelectedHexValues.ToString()), GetRights(Rule), _
                            Rule.InheritanceFlags, Rule.PropagationFlags, Rule.AccessControlType)
                        'this rule can be used either for deleting or adding a rule, as fields Inheritance flags and propagation flags are same
                        RemoveSpecificRuleFromFile(_fileRights, _fileSecurity, sdnewRuleforAdd, _fileInfo)

                        Dim replacementAdded As Boolean = False
                        For Each accountEntry As String In SelectedAccounts
                            _accountName = accountEntry.Trim()
                            ' The domain test runs for each account before its SID lookup and only
                            ' produces a warning when both checks report False: the text is added
                            ' without a duplicate check, IsErrorFreeStatus is left as is, and
                            ' processing continues.
                            If IsAccountInSameDomain(filepath, _accountName) = False AndAlso CheckUserAndShareDomain(filepath, _accountName) = False Then
                                ErrorDescription.Add("The domains for the share path " & Chr(34) + filepath + Chr(34) & " and the user name " & Chr(34) + _accountName + Chr(34) & " are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ")
                                mGlob.WriteToLog(Err.Number, "The domains for the share path " & Chr(34) + filepath + Chr(34) & " and the user name " & Chr(34) + _accountName + Chr(34) & " are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ", "DataCom-Permission Manager", "AddnewPermissiontoDirectory")
                            End If

                            SetStausTextnew(GetPathNameFromUNCPath(filepath), _accountName, "Replacing permissions for the selected accounts...", "")
                            _accountSid = GetSidValue(_accountName, filepath)
                            If _accountSid <> String.Empty Then
                                ' File rules carry no inheritance or propagation flags, so only
                                ' SID, rights and Allow/Deny type are used for the replacement.
                                Dim copyfsrule As New FileSystemAccessRule(New SecurityIdentifier(_accountSid), _fileRights, _
                                                                         Rule.AccessControlType)
                                AddPermissionToFile(copyfsrule, _fileSecurity, _fileInfo)
                                replacementAdded = True
                            Else
                                IsErrorFreeStatus = False
                                'this error message is for permreplace
                                If Not ErrorDescription.Contains("Unable to replace " & "'" & _accountName & "' in the permission list of " & "'" & filepath & "'" & " directory.") Then
                                    ErrorDescription.Add("Unable to replace " & "'" & _accountName & "' in the permission list of " & "'" & filepath & "'" & " directory.")
                                End If
                                mGlob.WriteToLog(Err.Number, "Unable to replace " & "'" & _accountName & "' in the permission list of " & "'" & filepath & "'" & " directory.", "DataCom-Permission Manager", "ReplaceSelectedModifierFileAccounts")
                            End If
                        Next
                        ' As for directories, the removed entry goes back only when no account in
                        ' the list resolved.
                        If Not replacementAdded Then
                            AddPermissionToFile(sdnewRuleforAdd, _fileSecurity, _fileInfo)
                        End If
                    Else
                        ' The inherited case names the first value of SelectedAccountIndex in the
                        ' message rather than the account being looped over, then the loop checks
                        ' the remaining rules.
                        IsErrorFreeStatus = False
                        'error message for perm replace
                        If Not ErrorDescription.Contains("Unable to replace " & "'" & SelectedAccountIndex.Values(0).ToString() & "' in the permission list of " & "'" & filepath & "'" & " directory, because the account permissions are inherited from its parent. ") Then
                            ErrorDescription.Add("Unable to replace " & "'" & SelectedAccountIndex.Values(0).ToString() & "' in the permission list of " & "'" & filepath & "'" & " directory, because the account permissions are inherited from its parent. ")
                        End If
                        mGlob.WriteToLog(Err.Number, "Unable to replace " & "'" & SelectedAccountIndex.Values(0).ToString() & "' in the permission list of " & "'" & filepath & "'" & " directory, because the account permissions are inherited from its parent. ", "DataCom-Permission Manager", "checkandReplaceSelectedAccountforDir")
                    End If

                End If
            Next

        Catch ex As Exception
            ' An exception ends work on this file only and is recorded under the root-file tag.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ReplaceSelectedModifierRootFileAccounts")
        End Try
    End Sub

    ' to check the inheritance and replace the account for subfolder files
    'to replace the account in the permission lists of the files. Assume that the protected file permission can be manipulated
    Private Sub ReplaceSelectedAccountsForFile(ByVal SelectedHexValues As SecurityIdentifier, ByVal filepath As String)
        ' Reads explicit rules only, so inherited matches are skipped without an error and no
        ' domain warning is raised; ProcessFoldersToNthLevel calls this for each file inside a
        ' processed folder.
        Dim sdnewRuleforAdd As FileSystemAccessRule
        Dim newAuthrulesf As AuthorizationRuleCollection
        Try
            _fileInfo = New FileInfo(filepath)
            _fileSecurity = File.GetAccessControl(filepath, AccessControlSections.Access)
            newAuthrulesf = _fileSecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
            For Each Rule As FileSystemAccessRule In newAuthrulesf
                If Rule.IdentityReference = SelectedHexValues Then

                    sdnewRuleforAdd = New FileSystemAccessRule(New SecurityIdentifier(SelectedHexValues.ToString()), GetRights(Rule), _
                            Rule.InheritanceFlags, Rule.PropagationFlags, Rule.AccessControlType)

                    ' Removal happens before any account is resolved, which is why the fallback
                    ' below is needed when every lookup fails.
                    RemoveSpecificRuleFromFile(_fileRights, _fileSecurity, sdnewRuleforAdd, _fileInfo)

                    Dim replacementAdded As Boolean = False
                    For Each accountEntry As String In SelectedAccounts
                        _accountName = accountEntry.Trim()
                        SetStausTextnew(GetPathNameFromUNCPath(filepath), _accountName, "Replacing permissions for the selected accounts...", "")
                        _accountSid = GetSidValue(_accountName, filepath)
                        If _accountSid <> String.Empty Then
                            ' Each resolved account gets a rule with the rights from _fileRights
                            ' and the original Allow/Deny type.
                            Dim copyfsrule As New FileSystemAccessRule(New SecurityIdentifier(_accountSid), _fileRights, _
                                                                     Rule.AccessControlType)
                            AddPermissionToFile(copyfsrule, _fileSecurity, _fileInfo)
                            replacementAdded = True
                        Else
                            IsErrorFreeStatus = False
                            'this error message is for permreplace
                            If Not ErrorDescription.Contains("Unable to replace " & "'" & _accountName & "' in the permission list of " & "'" & filepath & "'" & " directory.") Then
                                ErrorDescription.Add("Unable to replace " & "'" & _accountName & "' in the permission list of " & "'" & filepath & "'" & " directory.")
                            End If
                            mGlob.WriteToLog(Err.Number, "Unable to replace the account: " & _accountName & " in the directory " & filepath & " permission list", "DataCom-Permission Manager", "ReplaceSelectedModifierFileAccounts")
                        End If
                    Next
                    ' Restores the original entry when no account could be resolved to a SID.
                    If Not replacementAdded Then
                        AddPermissionToFile(sdnewRuleforAdd, _fileSecurity, _fileInfo)
                    End If

                End If
            Next

        Catch ex As Exception
            ' ProcessFoldersToNthLevel calls this per file in a loop, so an exception here ends
            ' only this file and that loop moves on to the next one.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ReplaceSelectedModifierFileAccounts")
        End Try

    End Sub

    ' to check the inheritance and replace the account for subfolders directory
    'to replace the account in the permission lists of the directories. Assume that the protected file permission can be manipulated
    Private Sub ReplaceSelectedAccountsForRootDirectory(ByVal SelectedHexValues As SecurityIdentifier, ByVal Direcotrypath As String)
        ' Same flow as ReplaceSelectedAccountsForDirectory, but it also reads inherited rules in
        ' order to report them, and it checks domains only after a SID has been found.
        Dim sdnewRuleforAdd As FileSystemAccessRule
        Dim newAuthrulesd As AuthorizationRuleCollection
        Try

            _directoryInfo = New DirectoryInfo(Direcotrypath)
            _directorySecurity = Directory.GetAccessControl(Direcotrypath, AccessControlSections.Access)

            ' Saved before changes and reapplied at the end for non-local paths.
            If _directorySecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If

            ' Inherited rules are included so that an inherited match for the selected SID is
            ' reported instead of being skipped silently.
            newAuthrulesd = _directorySecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            For Each Rule As FileSystemAccessRule In newAuthrulesd
                If Rule.IdentityReference = SelectedHexValues Then
                    ' Only explicit entries are removed and replaced; inherited ones come from the
                    ' parent and go to the Else branch.
                    If Not Rule.IsInherited Then
                        'for directory:
                        sdnewRuleforAdd = New FileSystemAccessRule(New SecurityIdentifier(Rule.IdentityReference.ToString()), GetRights(Rule), _
                         Rule.InheritanceFlags, Rule.PropagationFlags, Rule.AccessControlType)
                        'this rule can be used either for deleting or adding a rule, as fields Inheritance flags and propagation flags are same
                        RemoveSpecificRuleFromDirectory(_fileRights, _directorySecurity, sdnewRuleforAdd, _directoryInfo)

                        Dim replacementAdded As Boolean = False
                        For Each accountEntry As String In SelectedAccounts
                            _accountName = accountEntry.Trim()
                            SetStausTextnew(GetPathNameFromUNCPath(Direcotrypath), _accountName, "Replacing permissions for the selected accounts...", "")
                            _accountSid = GetSidValue(_accountName, Direcotrypath)
                            If _accountSid <> String.Empty Then
                                ' Warns when neither domain check passes but still adds the rule;
                                ' the warning text is not deduplicated and does not clear
                                ' IsErrorFreeStatus.
                                If IsAccountInSameDomain(Direcotrypath, _accountName) = False AndAlso CheckUserAndShareDomain(Direcotrypath, _accountName) = False Then
                                    ErrorDescription.Add("The domains for the share path " & Chr(34) + Direcotrypath + Chr(34) & " and the user name " & Chr(34) + _accountName + Chr(34) & " are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ")
                                    mGlob.WriteToLog(Err.Number, "The domains for the share path " & Chr(34) + Direcotrypath + Chr(34) & " and the user name " & Chr(34) + _accountName + Chr(34) & " are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ", "DataCom-Permission Manager", "AddnewPermissiontoDirectory")
                                End If
                                ' Keeps the removed rule's inheritance and propagation flags so
                                ' the replacement applies to the same child objects as the
                                ' original entry.
                                Dim copyfsrule As New FileSystemAccessRule(New SecurityIdentifier(_accountSid), _fileRights, _
                                                           Rule.InheritanceFlags, Rule.PropagationFlags, Rule.AccessControlType)
                                'this rule can be used either for deleting or adding a rule, as fields Inheritance flags and propagation flags are same
                                AddPermissionToDirectory(copyfsrule, _directorySecurity, _directoryInfo)
                                replacementAdded = True

                            Else
                                IsErrorFreeStatus = False
                                'this error message is for perm replace
                                If Not ErrorDescription.Contains("Unable to replace " & "'" & _accountName & "' in the permission list of " & "'" & Direcotrypath & "'" & " directory.") Then
                                    ErrorDescription.Add("Unable to replace " & "'" & _accountName & "' in the permission list of " & "'" & Direcotrypath & "'" & " directory.")
                                End If
                                mGlob.WriteToLog(Err.Number, "Unable to replace " & "'" & _accountName & "' in the permission list of " & "'" & Direcotrypath & "'" & " directory.", "DataCom-Permission Manager", "ReplaceSelectedModifierAccountsforDir")
                            End If
                        Next
                        ' Puts back the original explicit entry when no account in
                        ' SelectedAccounts resolved to a SID.
                        If Not replacementAdded Then
                            AddPermissionToDirectory(sdnewRuleforAdd, _directorySecurity, _directoryInfo)
                        End If

                    Else
                        ' Reported with the first value of SelectedAccountIndex; the loop then
                        ' goes on with the remaining rules.
                        IsErrorFreeStatus = False
                        'this error message is for permreplace
                        If Not ErrorDescription.Contains("Unable to replace " & "'" & SelectedAccountIndex.Values(0).ToString() & "' in the permission list of " & "'" & Direcotrypath & "'" & " directory, because the account permissions are inherited from its parent. ") Then
                            ErrorDescription.Add("Unable to replace " & "'" & SelectedAccountIndex.Values(0).ToString() & "' in the permission list of " & "'" & Direcotrypath & "'" & " directory, because the account permissions are inherited from its parent. ")
                        End If
                        mGlob.WriteToLog(Err.Number, "Unable to replace " & "'" & SelectedAccountIndex.Values(0).ToString() & "' in the permission list of " & "'" & Direcotrypath & "'" & " directory, because the account permissions are inherited from its parent. ", "DataCom-Permission Manager", "checkandReplaceSelectedAccountforDir")
                    End If
                End If
            Next
            'set the inheritance on the directory after replacing the permission
            If Not IslocalDrive Then
                ' Inheritance is restored after all rules of this directory are handled, and
                ' skipped for local drives.
                ApplyInheritanceToPath(Direcotrypath, _inheritanceEnabled)
            End If
        Catch ex As Exception
            ' Errors end this directory; changes already made to its rules stay as the helper
            ' calls left them.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ReplaceSelectedModifierRootDirAccounts")
        End Try

    End Sub

    ' this is most imp.--------
    'this function returns true if both the Account name( form as UserCollection) and the target is same else it returns false
    Private Function IsAccountInSameDomain(ByVal Directorypath As String, ByVal AccName As String) As Boolean
        ' Decides whether an account fits a path: True for Everyone, for the domain of the path's
        ' server, for BUILTIN, for the local machine when this process runs in the share's domain,
        ' or when the account's server resolves to the share's domain. Every other case, and any
        ' exception, gives False.
        Dim localComputerName As String = String.Empty
        Dim sharedomain As String = String.Empty
        Dim sharecomputerdomain As String = String.Empty
        Dim strUserNamevalue As String = String.Empty
        Dim strUserDomain As String = String.Empty
        Dim sharecomputerName As String = String.Empty
        Dim lntDomainControllerCount As Integer
        Dim lobjDomainControllers As Object = Nothing

        Try
            ' Everyone is accepted before any domain lookup, so no lookups run for it.
            If String.Equals("Everyone", AccName, StringComparison.InvariantCultureIgnoreCase) Then
                Return True
            End If

            'Get the Server name from Directory path
            mGlob.GetComputerNameFromUncPath(Directorypath, localComputerName)
            'Get the domain name from Directory path
            mGlob.GetComputerDomainName(localComputerName, Nothing, Nothing, True, lntDomainControllerCount, sharedomain, sharecomputerName, lobjDomainControllers)

            ' The account side is compared through what GetServerNameFromAccount returns, both
            ' directly and after its own domain lookup into strUserDomain.
            sharecomputerdomain = GetServerNameFromAccount(AccName)
            ' The output values are reset so data from the share lookup cannot carry over into the
            ' account lookup.
            lobjDomainControllers = Nothing
            lntDomainControllerCount = 0
            mGlob.GetComputerDomainName(sharecomputerdomain, Nothing, Nothing, True, lntDomainControllerCount, strUserDomain, strUserNamevalue, lobjDomainControllers)

            ' Comparisons ignore case. Example: if the share's server lies in domain SALES and the
            ' account yields SALES, the first test returns True; if it yields BUILTIN, the second
            ' does.
            If String.Equals(sharedomain, sharecomputerdomain, StringComparison.InvariantCultureIgnoreCase) = True Then
                Return True
            ElseIf String.Equals("BUILTIN", sharecomputerdomain, StringComparison.InvariantCultureIgnoreCase) Then
                Return True
            ElseIf String.Equals(System.Environment.MachineName, sharecomputerdomain, StringComparison.InvariantCultureIgnoreCase) Then
                ' An account named after this machine counts only when this process's user domain
                ' equals the share's domain; otherwise the ElseIf chain ends and the method
                ' returns False without trying the last test.
                If String.Equals(System.Environment.UserDomainName, sharedomain, StringComparison.InvariantCultureIgnoreCase) = True Then
                    Return True
                End If
            ElseIf String.Equals(sharedomain, strUserDomain, StringComparison.InvariantCultureIgnoreCase) = True Then
                ' Reached when the account's name did not match directly but its domain lookup
                ' gave the share's domain; the log notes that such an account may show as a SID.
                mGlob.WriteToLog(Err.Number, "The unresolved account will be displayed as SID in the ACL editor instead of the user or group name.", "DataCom-Permission Manager", "CheckUserandShareDomainName")
                Return True
            End If
            Return False
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CheckUserandShareDomainName")
            Return False
        Finally
            ' Clears locals only; the value returned from Try or Catch is unaffected.
            localComputerName = Nothing
            sharedomain = Nothing
            sharecomputerName = Nothing
            lobjDomainControllers = Nothing
            lntDomainControllerCount = 0
        End Try
    End Function

#End Region

End Class
