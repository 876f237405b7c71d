' Removes explicit access rules from files and folders, either every explicit rule or only those
' of the selected accounts, and can walk a folder tree to do it. Each per-path method reads the
' path's access section and records whether inheritance is protected. It then hands matching
' explicit rules to removal helpers, together with the rights from
' CollectSelectedPermissionforRevoke where rights are selected. If anything was attempted, it
' calls ApplyInheritanceToPath with the recorded state. The recursive walkers process children
' before their parent and call the per-path methods only after the child calls return, so the
' shared class fields (_directorySecurity, _currentAccessRule, _rights, _changesMade and others)
' are never used by two rule loops at once. Errors clear IsErrorFreeStatus, add each distinct
' message to ErrorDescription once and are logged, without stopping the walk.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSManagerCommon

Partial Public Class PermissionManager

#Region "Declarations"
#End Region

#Region "Apply Subdirectory-Remove permission for All Accounts"
    ''' <summary>
    ''' Method will be used to remove all explicit accounts on the selected file without permission selection
    ''' </summary>
    ''' <param name="strDirPath"></param>
    ''' <remarks></remarks>
    Private Sub RemoveFileAccountsWithoutPermissionSelection(ByVal strDirPath As String)
        ' Handles Allow and Deny rules alike and ignores both SelectedAceTypelist and the selected
        ' rights, so every explicit rule on the file is sent for removal. The outer Try catches
        ' failures before or after the rule loop, for example when the access control list cannot
        ' be read.
        Try
            Dim objFileInfo As New FileInfo(strDirPath)
            ' Only the Access section is read. The protection flag taken from it below is captured
            ' before any rule is touched, so the original inheritance state can be restored at the
            ' end.
            _fileSecurity = System.IO.File.GetAccessControl(strDirPath, AccessControlSections.Access)
            ' Reset for each path. It is set True whenever a rule is attempted or fails, which is
            ' what later decides whether ApplyInheritanceToPath runs.
            _changesMade = False
            'Inheritance Enabled
            If _fileSecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If
            ' Passing True, False asks for explicit rules only, with identities given as
            ' SecurityIdentifier. The collection is built once here, so removals made through
            ' _fileSecurity inside the loop do not change what is enumerated.
            For Each _currentAccessRule In _fileSecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                ' Each rule has its own Try, so one rule that cannot be removed is logged and the
                ' loop continues with the next rule.
                Try
                    If Not _currentAccessRule.IsInherited Then
                        ' The rule's rights mask is compared by exact equality against three raw
                        ' values. A rule carrying exactly one of them is passed on with
                        ' FullControl as its rights. Any other mask, including one that merely
                        ' contains those bits, goes to the else-free branch with its own rights
                        ' unchanged.
                        If Not (_currentAccessRule.FileSystemRights = CType(268435456, FileSystemRights) Or _
                        _currentAccessRule.FileSystemRights = CType(-536805376, FileSystemRights) Or _
                        _currentAccessRule.FileSystemRights = CType(-1610612736, FileSystemRights)) Then
                            ' The copy keeps the rule's identity, inheritance flags, propagation
                            ' flags and Allow/Deny type, so the helper receives a rule describing
                            ' the same entry.
                            _copiedAccessRule = New FileSystemAccessRule(_currentAccessRule.IdentityReference, _currentAccessRule.FileSystemRights, _
                                _currentAccessRule.InheritanceFlags, _currentAccessRule.PropagationFlags, _currentAccessRule.AccessControlType)
                            RemoveSpecificAccountFromFile(_copiedAccessRule, _fileSecurity, objFileInfo)
                            _changesMade = True
                        Else
                            ' Same copy as above except that the rights are replaced by
                            ' FullControl, the form used for the three special masks.
                            _copiedAccessRule = New FileSystemAccessRule(_currentAccessRule.IdentityReference, FileSystemRights.FullControl, _
                                _currentAccessRule.InheritanceFlags, _currentAccessRule.PropagationFlags, _currentAccessRule.AccessControlType)
                            RemoveSpecificAccountFromFile(_copiedAccessRule, _fileSecurity, objFileInfo)
                            _changesMade = True
                        End If
                    End If
                Catch ex As Exception
                    ' After a per-rule failure the overall status turns false and the message is
                    ' added only if it is not already listed, so a failure repeated on many files
                    ' appears once. _changesMade is forced True so that inheritance is still
                    ' reapplied on a partly edited file.
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(Err.Description) Then
                        ErrorDescription.Add(Err.Description)
                    End If
                    WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveallFileAccountwithoutpermissionSelection")
                    _changesMade = True
                End Try
            Next
            ' Skipped when nothing was attempted. For example, a file whose only rules are
            ' inherited yields an empty loop and keeps its security untouched.
            If _changesMade Then
                ' The value passed back is the protection state read before the loop: True when
                ' rules were not protected, False when they were.
                ApplyInheritanceToPath(strDirPath, _inheritanceEnabled)
            End If
        Catch ex As Exception
            ' Outer failure, for example when GetAccessControl throws for a missing or
            ' inaccessible path. The same reporting is used, and no inheritance step follows.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveallFileAccountwithoutpermissionSelection")
            _changesMade = True
        End Try
    End Sub

    ''' <summary>
    ''' Method will be used to remove all explicit accounts with the selected permissions on the selected folder
    ''' </summary>
    ''' <param name="strDirPath"></param>
    ''' <remarks></remarks>
    Private Sub RemoveDirectoryAllAccounts(ByVal strDirPath As String)
        ' Removes the selected rights from explicit rules on one folder, filtered by ACE type,
        ' through RemoveRuleFromDirectory. A second pass then drops leftover explicit rules that
        ' hold only Synchronize.
        Try
            Dim objDirectoryInfo As New DirectoryInfo(strDirPath)
            ' The selected rights are gathered again for every folder. Each call in a recursive
            ' walk therefore uses whatever CollectSelectedPermissionforRevoke returns at that
            ' moment.
            _rights = CollectSelectedPermissionforRevoke()
            _directorySecurity = Directory.GetAccessControl(strDirPath, AccessControlSections.Access)
            _changesMade = False
            'Inheritance Enabled
            If _directorySecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If
            ' The enumeration holds explicit SID-based rules, fetched once before any removal.
            For Each _currentAccessRule In _directorySecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                Try
                    If Not _currentAccessRule.IsInherited Then

                        ' Precedence is Both, then Allow, then Deny. For example, a list holding
                        ' "Allow" and "Deny" processes Allow rules only. A list with none of the
                        ' three values touches no rule, so _changesMade stays False unless an
                        ' error occurs.
                        If SelectedAceTypelist.Contains("Both") Then
                            ' With Both, every explicit rule is passed regardless of its Allow or
                            ' Deny type, together with the rights selected for revoke.
                            RemoveRuleFromDirectory(_rights, _directorySecurity, _currentAccessRule, objDirectoryInfo)
                            _changesMade = True
                        ElseIf SelectedAceTypelist.Contains("Allow") Then
                            If _currentAccessRule.AccessControlType = AccessControlType.Allow Then
                                RemoveRuleFromDirectory(_rights, _directorySecurity, _currentAccessRule, objDirectoryInfo)
                                _changesMade = True
                            End If
                            'Process Selected ACE type is deny
                        ElseIf SelectedAceTypelist.Contains("Deny") Then
                            If _currentAccessRule.AccessControlType = AccessControlType.Deny Then
                                RemoveRuleFromDirectory(_rights, _directorySecurity, _currentAccessRule, objDirectoryInfo)
                                _changesMade = True
                            End If
                        End If
                    End If
                Catch ex As Exception
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(Err.Description) Then
                        ErrorDescription.Add(Err.Description)
                    End If
                    WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectoryAllAccounts")
                    _changesMade = True
                End Try
            Next
            ' The cleanup pass runs only for Both or Allow, so in Deny-only mode Synchronize-only
            ' rules are never removed here.
            If ((SelectedAceTypelist.Contains("Both") Or SelectedAceTypelist.Contains("Allow"))) Then
                ' The list is read again from the path rather than reusing the edited object, so
                ' this pass sees the rules as they stand after the first loop.
                _directorySecurity = Directory.GetAccessControl(strDirPath, AccessControlSections.Access)
                For Each _currentAccessRule In _directorySecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                    ' The comparison is exact. A rule whose rights equal Synchronize alone
                    ' matches, while one with ReadAndExecute, which includes Synchronize among
                    ' other bits, does not. Both sides of And are evaluated, so a rule is removed
                    ' only when it is explicit and its rights are exactly Synchronize.
                    If Not _currentAccessRule.IsInherited And _currentAccessRule.FileSystemRights = FileSystemRights.Synchronize Then
                        _copiedAccessRule = New FileSystemAccessRule(_currentAccessRule.IdentityReference, _currentAccessRule.FileSystemRights, _currentAccessRule.InheritanceFlags, _currentAccessRule.PropagationFlags, _currentAccessRule.AccessControlType)
                        ' The whole matching account rule is removed through
                        ' RemoveSpecificAccountFromDirectory instead of subtracting selected
                        ' rights.
                        RemoveSpecificAccountFromDirectory(_copiedAccessRule, _directorySecurity, objDirectoryInfo)
                        _changesMade = True
                    End If
                Next
            End If
            ' The inheritance state captured before both passes is restored only if a rule was
            ' attempted or an error occurred.
            If _changesMade Then
                ApplyInheritanceToPath(strDirPath, _inheritanceEnabled)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectoryAllAccounts")
            _changesMade = True
        End Try
    End Sub

    ''' <summary>
    ''' Method will be used to Traverse Subfolder for Remove all Account
    ''' </summary>
    ''' <param name="strDirPath"></param>
    ''' <remarks></remarks>
    Private Sub RemoveDirectoryAccountsRecursively(ByVal strDirPath As String)
        ' Entry point for a folder tree. Children are processed first, each through
        ' TraverseSubDirForRemoveAllAccounts, and the starting folder last, so every subfolder is
        ' finished before its parent's rules change.
        Dim objDirInfo1 As DirectoryInfo = Nothing
        Dim strSubDirPath As String = String.Empty
        Try
            objDirInfo1 = New DirectoryInfo(strDirPath)
            SetStausTextnew(_currentFolder, strDirPath, "Removing all existing explicit accounts with the selected permissions...", "")
            ' If listing the subfolders throws, for example because access is denied, control
            ' jumps to the Catch. The folder's own rules are then left unchanged, since its
            ' removal call comes after the listing.
            If objDirInfo1.GetDirectories().Count() <> 0 Then
                For Each objDirInfo As DirectoryInfo In objDirInfo1.GetDirectories()
                    strSubDirPath = objDirInfo.FullName
                    SetStausTextnew(_currentFolder, strDirPath, "Removing all existing explicit accounts with the selected permissions...", "")
                    ' Each child call catches its own errors, so a failure in one subtree does not
                    ' stop its siblings or the parent.
                    TraverseSubDirForRemoveAllAccounts(strSubDirPath)
                Next
                SetStausTextnew(_currentFolder, strDirPath, "Removing all existing explicit accounts with the selected permissions...", "")
                ' The parent is processed after all of its children have returned.
                RemoveDirectoryAllAccounts(strDirPath)
            Else
                ' A folder with no subfolders is processed directly.
                RemoveDirectoryAllAccounts(strDirPath)
            End If
        Catch ex As Exception
            ' This Catch does not set _changesMade, because no access control list is held at this
            ' level.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectoryAllAccountswithApplySubdir")
        End Try
    End Sub

    ''' <summary>
    ''' Method will be used to Removing all permission on the selected folder path at recusrively 
    ''' </summary>
    ''' <param name="strDirPath"></param>
    ''' <remarks></remarks>
    Private Sub TraverseSubDirForRemoveAllAccounts(ByVal strDirPath As String)
        Dim objDirInfo1 As DirectoryInfo = Nothing
        Dim objDirInfo As DirectoryInfo
        ' Same post-order shape as RemoveDirectoryAccountsRecursively, applied to every level
        ' below the starting folder. Recursion depth follows the depth of the folder tree.
        Try
            objDirInfo1 = New DirectoryInfo(strDirPath)
            SetStausTextnew(_currentFolder, strDirPath, "Removing all existing explicit accounts with the selected permissions...", "")
            If objDirInfo1.GetDirectories().Count() <> 0 Then
                For Each objDirInfo In objDirInfo1.GetDirectories()
                    SetStausTextnew(_currentFolder, objDirInfo.FullName, "Removing all existing explicit accounts with the selected permissions...", "")
                    ' The recursion reaches the deepest folders first. For a tree A\B\C the order
                    ' of removal is C, then B, then A.
                    TraverseSubDirForRemoveAllAccounts(objDirInfo.FullName)
                Next
                SetStausTextnew(_currentFolder, strDirPath, "Removing all existing explicit accounts with the selected permissions...", "")
                RemoveDirectoryAllAccounts(strDirPath)
            Else
                ' A leaf folder has its rules removed straight away.
                RemoveDirectoryAllAccounts(strDirPath)
            End If
        Catch ex As Exception
            ' The error is logged and the walk returns to the caller, which continues with the
            ' next sibling.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseSubDirpathforRemoveDirAllAccounts")
        End Try
    End Sub

    ''' <summary>
    ''' Method will be used to Removing all permission on the selected file path 
    ''' </summary>
    ''' <param name="strDirPath"></param>
    ''' <remarks></remarks>
    Private Sub RemoveFileAllAccounts(ByVal strDirPath As String)
        ' File counterpart of RemoveDirectoryAllAccounts. It uses the same ACE-type precedence and
        ' the same Synchronize-only cleanup, with the file removal helpers in place of the folder
        ' ones.
        Try
            Dim objFileInfo As New FileInfo(strDirPath)
            ' The rights to revoke are read for this file before the loop, so each rule below is
            ' given the same value.
            _rights = CollectSelectedPermissionforRevoke()
            _fileSecurity = System.IO.File.GetAccessControl(strDirPath, AccessControlSections.Access)
            _changesMade = False
            'Inheritance Enabled
            If _fileSecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If
            For Each _currentAccessRule In _fileSecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                Try

                    If Not _currentAccessRule.IsInherited Then

                        ' Both takes every explicit rule. Otherwise only rules of the chosen type
                        ' are passed, with Allow checked before Deny.
                        If SelectedAceTypelist.Contains("Both") Then
                            RemoveRuleFromFile(_rights, _fileSecurity, _currentAccessRule, objFileInfo)
                            _changesMade = True
                        ElseIf SelectedAceTypelist.Contains("Allow") Then
                            If _currentAccessRule.AccessControlType = AccessControlType.Allow Then
                                RemoveRuleFromFile(_rights, _fileSecurity, _currentAccessRule, objFileInfo)
                                _changesMade = True
                            End If

                        ElseIf SelectedAceTypelist.Contains("Deny") Then
                            If _currentAccessRule.AccessControlType = AccessControlType.Deny Then
                                RemoveRuleFromFile(_rights, _fileSecurity, _currentAccessRule, objFileInfo)
                                _changesMade = True
                            End If

                        End If
                    End If
                Catch ex As Exception
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(Err.Description) Then
                        ErrorDescription.Add(Err.Description)
                    End If
                    WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileAllAccounts")
                    ' A failing rule still counts as a change, so inheritance is reapplied even if
                    ' only some rules were edited.
                    _changesMade = True
                End Try

            Next
            ' Runs only when Both or Allow is selected. The file's rules are read again so this
            ' pass sees what the first loop left behind.
            If ((SelectedAceTypelist.Contains("Both") Or SelectedAceTypelist.Contains("Allow"))) Then
                _fileSecurity = System.IO.File.GetAccessControl(strDirPath, AccessControlSections.Access)
                For Each _currentAccessRule In _fileSecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                    ' Only explicit rules whose rights equal exactly Synchronize are removed as
                    ' whole account entries.
                    If Not _currentAccessRule.IsInherited And _currentAccessRule.FileSystemRights = FileSystemRights.Synchronize Then
                        _copiedAccessRule = New FileSystemAccessRule(_currentAccessRule.IdentityReference, _currentAccessRule.FileSystemRights, _currentAccessRule.InheritanceFlags, _currentAccessRule.PropagationFlags, _currentAccessRule.AccessControlType)
                        RemoveSpecificAccountFromFile(_copiedAccessRule, _fileSecurity, objFileInfo)
                        _changesMade = True
                    End If
                Next
            End If
            If _changesMade Then
                ApplyInheritanceToPath(strDirPath, _inheritanceEnabled)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileAllAccounts")
            _changesMade = True
        End Try
    End Sub

    ''' <summary>
    ''' Method will be used to Removing the selected accounts on the selected folder path 
    ''' </summary>
    ''' <param name="strDirPath"></param>
    ''' <remarks></remarks>
    Private Sub RemoveDirectorySelectedAccounts(ByVal strDirPath As String)
        ' Removes the selected rights from explicit rules that belong to the accounts in
        ' SelectedAccounts on one folder, rather than from every explicit rule.
        Try
            Dim objDirectoryInfo As New DirectoryInfo(strDirPath)
            _rights = CollectSelectedPermissionforRevoke()
            _directorySecurity = Directory.GetAccessControl(strDirPath, AccessControlSections.Access)
            _changesMade = False
            'Inheritance Enabled
            If _directorySecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If
            ' Each selected account is resolved to a SID string for this path, and the folder's
            ' rules are then scanned once for that SID.
            For Each strSelAccount As String In SelectedAccounts
                _accountSid = GetSidValue(strSelAccount, strDirPath)
                ' An empty result means the account could not be resolved. That case is reported
                ' as an error in the Else branch, and the remaining accounts are still processed.
                If _accountSid <> String.Empty Then
                    ' The rules are taken again from _directorySecurity for each account, so
                    ' removals made for an earlier account are reflected here.
                    For Each _currentAccessRule In _directorySecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                        Try
                            ' The identity is a SecurityIdentifier, so its string form is a SID,
                            ' and it is compared with _accountSid ignoring case. Inherited rules
                            ' are skipped even when their SID matches.
                            If Not _currentAccessRule.IsInherited And String.Equals(_accountSid, _currentAccessRule.IdentityReference.ToString(), StringComparison.InvariantCultureIgnoreCase) Then

                                ' With Both, the loop continues after a match, so every explicit
                                ' rule of this account is processed, both Allow and Deny.
                                If SelectedAceTypelist.Contains("Both") Then
                                    RemoveSpecificRuleFromDirectory(_rights, _directorySecurity, _currentAccessRule, objDirectoryInfo)
                                    _changesMade = True

                                ElseIf SelectedAceTypelist.Contains("Allow") Then
                                    If _currentAccessRule.AccessControlType = AccessControlType.Allow Then
                                        RemoveSpecificRuleFromDirectory(_rights, _directorySecurity, _currentAccessRule, objDirectoryInfo)
                                        _changesMade = True
                                        ' With Allow, the scan for this account stops after the
                                        ' first matching Allow rule, and the next selected account
                                        ' begins.
                                        Exit For
                                    End If

                                ElseIf SelectedAceTypelist.Contains("Deny") Then
                                    If _currentAccessRule.AccessControlType = AccessControlType.Deny Then
                                        RemoveSpecificRuleFromDirectory(_rights, _directorySecurity, _currentAccessRule, objDirectoryInfo)
                                        _changesMade = True
                                        ' With Deny, only the first matching explicit Deny rule of
                                        ' this account is processed before moving to the next
                                        ' account.
                                        Exit For
                                    End If

                                End If
                            End If
                        Catch ex As Exception
                            IsErrorFreeStatus = False
                            If Not ErrorDescription.Contains(Err.Description) Then
                                ErrorDescription.Add(Err.Description)
                            End If
                            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectorySelectedAccountswithExactMatch")
                            _changesMade = True
                        End Try

                    Next
                Else
                    ' The message uses _accountName, not strSelAccount. _changesMade is set so
                    ' that inheritance is still reapplied for this path.
                    IsErrorFreeStatus = False
                    ErrorDescription.Add("Unable to remove the selected ACL entry: " + _accountName + " from the path " + strDirPath)
                    WriteToLog(Err.Number, "Unable to remove the selected ACL entry: " + _accountName + " from the path " + strDirPath, "DataCom-Permission Manager", "RemoveDirectorySelectedAccountswithExactMatch")
                    _changesMade = True
                End If
            Next
            ' Runs once after all accounts, with the protection state read before any removal.
            If _changesMade Then
                ApplyInheritanceToPath(strDirPath, _inheritanceEnabled)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectorySelectedAccountswithExactMatch")
            _changesMade = True
        End Try
    End Sub

    ''' <summary>
    ''' Method will be used to Removing the selected accounts on the selected File path
    ''' </summary>
    ''' <param name="strDirPath"></param>
    ''' <remarks></remarks>
    Private Sub RemoveFileSelectedAccounts(ByVal strDirPath As String)
        ' File counterpart of RemoveDirectorySelectedAccounts. It has the same account-by-account
        ' SID match, the same ACE-type precedence and the same early exit for Allow and Deny.
        Try
            Dim objFileInfo As New FileInfo(strDirPath)
            _rights = CollectSelectedPermissionforRevoke()
            _fileSecurity = System.IO.File.GetAccessControl(strDirPath, AccessControlSections.Access)
            _changesMade = False
            'Inheritance Enabled
            If _fileSecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If
            ' An empty SelectedAccounts leaves the loop without changes, so the file keeps its
            ' rules and no inheritance step runs.
            For Each strSelAccount As String In SelectedAccounts
                _accountSid = GetSidValue(strSelAccount, strDirPath)
                If _accountSid <> String.Empty Then
                    For Each _currentAccessRule In _fileSecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                        Try

                            ' The match requires an explicit rule whose SID string equals the
                            ' resolved SID, ignoring case.
                            If Not _currentAccessRule.IsInherited And String.Equals(_accountSid, _currentAccessRule.IdentityReference.ToString(), StringComparison.InvariantCultureIgnoreCase) Then

                                If SelectedAceTypelist.Contains("Both") Then
                                    RemoveSpecificRuleFromFile(_rights, _fileSecurity, _currentAccessRule, objFileInfo)
                                    _changesMade = True
                                ElseIf SelectedAceTypelist.Contains("Allow") Then
                                    If _currentAccessRule.AccessControlType = AccessControlType.Allow Then
                                        RemoveSpecificRuleFromFile(_rights, _fileSecurity, _currentAccessRule, objFileInfo)
                                        _changesMade = True
                                        ' After the first matching Allow rule, the scan moves on
                                        ' to the next selected account.
                                        Exit For
                                    End If

                                ElseIf SelectedAceTypelist.Contains("Deny") Then
                                    If _currentAccessRule.AccessControlType = AccessControlType.Deny Then
                                        RemoveSpecificRuleFromFile(_rights, _fileSecurity, _currentAccessRule, objFileInfo)
                                        _changesMade = True
                                        Exit For
                                    End If

                                End If
                            End If
                        Catch ex As Exception
                            IsErrorFreeStatus = False
                            If Not ErrorDescription.Contains(Err.Description) Then
                                ErrorDescription.Add(Err.Description)
                            End If
                            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileSelectedAccountswithExactMatch")
                            _changesMade = True
                        End Try

                    Next
                Else
                    IsErrorFreeStatus = False
                    ' The unresolved account is reported and the loop continues with the remaining
                    ' accounts.
                    ErrorDescription.Add("Unable to remove the selected ACL entry: " + _accountName + " from the path " + strDirPath)
                    WriteToLog(Err.Number, "Unable to remove the selected ACL entry: " + _accountName + " from the path " + strDirPath, "DataCom-Permission Manager", "RemoveFileSelectedAccountswithExactMatch")
                    _changesMade = True
                End If
            Next
            If _changesMade Then
                ApplyInheritanceToPath(strDirPath, _inheritanceEnabled)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileSelectedAccountswithExactMatch")
            _changesMade = True
        End Try
    End Sub

    ''' <summary>
    ''' Method will be used to Removing all explicit accounts on the selected folder path for the selected ACE type (Allow, Deny or Both)
    ''' </summary>
    ''' <param name="strDirPath"></param>
    ''' <remarks></remarks>
    Private Sub RemoveDirectoryAllAccountsExactMatch(ByVal strDirPath As String)
        ' Like RemoveDirectoryAllAccounts, it takes every explicit rule filtered by ACE type, but
        ' each rule goes to RemoveSpecificRuleFromDirectory and there is no Synchronize-only
        ' cleanup pass.
        Try
            Dim objDirectoryInfo As New DirectoryInfo(strDirPath)
            _directorySecurity = Directory.GetAccessControl(strDirPath, AccessControlSections.Access)
            _changesMade = False
            'Inheritance Enabled
            If _directorySecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If
            ' The rights are collected after the protection flag is read. Neither step depends on
            ' the other, and both are done before any rule is touched.
            _rights = CollectSelectedPermissionforRevoke()
            For Each _currentAccessRule In _directorySecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                Try

                    If Not _currentAccessRule.IsInherited Then

                        ' Precedence is again Both, then Allow, then Deny. Unlike the
                        ' selected-account version there is no early exit, so every explicit rule
                        ' of the chosen type is processed.
                        If SelectedAceTypelist.Contains("Both") Then
                            RemoveSpecificRuleFromDirectory(_rights, _directorySecurity, _currentAccessRule, objDirectoryInfo)
                            _changesMade = True
                        ElseIf SelectedAceTypelist.Contains("Allow") Then
                            If _currentAccessRule.AccessControlType = AccessControlType.Allow Then
                                RemoveSpecificRuleFromDirectory(_rights, _directorySecurity, _currentAccessRule, objDirectoryInfo)
                                _changesMade = True
                            End If

                        ElseIf SelectedAceTypelist.Contains("Deny") Then
                            If _currentAccessRule.AccessControlType = AccessControlType.Deny Then
                                RemoveSpecificRuleFromDirectory(_rights, _directorySecurity, _currentAccessRule, objDirectoryInfo)
                                _changesMade = True
                            End If

                        End If
                    End If
                Catch ex As Exception
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(Err.Description) Then
                        ErrorDescription.Add(Err.Description)
                    End If
                    WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectoryAllAccountswithExactMatch")
                    _changesMade = True
                End Try

            Next
            ' Inheritance is reapplied only when at least one rule was attempted or failed.
            If _changesMade Then
                ApplyInheritanceToPath(strDirPath, _inheritanceEnabled)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectoryAllAccountswithExactMatch")
            _changesMade = True
        End Try
    End Sub

