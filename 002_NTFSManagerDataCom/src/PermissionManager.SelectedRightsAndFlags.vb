Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports AppConstants

Partial Public Class PermissionManager

    ''' <summary>
    ''' Here the new sid will be added to the file ACL
    ''' </summary>
    ''' <param name="Path">Get the UNC path</param>
    ''' <param name="removereadpermission">get the status whether the remove existing read permission is turned on or not</param>
    ''' <remarks></remarks>
    Private Sub ApplyNewFilePermissions(ByVal Path As String, ByVal removereadpermission As Boolean)

        Dim NewFileAcc As System.Security.AccessControl.FileSystemAccessRule

        Try
            Dim objFile As New FileInfo(Path)


            ' Security is read once, before the loop, and the same FileSecurity object is
            ' passed for every account. Rules added for earlier accounts therefore remain in
            ' it for later ones.
            _fileSecurity = System.IO.File.GetAccessControl(Path, AccessControlSections.Access)

            '' Type of the ACL entry defined as allow or Deny

            _accessControlType = GetAccessType()

            '' to get the collected permission from the UI
            _rights = CollectSelectedPermission()

            ' An exception ends the whole loop, so accounts after the failing one are not
            ' processed.
            For Each account In SelectedAccounts

                _accountName = account.Trim

                SetStausTextnew(_currentFolder, _accountName, "Applying new permissions to the share's existing permissions...", "")

                '' to get the sid value
                _accountSid = GetSidValue(_accountName, Path)

                ' An account with no SID records an error and the loop moves on to the next
                ' account, without throwing.
                If _accountSid <> String.Empty Then
                    If removereadpermission = True Then
                        ' The domain check runs only when removereadpermission is set. A
                        ' mismatch is recorded as a warning and does not clear
                        ' IsErrorFreeStatus, and the rule is still added.
                        If IsAccountInSameDomain(Path, _accountName) = False Then
                            If CheckUserAndShareDomain(Path, _accountName) = False Then
                                ErrorDescription.Add("The domains for the share path """ & Path & """ and the user name """ & _accountName & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ")

                                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, "The domains for the share path """ & Path & """ and the user name """ & _accountName & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ", "DataCom-Permission Manager", "ApplynewPermissiontoFile")

                            End If
                        End If
                    End If

                    ' File Addrule to add the permission to the file with the sid
                    NewFileAcc = New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(_accountSid), _rights, InheritanceFlags.None, PropagationFlags.None, _accessControlType)


                    ' A file has no children, so its rule carries no inheritance or
                    ' propagation flags.
                    AddPermissionToFile(NewFileAcc, _fileSecurity, objFile)

                Else
                    IsErrorFreeStatus = False
                    ErrorDescription.Add("Unable to add the account " & _accountName & " to the file " & Path & "permission list")

                    NTFSManagerCommon.mGlob.WriteToLog(Err.Number, "Unable to add the account " & _accountName & " to the file " & Path & "permission list", "DataCom-Permission Manager", "ApplynewPermissiontoFile")

                End If

            Next

        Catch ex As Exception
            IsErrorFreeStatus = False
            ErrorDescription.Add(Err.Description)

            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ApplynewPermissiontoFile")
        End Try

    End Sub

    ''' <summary>
    ''' To Replace existing permission with new permissions
    ''' It will get the existing permission to the dir and get the exist rule which match
    ''' with the file rule and replace the permission with the new permission
    ''' </summary>
    ''' <param name="Path"></param>
    ''' <remarks></remarks>
    Private Sub ResetDirectoryPermissions(ByVal Path As String)

        Dim Blnuserfound As Boolean

        Dim NewDirAcc As System.Security.AccessControl.FileSystemAccessRule

        Try
            '' Type of the ACL entry defined as allow or Deny
            _accessControlType = GetAccessType()

            ' Inheritance and propagation flags come from the Apply onto selection and are
            ' shared by every account's rule.
            _inheritanceFlags = GetselectedInheritenceflag()

            _propagationFlags = GetselectedPropagationflag()

            _rights = CollectSelectedPermission

            Dim objDir As DirectoryInfo
            objDir = New DirectoryInfo(Path)

            ' Only the access rules section is read. The same DirectorySecurity object is
            ' passed for every account, so changes made for earlier accounts stay in the
            ' object used for later ones.
            _directorySecurity = Directory.GetAccessControl(Path, AccessControlSections.Access)

            '' The below code will be used to get the Inheritance status of the dir ACL.
            ''  Based on the status _inheritanceEnabled will be assigned as true or false
            If _directorySecurity.AreAccessRulesProtected = True Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If

            For Each account In SelectedAccounts
                Blnuserfound = False
                _accountName = account.Trim
                _accountSid = GetSidValue(_accountName, Path)

                '' For eash users, the sid will be checked in the exixt dir ACL
                '' if it is match then Blnuserfound variable will be assigned as true
                '' Based on the Blnuserfound variable it will add or replace the ACl in the dir ACL

                SetStausTextnew(_currentFolder, _accountName, " Replacing existing account permissions with the new permissions...", "")

                ' An account whose SID cannot be found is skipped here without its own error
                ' entry, unlike in ApplyNewFilePermissions.
                If _accountSid <> String.Empty Then

                    ' File Addrule to add the permission to the file with the sid
                    NewDirAcc = New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(_accountSid), _rights, _inheritanceFlags, _propagationFlags, _accessControlType)

                    ''Determines whether the account exist in the Directory or not

                    For Each _currentAccessRule In _directorySecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                        ' GetAccessRules(True, False, ...) returns explicit rules only, with
                        ' identities as SIDs, so the SID string can be compared directly,
                        ' ignoring case.
                        If _currentAccessRule.IsInherited = False And String.Equals(_accountSid, _currentAccessRule.IdentityReference.ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                            '' If the account is already there then
                            '' it will get the new rule and replace the existng rule in the dir ACL
                            ModifyExistingDirectoryAccount(NewDirAcc, _directorySecurity, objDir)
                            Blnuserfound = True
                            ' One Reset already covered all of this account's explicit rules,
                            ' so the search stops at the first match. It does not go on
                            ' enumerating rules read before the change.
                            Exit For
                        End If
                    Next

                    ' An account with no explicit rule on the folder gets the new rule added
                    ' instead of a replacement.
                    If Blnuserfound = False Then
                        '' If the account is not there then it will be added as a new rule
                        AddPermissionToDirectory(NewDirAcc, _directorySecurity, objDir)

                    End If

                End If

            Next

            '' To Enable or Disable the Ince flag and convert exicit ACL once the access rule changed
            ApplyInheritanceToPath(Path, _inheritanceEnabled)

        Catch ex As Exception
            IsErrorFreeStatus = False
            ' Each message is recorded once, even when several paths fail the same way.
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ResetExistpermissioninDirectory")
        End Try

    End Sub
    ''' <summary>
    ''' To replace the existng permission with new permissions
    ''' </summary>
    ''' <param name="NewDirAcc"></param>
    ''' <param name="SDR"></param>
    ''' <param name="objDir"></param>
    ''' <remarks></remarks>
    Private Sub ModifyExistingDirectoryAccount(ByVal NewDirAcc As System.Security.AccessControl.FileSystemAccessRule, ByVal SDR As DirectorySecurity, ByVal objDir As DirectoryInfo)

        Try

            ' Reset removes every explicit rule this account has in SDR and adds NewDirAcc in
            ' their place. The modified result is ignored, and SetAccessControl writes the
            ' whole access section to the folder at once.
            SDR.ModifyAccessRule(AccessControlModification.Reset, NewDirAcc, True)                ''Replace The permission
            objDir.SetAccessControl(SDR)

        Catch ex As Exception
            ' Errors are caught here, so a failed write for one account does not stop the
            ' caller's loop over the others.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ModifytheExistDirAccount")
        End Try

    End Sub

    ''' <summary>
    ''' File counterpart of ModifyExistingDirectoryAccount. Reset replaces every explicit rule
    ''' of the account in FileSecR and writes FileSecR to the file at once, and errors stay
    ''' inside this method.
    ''' </summary>
    Private Sub ModifyExistingFileAccount(ByVal NewFileAcc As System.Security.AccessControl.FileSystemAccessRule, ByVal FileSecR As FileSecurity, ByVal objFile As FileInfo)

        Try
            FileSecR.ModifyAccessRule(AccessControlModification.Reset, NewFileAcc, True)                    ''Replace The permission
            objFile.SetAccessControl(FileSecR)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ModifytheExistFileAccount")
        End Try

    End Sub

    ''' <summary>
    ''' To Replace existing permission with new permissions
    ''' It will get the existing permission to the file and get the exist rule which match with the file rule and replace 
    ''' the permission with the permision
    ''' </summary>
    ''' <param name="Path"></param>
    ''' <remarks></remarks>
    Private Sub ResetFilePermissions(ByVal Path As String)

        Dim Blnuserfound As Boolean

        Dim NewFileAcc As System.Security.AccessControl.FileSystemAccessRule

        Try
            _accessControlType = GetAccessType()
            Dim objFile As FileInfo

            _rights = CollectSelectedPermission
            objFile = New FileInfo(Path)

            ' The same FileSecurity object serves every account, so each change builds on
            ' those made for earlier accounts.
            _fileSecurity = System.IO.File.GetAccessControl(Path, AccessControlSections.Access)

            For Each account In SelectedAccounts
                Blnuserfound = False
                _accountName = account.Trim
                _accountSid = GetSidValue(_accountName, Path)

                ' The rule built below uses the constructor without inheritance or propagation
                ' flags, as a file has nothing to pass them to. An account whose SID cannot be
                ' found is skipped without its own error entry.
                If _accountSid <> String.Empty Then

                    '' File Addrule to add the permission to the file with the sid
                    NewFileAcc = New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(_accountSid), _rights, _accessControlType)

                    ''Determines whether the account exist in the file or not

                    For Each _currentAccessRule In _fileSecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                        ' Explicit rules only, with SIDs as identities, compared ignoring
                        ' case. The first match triggers one Reset for all of the account's
                        ' rules.
                        If _currentAccessRule.IsInherited = False And String.Equals(_accountSid, _currentAccessRule.IdentityReference.ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                            '' If the account is already there then
                            '' it will get the new rule and replace the existng rule in the file ACL
                            ModifyExistingFileAccount(NewFileAcc, _fileSecurity, objFile)
                            Blnuserfound = True
                            Exit For
                        End If

                    Next

                    If Blnuserfound = False Then
                        '' If the account is not there then it will be added as a new rule
                        AddPermissionToFile(NewFileAcc, _fileSecurity, objFile)
                    End If

                End If

            Next

        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ResetExistpermissioninFile")
        End Try


    End Sub

    ''' <summary>
    ''' To collect the permissions which have been set in UI to create the ACE.
    ''' </summary>
    ''' <returns>this will return as the access type.</returns>
    ''' <remarks></remarks>
    Public Function CollectSelectedPermission() As System.Security.AccessControl.FileSystemRights
        Dim value As System.Security.AccessControl.FileSystemRights
        Dim permissionvale As System.Security.AccessControl.FileSystemRights

        ' Each matched label combines the FileSystemRights value of that right with Or, and the
        ' result becomes the rights mask of the new rule. With nothing selected the result is 0.
        If ApplyPermissions.Contains("Full Control") Then
            '' Checks if any permissions are set on the permission list. If checked it will be added to the ace.
            permissionvale = permissionvale Or 2032127

        End If

        If ApplyPermissions.Contains("Modify") Then
            permissionvale = permissionvale Or 197055
        End If

        If ApplyPermissions.Contains("Read and Execute (List folder contents)") Then
            permissionvale = permissionvale Or 131241
        End If

        ' Read alone gives 131209 + 1048576 = 1179785. With Write also selected, only 131209
        ' is added here.
        If ApplyPermissions.Contains("Read") Then
            If ApplyPermissions.Contains("Write") Then
                permissionvale = permissionvale Or 131209
            Else
                permissionvale = permissionvale Or 131209
                permissionvale = permissionvale Or 1048576
            End If
        End If

        ' Write alone gives 278 + 1048576 = 1048854. With Read or Read and Execute also
        ' selected, only 278 is added here.
        If ApplyPermissions.Contains("Write") Then
            If ApplyPermissions.Contains("Read and Execute (List folder contents)") Or ApplyPermissions.Contains("Read") Then
                permissionvale = permissionvale Or 278
            Else
                permissionvale = permissionvale Or 278
                permissionvale = permissionvale Or 1048576
            End If
        End If

        If ApplyPermissions.Contains("Traverse Folder/Execute File") Then
            permissionvale = permissionvale Or 32
        End If

        If ApplyPermissions.Contains("List Folder/Read Data") Then
            permissionvale = permissionvale Or 1
        End If

        If ApplyPermissions.Contains("Read Attributes") Then
            permissionvale = permissionvale Or 128
        End If

        If ApplyPermissions.Contains("Read Extended Attributes") Then
            permissionvale = permissionvale Or 8
        End If

        If ApplyPermissions.Contains("Create Files/Write Data") Then
            permissionvale = permissionvale Or 2
        End If

        If ApplyPermissions.Contains("Create Folders/Append Data") Then
            permissionvale = permissionvale Or 4
        End If

        If ApplyPermissions.Contains("Write Attributes") Then
            permissionvale = permissionvale Or 256
        End If

        If ApplyPermissions.Contains("Write Extended Attributes") Then
            permissionvale = permissionvale Or 16
        End If

        If ApplyPermissions.Contains("Delete Subfolders and Files") Then
            permissionvale = permissionvale Or 64
        End If

        If ApplyPermissions.Contains("Delete") Then
            permissionvale = permissionvale Or 65536
        End If

        If ApplyPermissions.Contains("Read Permissions") Then
            permissionvale = permissionvale Or 131072
        End If

        If ApplyPermissions.Contains("Change Permissions") Then
            permissionvale = permissionvale Or 262144
        End If

        If ApplyPermissions.Contains("Take Ownership") Then
            permissionvale = permissionvale Or 524288
        End If

        value = permissionvale

        CollectSelectedPermission = value
    End Function
    ''' <summary>
    ''' Same mapping as CollectSelectedPermission, except that Read and Write each add only
    ''' their own value and never 1048576. For example, Read plus Write gives 131209 Or 278 =
    ''' 131487.
    ''' </summary>
    Public Function CollectSelectedPermissionforRevoke() As System.Security.AccessControl.FileSystemRights
        Dim value As System.Security.AccessControl.FileSystemRights
        Dim permissionvale As System.Security.AccessControl.FileSystemRights

        If ApplyPermissions.Contains("Full Control") Then
            '' Checks if any permissions are set on the permission list. If checked it will be added to the ace.
            permissionvale = permissionvale Or 2032127

        End If

        If ApplyPermissions.Contains("Modify") Then
            permissionvale = permissionvale Or 197055
        End If

        If ApplyPermissions.Contains("Read and Execute (List folder contents)") Then
            permissionvale = permissionvale Or 131241
        End If

        If ApplyPermissions.Contains("Read") Then
            permissionvale = permissionvale Or 131209
        End If

        If ApplyPermissions.Contains("Write") Then
            permissionvale = permissionvale Or 278
        End If

        If ApplyPermissions.Contains("Traverse Folder/Execute File") Then
            permissionvale = permissionvale Or 32
        End If

        If ApplyPermissions.Contains("List Folder/Read Data") Then
            permissionvale = permissionvale Or 1
        End If

        If ApplyPermissions.Contains("Read Attributes") Then
            permissionvale = permissionvale Or 128
        End If

        If ApplyPermissions.Contains("Read Extended Attributes") Then
            permissionvale = permissionvale Or 8
        End If

        If ApplyPermissions.Contains("Create Files/Write Data") Then
            permissionvale = permissionvale Or 2
        End If

        If ApplyPermissions.Contains("Create Folders/Append Data") Then
            permissionvale = permissionvale Or 4
        End If

        If ApplyPermissions.Contains("Write Attributes") Then
            permissionvale = permissionvale Or 256
        End If

        If ApplyPermissions.Contains("Write Extended Attributes") Then
            permissionvale = permissionvale Or 16
        End If

        If ApplyPermissions.Contains("Delete Subfolders and Files") Then
            permissionvale = permissionvale Or 64
        End If

        If ApplyPermissions.Contains("Delete") Then
            permissionvale = permissionvale Or 65536
        End If

        If ApplyPermissions.Contains("Read Permissions") Then
            permissionvale = permissionvale Or 131072
        End If

        If ApplyPermissions.Contains("Change Permissions") Then
            permissionvale = permissionvale Or 262144
        End If

        If ApplyPermissions.Contains("Take Ownership") Then
            permissionvale = permissionvale Or 524288
        End If

        value = permissionvale

        CollectSelectedPermissionforRevoke = value
    End Function


    ''' <summary>
    ''' To Get selected Access type 'Allow' or 'Deny'
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetAccessType() As AccessControlType

        Dim Value As AccessControlType

        ' Any value other than "Allow", in any letter case, gives Deny. That includes an empty
        ' or Nothing selection.
        If String.Equals(SelectedAceTypes, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
            Value = AccessControlType.Allow
        Else
            Value = AccessControlType.Deny
        End If

        GetAccessType = Value

    End Function
    ''' <summary>
    ''' Same rule as the parameterless overload, applied to a type string passed in by the
    ''' caller.
    ''' </summary>
    Private Function GetAccessType(ByVal Accesstype As String) As AccessControlType
        Dim Value As AccessControlType

        If String.Equals(Accesstype, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
            Value = AccessControlType.Allow
        Else
            Value = AccessControlType.Deny
        End If

        GetAccessType = Value

    End Function
    ''' <summary>
    ''' To get selected inheritance flags
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetselectedInheritenceflag() As Integer

        Dim Value As InheritanceFlags
        ' Value is an InheritanceFlags, where 1 is ContainerInherit (subfolders) and 2 is
        ' ObjectInherit (files). Each branch adds each bit at most once, so adding gives the
        ' same result as Or. The nested Select Case works as an if-else chain on
        ' case-insensitive label matches.
        Select Case String.Equals(SelectedApplyonto, "This folder only", StringComparison.InvariantCultureIgnoreCase)
            Case True
                Value += 0
            Case Else
                Select Case String.Equals(SelectedApplyonto, "This folder, subfolders and files", StringComparison.InvariantCultureIgnoreCase)
                    Case True
                        Value += 1
                        Value += 2
                    Case Else
                        Select Case String.Equals(SelectedApplyonto, "This folder and subfolders", StringComparison.InvariantCultureIgnoreCase)
                            Case True
                                Value += 1
                            Case Else
                                Select Case String.Equals(SelectedApplyonto, "This folder and files", StringComparison.InvariantCultureIgnoreCase)
                                    Case True
                                        Value += 2
                                    Case Else
                                        Select Case String.Equals(SelectedApplyonto, "Subfolders and files only", StringComparison.InvariantCultureIgnoreCase)
                                            Case True
                                                Value += 1
                                                Value += 2
                                            Case Else
                                                Select Case String.Equals(SelectedApplyonto, "Subfolders only", StringComparison.InvariantCultureIgnoreCase)
                                                    Case True
                                                        Value += 1
                                                    Case Else
                                                        Select Case String.Equals(SelectedApplyonto, "Files only", StringComparison.InvariantCultureIgnoreCase)
                                                            Case True
                                                                Value += 2
                                                            Case Else
                                                                ' An unrecognised or empty SelectedApplyonto gets 3,
                                                                ' the same as "This folder, subfolders and files".
                                                                Value += 1
                                                                Value += 2
                                                        End Select
                                                End Select
                                        End Select
                                End Select

                        End Select

                End Select

        End Select

        ' Returned as Integer; the caller stores it back into an InheritanceFlags field.
        GetselectedInheritenceflag = Value

    End Function
    ''' <summary>
    ''' To get the selected propagation flag if apply imidiate field is turned on.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetselectedPropagationflag() As Integer
        Dim Value As PropagationFlags

        ' With ApplyImmediate set and some inheritance selected, 1 (NoPropagateInherit) is
        ' added. CollectPropagationflag only returns 0 or 2, so the sum never carries. For
        ' example, "Subfolders only" gives 2 + 1 = 3, alongside inheritance flag 1.
        If ApplyImmediate = False Or GetselectedInheritenceflag() = 0 Then
            Value = CollectPropagationflag()
        Else
            Value = CollectPropagationflag() + 1
        End If

        GetselectedPropagationflag = Value
    End Function
    ''' <summary>
    ''' To get the propagation flags for the selected apply onto option.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CollectPropagationflag() As Integer

        Dim Value As PropagationFlags

        ' Value is a PropagationFlags. The three "only" options get 2 (InheritOnly), so the
        ' rule reaches children but not the folder itself. Every other option, including an
        ' unrecognised one, gets 0.
        Select Case String.Equals(SelectedApplyonto, "This folder only", StringComparison.InvariantCultureIgnoreCase)
            Case True
                Value += 0
            Case Else
                Select Case String.Equals(SelectedApplyonto, "This folder, subfolders and files", StringComparison.InvariantCultureIgnoreCase)
                    Case True
                        Value += 0
                    Case Else
                        Select Case String.Equals(SelectedApplyonto, "This folder and subfolders", StringComparison.InvariantCultureIgnoreCase)
                            Case True
                                Value += 0
                            Case Else
                                Select Case String.Equals(SelectedApplyonto, "This folder and files", StringComparison.InvariantCultureIgnoreCase)
                                    Case True
                                        Value += 0
                                    Case Else
                                        Select Case String.Equals(SelectedApplyonto, "Subfolders and files only", StringComparison.InvariantCultureIgnoreCase)
                                            Case True
                                                Value += 2
                                            Case Else
                                                Select Case String.Equals(SelectedApplyonto, "Subfolders only", StringComparison.InvariantCultureIgnoreCase)
                                                    Case True
                                                        Value += 2
                                                    Case Else
                                                        Select Case String.Equals(SelectedApplyonto, "Files only", StringComparison.InvariantCultureIgnoreCase)
                                                            Case True
                                                                Value += 2
                                                            Case Else
                                                                Value += 0
                                                        End Select
                                                End Select
                                        End Select
                                End Select

                        End Select

                End Select

        End Select

        CollectPropagationflag = Value


    End Function


    ''' <summary>
    ''' It will get the server name from the UNC path
    ''' </summary>
    ''' <param name="ShareFolderUNCPath">Get the UNC path of the shared dir</param>
    ''' <returns>Return the server name</returns>
    ''' <remarks></remarks>
    Public Function GetServerNameFromUNCPath(ByVal ShareFolderUNCPath As String) As String

        Dim SerName As String = String.Empty
        Dim trimmedSername() As String
        Try
            ' "\\server\share\dir" gives "server". A path that does not start with two
            ' backslashes, such as "C:\data", gives String.Empty, and a Nothing path is caught
            ' and also gives String.Empty.
            If ShareFolderUNCPath.StartsWith("\\") Then
                SerName = ShareFolderUNCPath.Remove(0, 2)

                trimmedSername = Split(SerName, "\")
                SerName = trimmedSername(0)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If

            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "GetServerNameFromUNCPath")

        End Try

        GetServerNameFromUNCPath = SerName
    End Function

    ''' <summary>
    '''  to get the sid value of the account
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSidValue(ByVal username As String, ByVal path As String) As String
        Dim AccountSID As String = String.Empty
        Dim foundSid As String = String.Empty

        Try
            '' Based on the username and the sharepath we can able to get the sid value
            _serverName = GetServerNameFromUNCPath(path)

            foundSid = GetAccountSid(username, _serverName)

            ' In Visual Basic a String compared with Nothing is treated as an empty string. An
            ' empty result from GetAccountSid therefore counts as not found, and the next
            ' source is tried.
            If foundSid <> Nothing Then
                AccountSID = foundSid
            Else

                '' Will try to get the server name from the user name
                _serverName = GetServerNameFromAccount(username)

                foundSid = GetAccountSid(username, _serverName)

                If foundSid <> Nothing Then
                    AccountSID = foundSid
                Else
                    '' To get the sid from the local system sid
                    _serverName = System.Environment.MachineName
                    If _serverName <> Nothing Then

                        foundSid = GetAccountSid(username, _serverName)
                        If foundSid <> Nothing Then
                            AccountSID = foundSid
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "GetSidValue")
        End Try


        GetSidValue = AccountSID
    End Function

    ''' <summary>
    '''  To get the servername from the account value
    ''' </summary>
    ''' <param name="Accountname"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetServerNameFromAccount(ByVal Accountname As String) As String

        Dim SerName As String = String.Empty
        Dim trimmedusername() As String
        Try

            trimmedusername = Split(Accountname, "\")
            SerName = trimmedusername(0)

        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "GetServerNameFromAccount")
        End Try

        GetServerNameFromAccount = SerName
    End Function

    ''' <summary>
    ''' To get the sid value of the user
    ''' </summary>
    ''' <param name="username">Get the username</param>
    ''' <param name="systemname">get the server name</param>
    ''' <returns>sid string</returns>
    ''' <remarks></remarks>
    Public Function GetAccountSid(ByVal username As String, ByVal systemname As String) As String
        Dim cbSid, cchReferencedDomainName, peUse As Integer
        Dim ptrsid As IntPtr
        Dim lpReferencedDomainName As String = String.Empty
        Dim ptrSidString As IntPtr
        Dim convertedSid As String
        Dim pSID As IntPtr
        Dim sb As New System.Text.StringBuilder
        Dim success As Boolean
        Dim strsid As String = String.Empty

        Try
            '' Based on the username and servername it will try to get the sid string
            success = LookupAccountName(systemname, username, ptrsid, cbSid, Nothing, cchReferencedDomainName, peUse)

            ' cbSid holds the byte count reported by the sizing call.
            pSID = AllocHGlobal(cbSid)

            sb.EnsureCapacity(cchReferencedDomainName)

            ''to get the sid value
            lpReferencedDomainName = Space(cchReferencedDomainName)
            success = LookupAccountName(systemname, username, pSID, cbSid, lpReferencedDomainName, cchReferencedDomainName, peUse)

            '' convert the sid string to the sidvalue
            If success AndAlso ConvertSidToStringSid(pSID, ptrSidString) Then
                convertedSid = Marshal.PtrToStringAuto(ptrSidString)
                strsid = convertedSid
                FreeHGlobal(ptrSidString)

            End If

            FreeHGlobal(pSID)

            ' An empty result means the sized lookup failed. The retry below runs only when
            ' both the session check and the registry probe on systemname pass; otherwise the
            ' empty string is returned.
            If strsid = "" Then
                '' If the sid is not found, check the session status and the registry access of the system and try again
                If strsid = "" Then
                    If DataAccessHelpers.CheckSessionStatus(systemname, IsInteractive) = True Then

                        success = LookupAccountName(systemname, username, ptrsid, cbSid, Nothing, cchReferencedDomainName, peUse)
                        If DataAccessHelpers.IsRegistryAccessAllowed(systemname, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall") = True Then

                            ' Sizes are asked for again, with no buffers, before a fresh SID
                            ' buffer is allocated, as in the first attempt.
                            success = LookupAccountName(systemname, username, ptrsid, cbSid, Nothing, cchReferencedDomainName, peUse)


                            pSID = AllocHGlobal(cbSid)

                            sb.EnsureCapacity(cchReferencedDomainName)

                            ''to get the sid value
                            lpReferencedDomainName = Space(cchReferencedDomainName)
                            success = LookupAccountName(systemname, username, pSID, cbSid, lpReferencedDomainName, cchReferencedDomainName, peUse)

                            '' convert the sid string to the sidvalue
                            If success AndAlso ConvertSidToStringSid(pSID, ptrSidString) Then
                                convertedSid = Marshal.PtrToStringAuto(ptrSidString)
                                strsid = convertedSid
                                FreeHGlobal(ptrSidString)

                            End If
                            FreeHGlobal(pSID)

                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "GetAccountSid")
        End Try

        ' Always returns a string, never Nothing. The result is an empty string on every
        ' failure, including a caught exception.
        GetAccountSid = strsid

    End Function

End Class
