' Changes NTFS access rules on the path held in SharedFolder for a selected account. The public
' entry points first check whether the path is a directory or a file and pass it to a matching
' private worker. Each worker reads the access section of the ACL into the shared
' _directorySecurity or _fileSecurity field, edits it, and writes it back through _directoryInfo
' or _fileInfo. The replace and remove helpers work on the entry mGlob.shareEnum.Shares(Indexer)
' and on whatever security and info objects those fields already hold, so they need those fields
' loaded for the target first. Every method catches its own exceptions: it clears
' IsErrorFreeStatus, adds the message to ErrorDescription unless it is already there, and logs
' through mGlob.WriteToLog, so callers read those fields rather than catching.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security
Imports System.Security.Principal
Imports System.Threading
Imports System.Collections.Generic
Imports NTFSManagerCommon


Partial Public Class PermissionManager


    ''' <summary>
    ''' Moves the explicit entry Shares(Indexer) from its own SID to the SID string SidvaltoReplace
    ''' and keeps the entry's rights, inheritance flags, propagation flags and allow/deny type. It
    ''' works on the ACL already held in _directorySecurity and writes it back through
    ''' _directoryInfo, so both must describe the target directory before the call. An inherited
    ''' entry is left untouched, and a message naming accnametoreplace and SharedFolder is recorded
    ''' instead.
    ''' </summary>
    Private Sub ReplaceSelectedAccountOnDirectory(ByVal Indexer As Integer, ByVal accnametoreplace As String, ByVal SidvaltoReplace As String, ByVal permissionchosenflag As Boolean)
        Try
            Dim accessRule As FileSystemAccessRule
            Dim AccessSelect As FileSystemAccessRule
            Dim allowrule As FileSystemAccessRule

            If mGlob.shareEnum.Shares(Indexer).Isinherited = False Then
                ' _accountSid is a class field, so this overwrites any SID that an earlier call
                ' left there.
                _accountSid = mGlob.shareEnum.Shares(Indexer).Sidvalue.ToString
                ' Both branches below build the old and new rules from the same entry fields and
                ' call the same methods. Entries with one of the three listed Permissions values
                ' therefore end up the same as all other entries.
                If Not (mGlob.shareEnum.Shares(Indexer).Permissions = -1610612736 Or mGlob.shareEnum.Shares(Indexer).Permissions = -536805376 Or mGlob.shareEnum.Shares(Indexer).Permissions = 268435456) Then
                    allowrule = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), _
                       mGlob.shareEnum.Shares(Indexer).Permissions, _
                       mGlob.shareEnum.Shares(Indexer).inheritanceflag, _
                       mGlob.shareEnum.Shares(Indexer).Propagationflag, _
                       mGlob.shareEnum.Shares(Indexer).AccessType)
                    ' The new account is parsed before the old entry is removed, and the removal
                    ' is written together with the add. If SidvaltoReplace is not a valid SID
                    ' string, the constructor throws and the entry stays, in memory and on disk.
                    accessRule = New FileSystemAccessRule(New SecurityIdentifier(SidvaltoReplace), _
                                       mGlob.shareEnum.Shares(Indexer).Permissions, _
                                       mGlob.shareEnum.Shares(Indexer).inheritanceflag, _
                                       mGlob.shareEnum.Shares(Indexer).Propagationflag, _
                                       mGlob.shareEnum.Shares(Indexer).AccessType)
                    ' RemoveAccessRuleSpecific drops only an ACE whose SID, rights, flags and type
                    ' all match exactly. If the stored entry no longer matches the ACL, the old
                    ' ACE stays, and the new account is still added next to it.
                    _directorySecurity.RemoveAccessRuleSpecific(allowrule)
                    ' AddAccessRule merges into an existing ACE with the same SID, type and flags
                    ' instead of adding a duplicate.
                    _directorySecurity.AddAccessRule(accessRule)
                    ' SetAccessControl writes the whole access section held in memory, including
                    ' any earlier unsaved edits to _directorySecurity.
                    _directoryInfo.SetAccessControl(_directorySecurity)
                Else
                    AccessSelect = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), _
                      mGlob.shareEnum.Shares(Indexer).Permissions, _
                      mGlob.shareEnum.Shares(Indexer).inheritanceflag, _
                      mGlob.shareEnum.Shares(Indexer).Propagationflag, _
                      mGlob.shareEnum.Shares(Indexer).AccessType)
                    accessRule = New FileSystemAccessRule(New SecurityIdentifier(SidvaltoReplace.ToString), _
                          mGlob.shareEnum.Shares(Indexer).Permissions, _
                          mGlob.shareEnum.Shares(Indexer).inheritanceflag, _
                          mGlob.shareEnum.Shares(Indexer).Propagationflag, _
                          mGlob.shareEnum.Shares(Indexer).AccessType)
                    ' This is the same exact-match removal as in the first branch, with the same
                    ' result when nothing matches.
                    _directorySecurity.RemoveAccessRuleSpecific(AccessSelect)
                    _directorySecurity.AddAccessRule(accessRule)
                    _directoryInfo.SetAccessControl(_directorySecurity)
                End If
            Else
                IsErrorFreeStatus = False
                If Not ErrorDescription.Contains("Unable to replace '" & accnametoreplace & "' in the permission list of '" & SharedFolder & "' directory, because the account permissions are inherited from its parent") Then ErrorDescription.Add("Unable to replace '" & accnametoreplace & "' in the permission list of '" & SharedFolder & "' directory, because the account permissions are inherited from its parent")
                mGlob.WriteToLog(Err.Number, "Unable to replace '" & accnametoreplace & "' in the permission list of '" & SharedFolder & "' directory, because the account permissions are inherited from its parent", "DataCom-Permission Manager", "checkandReplaceSelectedAccountforDir")
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "checkandReplaceSelectedAccountforDir", "DataCom-Permission Manager")
        End Try
    End Sub

    ''' <summary>
    ''' This is the file counterpart of ReplaceSelectedAccountOnDirectory, with the same
    ''' precondition: _fileSecurity and _fileInfo must already describe the target file. Here the
    ''' old rule is built with FullControl instead of the entry's own Permissions, so removal does
    ''' not depend on matching the stored rights exactly.
    ''' </summary>
    Private Sub ReplaceSelectedAccountOnFile(ByVal Indexer As Integer, ByVal accnametoreplace As String, ByVal SidvaltoReplace As String)
        Try
            Dim accessRule As FileSystemAccessRule
            Dim AccessSelect As FileSystemAccessRule
            Dim allowrule As FileSystemAccessRule
            If mGlob.shareEnum.Shares(Indexer).Isinherited = False Then
                _accountSid = mGlob.shareEnum.Shares(Indexer).Sidvalue.ToString
                ' The branch picks the removal method. For most values, RemoveAccessRule removes
                ' rights from ACEs of the old SID that share the entry's type and flags. For the
                ' three listed values, RemoveAccessRuleAll removes every ACE of that SID and type.
                If Not (mGlob.shareEnum.Shares(Indexer).Permissions = -1610612736 Or mGlob.shareEnum.Shares(Indexer).Permissions = -536805376 Or mGlob.shareEnum.Shares(Indexer).Permissions = 268435456) Then
                    allowrule = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), _
                      FileSystemRights.FullControl, _
                      mGlob.shareEnum.Shares(Indexer).inheritanceflag, _
                      mGlob.shareEnum.Shares(Indexer).Propagationflag, _
                      mGlob.shareEnum.Shares(Indexer).AccessType)
                    ' The new rule is built before the removal, and removal and add are written
                    ' together, so a failure on the way leaves the old account's entry.
                    accessRule = New FileSystemAccessRule(New SecurityIdentifier(SidvaltoReplace), _
                       mGlob.shareEnum.Shares(Indexer).Permissions, _
                       mGlob.shareEnum.Shares(Indexer).inheritanceflag, _
                       mGlob.shareEnum.Shares(Indexer).Propagationflag, _
                       mGlob.shareEnum.Shares(Indexer).AccessType)
                    ' Passing FullControl as the rights to remove clears every right from the
                    ' matching ACEs, so the old account loses that entry whatever rights it held.
                    _fileSecurity.RemoveAccessRule(allowrule)
                    _fileSecurity.AddAccessRule(accessRule)
                    _fileInfo.SetAccessControl(_fileSecurity)
                Else
                    AccessSelect = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), _
                       FileSystemRights.FullControl, _
                       mGlob.shareEnum.Shares(Indexer).inheritanceflag, _
                       mGlob.shareEnum.Shares(Indexer).Propagationflag, _
                       mGlob.shareEnum.Shares(Indexer).AccessType)
                    accessRule = New FileSystemAccessRule(New SecurityIdentifier(SidvaltoReplace), _
                                       mGlob.shareEnum.Shares(Indexer).Permissions, _
                                       mGlob.shareEnum.Shares(Indexer).inheritanceflag, _
                                       mGlob.shareEnum.Shares(Indexer).Propagationflag, _
                                       mGlob.shareEnum.Shares(Indexer).AccessType)
                    ' RemoveAccessRuleAll ignores the rights and flags of AccessSelect and uses
                    ' only its SID and allow/deny type.
                    _fileSecurity.RemoveAccessRuleAll(AccessSelect)
                    _fileSecurity.AddAccessRule(accessRule)
                    _fileInfo.SetAccessControl(_fileSecurity)
                End If
            Else
                IsErrorFreeStatus = False
                If Not ErrorDescription.Contains("Unable to replace '" & accnametoreplace & "' in the permission list of '" & SharedFolder & "' directory, because the account permissions are inherited from its parent") Then ErrorDescription.Add("Unable to replace '" & accnametoreplace & "' in the permission list of '" & SharedFolder & "' directory, because the account permissions are inherited from its parent")
                mGlob.WriteToLog(Err.Number, "Unable to replace '" & accnametoreplace & "' in the permission list of '" & SharedFolder & "' directory, because the account permissions are inherited from its parent", "DataCom-Permission Manager", "checkandReplaceSelectedAccountforFile")
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "checkandReplaceSelectedAccountforFile", "DataCom-Permission Manager")
        End Try
    End Sub

    ''' <summary>
    ''' Removes the explicit entry Shares(Indexer) from the ACL already loaded in _directorySecurity
    ''' and writes the result back through _directoryInfo. Inherited entries are refused with a
    ''' message naming accnametoDelete and SharedFolder.
    ''' </summary>
    Private Sub RemoveSelectedAccountFromDirectory(ByVal Indexer As Integer, ByVal accnametoDelete As String, ByVal permissionchosenflag As Boolean)
        Try
            Dim ObjAccessRule As FileSystemAccessRule
            Dim AccessSelect As FileSystemAccessRule


            If mGlob.shareEnum.Shares(Indexer).Isinherited = False Then
                _accountSid = mGlob.shareEnum.Shares(Indexer).Sidvalue.ToString
                ' Worked case: the old SID holds an allow Modify ACE with the entry's flags and
                ' also an allow Read ACE with other flags. The first branch clears only the Modify
                ' ACE, because its flags match. The RemoveAccessRuleAll branch clears both.
                If Not (mGlob.shareEnum.Shares(Indexer).Permissions = -1610612736 Or mGlob.shareEnum.Shares(Indexer).Permissions = -536805376 Or mGlob.shareEnum.Shares(Indexer).Permissions = 268435456) Then
                    ObjAccessRule = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), _
                       FileSystemRights.FullControl, _
                       mGlob.shareEnum.Shares(Indexer).inheritanceflag, _
                       mGlob.shareEnum.Shares(Indexer).Propagationflag, _
                       mGlob.shareEnum.Shares(Indexer).AccessType)
                    ' With FullControl as the rights, every right in the matching ACE is removed,
                    ' not only the rights stored in the entry.
                    _directorySecurity.RemoveAccessRule(ObjAccessRule)
                    _directoryInfo.SetAccessControl(_directorySecurity)
                Else
                    AccessSelect = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), _
                      FileSystemRights.FullControl, _
                      mGlob.shareEnum.Shares(Indexer).inheritanceflag, _
                      mGlob.shareEnum.Shares(Indexer).Propagationflag, _
                      mGlob.shareEnum.Shares(Indexer).AccessType)
                    ' This removes every allow or deny ACE of the SID, matching the entry's
                    ' AccessType, whatever its rights or inheritance flags.
                    _directorySecurity.RemoveAccessRuleAll(AccessSelect)
                    _directoryInfo.SetAccessControl(_directorySecurity)
                End If
            Else
                IsErrorFreeStatus = False
                If Not ErrorDescription.Contains("Unable to remove the account " & accnametoDelete & " from the directory " & SharedFolder & " permission list, because the account permissions are inherited from its parent") Then ErrorDescription.Add("Unable to remove the account " & accnametoDelete & " from the directory " & SharedFolder & " permission list, because the account permissions are inherited from its parent")
                mGlob.WriteToLog(Err.Number, "Unable to remove the account " & accnametoDelete & " from the directory " & SharedFolder & " permission list, because the account permissions are inherited from its parent", "DataCom-Permission Manager", "checkandRemoveSelectedAccountforDir")
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "checkandRemoveSelectedAccountforDir", "DataCom-Permission Manager")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the allow rights of SelectedAccountSid on SharedFolder. A path that exists as a
    ''' directory is checked first and goes to the directory worker. Only a path that is not a
    ''' directory is tried as a file. If the path is neither, the message "&lt;path&gt; not found"
    ''' is recorded once.
    ''' </summary>
    Public Sub UpdateAdvancedAllowpermissiononAccount()
        Try
            SetStausTextnew(SharedFolder, "", "Updating allow permissions for the selected account...", "")
            If System.IO.Directory.Exists(SharedFolder) Then
                ApplyAllowRulesToDirectory(SharedFolder)
            ElseIf System.IO.File.Exists(SharedFolder) Then
                ApplyAllowRulesToFile(SharedFolder)
            Else
                IsErrorFreeStatus = False
                If Not ErrorDescription.Contains(SharedFolder & " not found") Then ErrorDescription.Add(SharedFolder & " not found")
                mGlob.WriteToLog(Err.Number, SharedFolder & " not found", "DataCom-Permission Manager", "UpdateAdvancedAllowpermissiononAccount")
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "UpdateAdvancedAllowpermissiononAccount", "DataCom-Permission Manager")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the allow rule for the selected account on a directory, built from Allowpermissions,
    ''' Inheritenceflag and Propagationflag. It also reloads _directoryInfo and _directorySecurity
    ''' for this path, which the replace and remove helpers later rely on.
    ''' </summary>
    Private Sub ApplyAllowRulesToDirectory(ByVal path As String)
        Try
            Dim id As Integer
            Dim accessRule As FileSystemAccessRule
            _directoryInfo = New DirectoryInfo(path)
            ' Only the access section is read, so the write-back below leaves owner and audit data
            ' as they are.
            _directorySecurity = Directory.GetAccessControl(path, AccessControlSections.Access)
            ' A protected ACL blocks inheritance from the parent. _inheritanceEnabled stores the
            ' opposite, so it is True exactly when inheritance is on, and it is passed to
            ' ApplyInheritanceToPath below.
            If _directorySecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If

            SetStausTextnew(path, SelectedAccountname, "Updating allow permissions for the selected account...", "")
            _accountSid = SelectedAccountSid.ToString
            ' The loop body does not use id, so each pass writes the same rule. With an empty
            ' lstSelectedIndex no rule is written, but the inheritance step below still runs.
            For Each id In lstSelectedIndex
                accessRule = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), _
                   Allowpermissions, _
                   Inheritenceflag, _
                   Propagationflag, _
                   AccessControlType.Allow)
                ' Set replaces every allow ACE of this SID with the one rule, and deny ACEs are
                ' not touched. Example: an account holding allow Read and allow Write, with
                ' Allowpermissions set to Read, keeps only Read.
                _directorySecurity.ModifyAccessRule(AccessControlModification.Set, accessRule, True)
                ' Each change is written to disk at once inside the loop, so an exception on a
                ' later pass leaves the earlier writes in place.
                _directoryInfo.SetAccessControl(_directorySecurity)
            Next
            ' For paths that are not on a local drive, ApplyInheritanceToPath runs with the
            ' inheritance state read before the edit.
            If Me.IslocalDrive = False Then
                ApplyInheritanceToPath(path, _inheritanceEnabled)
            End If
          
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "UpdateAdvancedAllowpermissiononAccountforDir", "DataCom-Permission Manager")
        End Try
    End Sub

    ''' <summary>
    ''' This is the file counterpart of ApplyAllowRulesToDirectory. It loads _fileInfo and
    ''' _fileSecurity and applies the same allow rule, inheritance check and loop to a single file.
    ''' </summary>
    Private Sub ApplyAllowRulesToFile(ByVal path As String)
        Try
            Dim id As Integer
            Dim accessRule As FileSystemAccessRule
            _fileInfo = New FileInfo(path)
            ' As with directories, only the access section is read and written back.
            _fileSecurity = File.GetAccessControl(path, AccessControlSections.Access)
            If _fileSecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If

            SetStausTextnew(path, SelectedAccountname, "Updating allow permissions for the selected account...", "")
            _accountSid = SelectedAccountSid.ToString
            For Each id In lstSelectedIndex
                accessRule = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), _
                   Allowpermissions, _
                   Inheritenceflag, _
                   Propagationflag, _
                   AccessControlType.Allow)
                ' Set replaces all allow ACEs of the SID on the file with this rule. Deny ACEs
                ' stay.
                _fileSecurity.ModifyAccessRule(AccessControlModification.Set, accessRule, True)
                _fileInfo.SetAccessControl(_fileSecurity)
            Next
            ' Non-local paths get the same ApplyInheritanceToPath call as directories, with the
            ' flag read from the file's ACL.
            If Me.IslocalDrive = False Then
                ApplyInheritanceToPath(path, _inheritanceEnabled)
            End If
           
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, " UpdateAdvancedAllowpermissiononAccountforFile", "DataCom-Permission Manager")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the deny rights of the selected account on SharedFolder. The directory is tested before
    ''' the file, and a path that is neither is recorded as "&lt;path&gt; not found".
    ''' </summary>
    Public Sub UpdateAdvancedDenypermissiononAccount()
        Try
            SetStausTextnew(SharedFolder, "", "Updating deny permissions for the selected account...", "")
            If System.IO.Directory.Exists(SharedFolder) Then
                ApplyDenyRulesToDirectory(SharedFolder)
            ElseIf System.IO.File.Exists(SharedFolder) Then
                ApplyDenyRulesToFile(SharedFolder)
            Else
                IsErrorFreeStatus = False
                If Not ErrorDescription.Contains(SharedFolder & " not found") Then ErrorDescription.Add(SharedFolder & " not found")
                mGlob.WriteToLog(Err.Number, SharedFolder & " not found", "DataCom-Permission Manager", "UpdateAdvancedDenypermissiononAccount")
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "UpdateAdvancedDenypermissiononAccount")
        End Try
    End Sub

    ''' <summary>
    ''' Works like ApplyAllowRulesToDirectory but builds a Deny rule from Denypermissions. Its edits
    ''' therefore touch only deny ACEs.
    ''' </summary>
    Private Sub ApplyDenyRulesToDirectory(ByVal path As String)
        Try
            Dim id As Integer
            Dim accessRule As FileSystemAccessRule
            _directoryInfo = New DirectoryInfo(path)
            ' The fresh read here discards any unsaved changes a previous caller left in
            ' _directorySecurity.
            _directorySecurity = Directory.GetAccessControl(path, AccessControlSections.Access)
            If _directorySecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If
            SetStausTextnew(path, SelectedAccountname, "Updating deny permissions for the selected account...", "")
            _accountSid = SelectedAccountSid.ToString
            For Each id In lstSelectedIndex
                accessRule = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), _
                   Denypermissions, _
                   Inheritenceflag, _
                   Propagationflag, _
                  AccessControlType.Deny)
                ' Set with a Deny rule replaces every deny ACE of the SID and leaves its allow
                ' ACEs alone. Example: a deny Write ACE becomes deny Delete when Denypermissions
                ' is Delete.
                _directorySecurity.ModifyAccessRule(AccessControlModification.Set, accessRule, True)
                _directoryInfo.SetAccessControl(_directorySecurity)
            Next
            ' As in the allow path, only non-local paths get ApplyInheritanceToPath, using the
            ' state recorded before the edit.
            If Me.IslocalDrive = False Then
                ApplyInheritanceToPath(path, _inheritanceEnabled)
            End If
           
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "UpdateAdvancedDenypermissiononAccountforDir")
        End Try
    End Sub


    ''' <summary>
    ''' This is the file counterpart of ApplyDenyRulesToDirectory. It reloads _fileInfo and
    ''' _fileSecurity and writes one deny rule per pass of the loop.
    ''' </summary>
    Private Sub ApplyDenyRulesToFile(ByVal path As String)
        Try
            Dim id As Integer
            Dim accessRule As FileSystemAccessRule
            _fileInfo = New FileInfo(path)
            _fileSecurity = File.GetAccessControl(path, AccessControlSections.Access)
            If _fileSecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If

            SetStausTextnew(path, SelectedAccountname, "Updating deny permissions for the selected account...", "")
            _accountSid = SelectedAccountSid.ToString
            For Each id In lstSelectedIndex
                accessRule = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), _
                   Denypermissions, _
                   Inheritenceflag, _
                   Propagationflag, _
                   AccessControlType.Deny)
                ' Allow ACEs of the SID on the file are kept. Only its deny ACEs are replaced.
                _fileSecurity.ModifyAccessRule(AccessControlModification.Set, accessRule, True)
                _fileInfo.SetAccessControl(_fileSecurity)
            Next
            ' Inheritance is reapplied only for paths that are not on a local drive.
            If Me.IslocalDrive = False Then
                ApplyInheritanceToPath(path, _inheritanceEnabled)
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "UpdateAdvancedDenypermissiononAccountforFile")
        End Try
    End Sub

    ''' <summary>
    ''' Sends SharedFolder to RemoveBasicAllowRightsForDirectory or RemoveBasicAllowRightsForFile.
    ''' As in the other entry points, it tests the directory first, records "&lt;path&gt; not found"
    ''' for anything else, and shows the same status text as the allow update.
    ''' </summary>
    Public Sub RemoveBasicEmptyAllowRightsAccount()
        Try
            SetStausTextnew(SharedFolder, "", "Updating allow permissions for the selected account...", "")
            ' System.IO.Directory.Exists returns False for a path that exists only as a file,
            ' which is why the file test is reached only after it.
            If System.IO.Directory.Exists(SharedFolder) Then
                RemoveBasicAllowRightsForDirectory(SharedFolder)
            ElseIf System.IO.File.Exists(SharedFolder) Then
                RemoveBasicAllowRightsForFile(SharedFolder)
            Else
                IsErrorFreeStatus = False
                If Not ErrorDescription.Contains(SharedFolder & " not found") Then ErrorDescription.Add(SharedFolder & " not found")
                mGlob.WriteToLog(Err.Number, SharedFolder & " not found", "RemoveBasicEmptyAllowRightsAccount", "DataCom-Permission Manager")
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveBasicEmptyAllowRightsAccount")
        End Try
    End Sub
End Class