#End Region

#Region "Apply Subdirectory-Remove Selected permission for Selected Account"
    ''' <summary>
    ''' Method will be used to Removing the selected accounts in the Selected Directory path recusrively
    ''' </summary>
    ''' <param name="strDirPath"></param>
    ''' <remarks></remarks>
    Private Sub RemoveDirectorySelectedAccountsRecursively(ByVal strDirPath As String)
        ' Entry point for removing the selected accounts across a folder tree. Subfolders are
        ' handled first through TraverseRemoveDirectorySelectedAccountswithExactMatch, then the
        ' starting folder.
        Dim objDirInfo1 As DirectoryInfo = Nothing
        Dim strSubDirPath As String = String.Empty
        Try
            objDirInfo1 = New DirectoryInfo(strDirPath)
            SetStausTextnew(_currentFolder, strDirPath, "Removing the selected accounts with the selected permissions...", "")
            ' If the subfolder listing throws, the Catch logs it and the starting folder's own
            ' rules are not changed.
            If objDirInfo1.GetDirectories().Count() <> 0 Then
                For Each objDirInfo As DirectoryInfo In objDirInfo1.GetDirectories()
                    strSubDirPath = objDirInfo.FullName
                    SetStausTextnew(_currentFolder, strSubDirPath, "Removing the selected accounts with the selected permissions...", "")
                    ' Each subtree handles and logs its own errors, so the loop continues with the
                    ' next sibling.
                    TraverseRemoveDirectorySelectedAccountswithExactMatch(strSubDirPath)
                Next
                SetStausTextnew(_currentFolder, strDirPath, "Removing the selected accounts with the selected permissions...", "")
                ' The parent is processed last, after every child has returned.
                ' RemoveDirectorySelectedAccounts can therefore reuse the shared fields without
                ' any overlap.
                RemoveDirectorySelectedAccounts(strDirPath)
            Else
                'If there is no subdirectory remove permission 
                RemoveDirectorySelectedAccounts(strDirPath)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectorySelectedAccountswithExactMatchwithApplySubDir")
        End Try
    End Sub

    ''' <summary>
    ''' Method will be used to remove permission on the selected Folder path recusivvely traverse for sub folder
    ''' </summary>
    ''' <param name="strDirPath"></param>
    ''' <remarks></remarks>
    Private Sub TraverseRemoveDirectorySelectedAccountswithExactMatch(ByVal strDirPath As String)
        Dim objDirInfo As DirectoryInfo = Nothing
        Dim objDirInfoTemp As DirectoryInfo
        ' Recursive step below the starting folder. For a tree A\B\C the order is C, then B, then
        ' A. A folder whose listing fails is skipped together with its whole subtree.
        Try
            objDirInfo = New DirectoryInfo(strDirPath)
            SetStausTextnew(_currentFolder, strDirPath, "Removing the selected accounts with the selected permissions...", "")
            If objDirInfo.GetDirectories().Count() <> 0 Then
                For Each objDirInfoTemp In objDirInfo.GetDirectories()
                    SetStausTextnew(_currentFolder, objDirInfoTemp.FullName, "Removing the selected accounts with the selected permissions...", "")
                    TraverseRemoveDirectorySelectedAccountswithExactMatch(objDirInfoTemp.FullName)
                Next
                SetStausTextnew(_currentFolder, strDirPath, "Removing the selected accounts with the selected permissions...", "")
                RemoveDirectorySelectedAccounts(strDirPath)
            Else
                ' A leaf folder has the selected accounts removed straight away.
                RemoveDirectorySelectedAccounts(strDirPath)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseRemoveDirectorySelectedAccountswithExactMatch")
        End Try
    End Sub

#End Region

End Class
