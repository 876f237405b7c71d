' Copies the checked account permissions from a list view onto every path in SharedFolderList,
' replacing each account's existing explicit entries on that path. ResetExistpermissionforCopy
' drives the work: a directory goes to ApplyPermissionsToDirectory, which first removes the
' accounts' non-inherited rules, and a file goes to RemoveExistingAccountsFromFile and then
' ApplyPermissionsToFile. Each checked CopyPermission row gives an account name, an access type in
' subitem 1 and a comma-separated rights list in subitem 2. The SID and FlagsList list views at
' the same index give the SID and the inheritance numbers. CollectPermissionsforCopy turns the
' rights text into a FileSystemRights value in the shared _rights field, and errors are recorded
' in IsErrorFreeStatus, ErrorDescription and the log.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.DirectoryServices
Imports System.Windows.Forms
Imports NTFSManagerCommon

Partial Public Class PermissionManager

#Region "Decleartion"
#Region "Variables"

#End Region

    ''' <summary>
    ''' Adds one explicit rule per checked row to a single file. Files take InheritanceFlags.None
    ''' and PropagationFlags.None because a file has no children to pass rules on to. The share
    ''' argument only turns on the cross-domain warning, and ResetExistpermissionforCopy passes
    ''' False.
    ''' </summary>
    Private Sub ApplyPermissionsToFile(ByVal Sharepath As String, ByVal share As Boolean)

        ' Clears the shared fields so values from the previous path or row cannot carry into this
        ' file's rules.
        ApplyPermissions.Clear()
        _accountName = Nothing
        _rights = 0
        _accessControlType = AccessControlType.Allow
        Try
            Dim orginfo As New FileInfo(Sharepath)
            ' Only the access-rule section is read, since only the access rules of the file are
            ' changed here.
            _fileSecurity = File.GetAccessControl(Sharepath, AccessControlSections.Access)
            _itemCount = CopyPermission.Items.Count
            ' _itemIndex is a class field used as the loop counter, and CopyPermission and SID
            ' must stay aligned row for row, because the SID at the same index is taken as the
            ' row's identity.
            For _itemIndex = 0 To _itemCount - 1
                If CopyPermission.Items(_itemIndex).Checked Then
                    SetStausTextnew(_currentFolder, CopyPermission.Items(_itemIndex).Text, "Applying new permissions to the target share's existing permissions...", "")
                    _accountSid = SID.Items(_itemIndex).Text

                    ' A row with an empty SID text gets no rule and goes to the error branch
                    ' below.
                    If _accountSid <> String.Empty Then
                        If share = True Then
                            ' The warning is raised only when both domain checks return False, and
                            ' the rule is still added afterwards.
                            If IsAccountInSameDomain(Sharepath, CopyPermission.Items(_itemIndex).Text) = False AndAlso CheckUserAndShareDomain(Sharepath, CopyPermission.Items(_itemIndex).Text) = False Then
                                ErrorDescription.Add("The domains for the share path """ & Sharepath & """ and the user name """ & CopyPermission.Items(_itemIndex).Text &
                                                     """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ")
                                WriteToLog(Err().Number, "The domains for the share path """ & Sharepath & """ and the user name """ & CopyPermission.Items(_itemIndex).Text _
                                           & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. " _
                                           , "DataCom-Permission Manager", "AddnewPermissiontoFile")
                            End If
                        End If

                        ' Subitem 1 decides the access type; only the exact text "Allow" gives an
                        ' allow rule.
                        SetAccessType(CopyPermission.Items(_itemIndex).SubItems(1).Text)
                        Dim permission As String = CopyPermission.Items(_itemIndex).SubItems(2).Text
                        ' _rights is reset per row because CollectPermissionsforCopy adds onto it
                        ' rather than replacing it.
                        _rights = 0
                        Dim rightsstr As String()
                        ApplyPermissions.Clear()
                        rightsstr = permission.Split(","c)
                        ' Every entry must start with a space, since the right names are matched
                        ' as " Read", " Write" and so on. For example, "Read, Write" splits into
                        ' "Read" and " Write", and the list becomes " Read" and " Write".
                        ApplyPermissions.Add(" " & rightsstr(0))
                        Dim length As Integer = rightsstr.Length
                        For i As Integer = 1 To length - 1
                            ApplyPermissions.Add(rightsstr(i))
                        Next
                        ' The return value is not used; the result is read back from _rights on
                        ' the next line.
                        CollectPermissionsforCopy()
                        ' The SID text is parsed here, so text that is not a valid SID throws and
                        ' the catch below ends the remaining rows for this file.
                        Dim oAccessRule As New FileSystemAccessRule(New SecurityIdentifier(_accountSid), _rights, InheritanceFlags.None, PropagationFlags.None, _accessControlType)
                        AddPermissionToFile(oAccessRule, _fileSecurity, orginfo)
                    Else
                        ' The failure is recorded and the loop goes on with the next row.
                        IsErrorFreeStatus = False
                        ErrorDescription.Add("Unable to add the account " & CopyPermission.Items(_itemIndex).Text & " to the directory " & Sharepath & " permission list")
                        WriteToLog(Err().Number, "Unable to add the account " & CopyPermission.Items(_itemIndex).Text & " to the directory " & Sharepath & " permission list", "DataCom-Permission Manager",
                                   "ApplynewPermissiontoDirectory")
                    End If
                End If

            Next
        Catch ex As Exception
            ' Any exception stops the remaining rows for this file, but the caller still goes on
            ' with its next path.
            IsErrorFreeStatus = False
            ErrorDescription.Add(Err().Description)
            WriteToLog(Err().Number, Err().Description, "DataCom-Permission Manager", "AddnewPermissiontoFile")
        End Try
    End Sub

    ''' <summary>
    ''' Entry point that processes every path in SharedFolderList in order. A directory has its old
    ''' entries removed inside ApplyPermissionsToDirectory, while a file has them removed here
    ''' before new rules are applied. A path that is neither is reported as not found.
    ''' </summary>
    Public Sub ResetExistpermissionforCopy()

        Try
            For Each Sharepath As String In SharedFolderList
                ' _currentFolder feeds the "Current folder" status text in every method called
                ' below.
                _currentFolder = Sharepath
                SetStausTextnew(_currentFolder, "", " Replacing existing account permissions with the new permissions...", "")
                If IO.Directory.Exists(Sharepath) = True Then
                    ApplyPermissionsToDirectory(Sharepath)
                ElseIf IO.File.Exists(Sharepath) = True Then
                    RemoveExistingAccountsFromFile(Sharepath, CopyPermission)
                    ApplyPermissionsToFile(Sharepath, False)
                Else
                    IsErrorFreeStatus = False
                    ' The "not found" message is added to ErrorDescription only once, even when
                    ' the same path appears more than once, but it is logged on every occurrence.
                    If ErrorDescription.Contains(Sharepath + " not found") = False Then
                        ErrorDescription.Add(Sharepath + " not found")
                    End If
                    WriteToLog(Err().Number, Sharepath + " not found", "DataCom-Permission Manager", "ResetExistPermissionforCopy")
                End If
            Next
        Catch ex As Exception
            ' Reached only by exceptions raised in this loop itself; the called methods catch
            ' their own, so a failure on one path normally does not stop the others.
            IsErrorFreeStatus = False
            ErrorDescription.Add(Err().Description)
            WriteToLog(Err().Number, Err().Description, "DataCom-Permission Manager", "ResetExistPermissionforCopy")
        End Try

    End Sub

    ''' <summary>
    ''' Replaces the checked accounts' explicit rules on one directory. It first removes their
    ''' existing non-inherited rules, then re-reads the descriptor and adds one new rule per checked
    ''' row. At the end it restores the inheritance protection state that was captured before any
    ''' rules were added.
    ''' </summary>
    Private Sub ApplyPermissionsToDirectory(ByVal Sharepath As String)

        Try
            ApplyPermissions.Clear()
            _accountName = Nothing
            _rights = 0
            _accessControlType = AccessControlType.Allow
            _inheritanceFlags = InheritanceFlags.None
            _propagationFlags = PropagationFlags.None

            ' This must run before GetAccessControl below, so that the descriptor read next
            ' already reflects the removed rules.
            RemoveExistingAccountsFromDirectory(Sharepath, CopyPermission)

            Dim orginfo As New DirectoryInfo(Sharepath)
            _directorySecurity = Directory.GetAccessControl(Sharepath, AccessControlSections.Access)

            ' Records whether inherited rules are blocked on the directory; the value is passed to
            ' ApplyInheritanceToPath after all rules are added.
            If _directorySecurity.AreAccessRulesProtected = True Then
                _inheritanceEnabled = False

            Else
                _inheritanceEnabled = True

            End If

            _itemCount = CopyPermission.Items.Count
            For _itemIndex = 0 To _itemCount - 1
                If CopyPermission.Items(_itemIndex).Checked Then
                    ' The test is on the _currentPath field, not on Sharepath. Only when that
                    ' field names an existing directory are inheritance and propagation taken from
                    ' FlagsList; otherwise the rule applies to the directory alone.
                    If Directory.Exists(_currentPath) = True Then
                        SetStausTextnew(_currentFolder, CopyPermission.Items(_itemIndex).Text, " Replacing existing account permissions with the new permissions...", "")
                        _accountSid = SID.Items(_itemIndex).Text

                        ' FlagsList holds the numeric enum values as text: column 0 for
                        ' inheritance and subitem 1 for propagation. For example, "3" gives
                        ' ContainerInherit Or ObjectInherit (1 + 2). Text that is not numeric
                        ' makes CInt throw, which ends processing of this directory.
                        _inheritanceFlags = CInt(FlagsList.Items(_itemIndex).Text)
                        _propagationFlags = CInt(FlagsList.Items(_itemIndex).SubItems(1).Text)
                    Else

                        SetStausTextnew(_currentFolder, CopyPermission.Items(_itemIndex).Text, " Replacing existing account permissions with the new permissions...", "")
                        _accountSid = SID.Items(_itemIndex).Text
                        _inheritanceFlags = InheritanceFlags.None
                        _propagationFlags = PropagationFlags.None
                    End If

                    ' Rows with an empty SID are reported and skipped, but processing goes on with
                    ' the next row.
                    If _accountSid <> String.Empty Then
                        SetAccessType(CopyPermission.Items(_itemIndex).SubItems(1).Text)
                        Dim permission As String = CopyPermission.Items(_itemIndex).SubItems(2).Text
                        _rights = 0
                        Dim rightsstr As String()
                        ApplyPermissions.Clear()
                        ' The split and the leading-space rule are the same as in
                        ' ApplyPermissionsToFile: the first token gets a space so every entry
                        ' matches the " Name" form.
                        rightsstr = permission.Split(","c)
                        ApplyPermissions.Add(" " & rightsstr(0))
                        Dim length As Integer = rightsstr.Length
                        For i As Integer = 1 To length - 1
                            ApplyPermissions.Add(rightsstr(i))
                        Next
                        CollectPermissionsforCopy()
                        Dim oAccessRule As New FileSystemAccessRule _
                                (New SecurityIdentifier(_accountSid), _rights, _inheritanceFlags, _propagationFlags, _accessControlType)
                        AddPermissionToDirectory(oAccessRule, _directorySecurity, orginfo)
                    Else
                        IsErrorFreeStatus = False
                        ErrorDescription.Add("Unable to add the account " & CopyPermission.Items(_itemIndex).Text & " to the directory " & Sharepath & " permission list")
                        WriteToLog(Err().Number, "Unable to add the account " & CopyPermission.Items(_itemIndex).Text & " to the directory " & Sharepath & " permission list", "DataCom-Permission Manager",
                                   "ApplynewPermissiontoDirectory")
                    End If
                End If

            Next
            ' Runs once after all rows, with the protection state read before the additions.
            ApplyInheritanceToPath(Sharepath, _inheritanceEnabled)
        Catch ex As Exception
            IsErrorFreeStatus = False
            ' The description is added only once, so repeated failures with the same message
            ' across directories do not fill the list with copies.
            If ErrorDescription.Contains(Err().Description) = False Then
                ErrorDescription.Add(Err().Description)
            End If
            WriteToLog(Err().Number, Err().Description, "DataCom-Permission Manager", "ResetExistPermissionInDirectoryforCopy")
        End Try
    End Sub

    ''' <summary>
    ''' Adds the value for a single right name, given with its leading space, onto the shared
    ''' _rights and returns the new total. The caller must reset _rights first. An unknown name
    ''' leaves it unchanged. The values are combined by addition, so each name should be passed only
    ''' once per reset.
    ''' </summary>
    Public Function checkpermission(ByVal right As String) As FileSystemRights

        If right = " FullControl" Then
            _rights = _rights + FileSystemRights.FullControl
        End If
        If right = " Modify" Then
            _rights = _rights + FileSystemRights.Modify
        End If
        If right = " ReadAndExecute" Then
            _rights = _rights + FileSystemRights.ReadAndExecute
        End If
        If right = " Read" Then
            _rights = _rights + FileSystemRights.Read
        End If
        If right = " Write" Then
            _rights = _rights + FileSystemRights.Write
        End If
        If right = " TakeOwnership" Then
            _rights = _rights + FileSystemRights.TakeOwnership
        End If
        If right = " ChangePermissions" Then
            _rights = _rights + FileSystemRights.ChangePermissions
        End If
        If right = " ReadPermissions" Then
            _rights = _rights + FileSystemRights.ReadPermissions
        End If
        If right = " Delete" Then
            _rights = _rights + FileSystemRights.Delete
        End If
        If right = " DeleteSubdirectoriesAndFiles" Then
            _rights = _rights + FileSystemRights.DeleteSubdirectoriesAndFiles
        End If
        If right = " WriteAttributes" Then
            _rights = _rights + FileSystemRights.WriteAttributes
        End If
        If right = " WriteExtendedAttributes" Then
            _rights = _rights + FileSystemRights.WriteExtendedAttributes
        End If
        If right = " ReadAttributes" Then
            _rights = _rights + FileSystemRights.ReadAttributes
        End If
        If right = " ReadExtendedAttributes" Then
            _rights = _rights + FileSystemRights.ReadExtendedAttributes
        End If
        If right = " ExecuteFile" Then
            _rights = _rights + FileSystemRights.ExecuteFile
        End If
        If right = " ReadData" Then
            _rights = _rights + FileSystemRights.ReadData
        End If
        If right = " CreateFiles" Then
            _rights = _rights + FileSystemRights.CreateFiles
        End If
        If right = " AppendData" Then
            _rights = _rights + FileSystemRights.AppendData
        End If
        Return _rights
    End Function

    ''' <summary>
    ''' Maps the inheritance text shown in the user interface to the two flag fields, ignoring case.
    ''' The InheritOnly branches make the rule apply only to children and not to the folder itself.
    ''' Text that matches no branch leaves both fields as they were.
    ''' </summary>
    Private Sub SetInheritanceFlags(ByVal InheritFlags As String)

        If String.Equals(InheritFlags, "This Folder Only", StringComparison.InvariantCultureIgnoreCase) Then
            _inheritanceFlags = InheritanceFlags.None
            _propagationFlags = PropagationFlags.None

        ElseIf String.Equals(InheritFlags, "This Folder,Sub Folder,File", StringComparison.InvariantCultureIgnoreCase) Then

            _inheritanceFlags = InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit
            _propagationFlags = PropagationFlags.None

        ElseIf String.Equals(InheritFlags, "This Folder and Sub Folders", StringComparison.InvariantCultureIgnoreCase) Then

            _inheritanceFlags = InheritanceFlags.ContainerInherit
            _propagationFlags = PropagationFlags.None

        ElseIf String.Equals(InheritFlags, "This Folder and Files", StringComparison.InvariantCultureIgnoreCase) Then
            _inheritanceFlags = InheritanceFlags.ObjectInherit
            _propagationFlags = PropagationFlags.None

        ElseIf String.Equals(InheritFlags, "Sub Folders and Files Only", StringComparison.InvariantCultureIgnoreCase) Then
            _inheritanceFlags = InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit
            _propagationFlags = PropagationFlags.InheritOnly

        ElseIf String.Equals(InheritFlags, "Sub Folders Only", StringComparison.InvariantCultureIgnoreCase) Then
            _inheritanceFlags = InheritanceFlags.ContainerInherit
            _propagationFlags = PropagationFlags.InheritOnly

        ElseIf String.Equals(InheritFlags, "Files Only", StringComparison.InvariantCultureIgnoreCase) Then
            _inheritanceFlags = InheritanceFlags.ObjectInherit
            _propagationFlags = PropagationFlags.InheritOnly

        End If
    End Sub

    ''' <summary>
    ''' The comparison is exact and case-sensitive, so "allow", an empty string or any other text
    ''' produces a Deny rule.
    ''' </summary>
    Private Sub SetAccessType(ByVal type As String)
        If type = "Allow" Then
            _accessControlType = AccessControlType.Allow
        Else
            _accessControlType = AccessControlType.Deny
        End If
    End Sub

    ''' <summary>
    ''' Turns the names in ApplyPermissions into a FileSystemRights value added onto _rights, which
    ''' the caller must reset to zero first. Names must carry the leading space.
    ''' </summary>
    Public Function CollectPermissionsforCopy() As FileSystemRights

        If ApplyPermissions.Contains(" FullControl") Then
            _rights = _rights + FileSystemRights.FullControl
        End If
        If ApplyPermissions.Contains(" Modify") Then
            _rights = _rights + FileSystemRights.Modify
        End If
        If ApplyPermissions.Contains(" ReadAndExecute") Then
            _rights = _rights + FileSystemRights.ReadAndExecute
        End If
        ' Synchronize is added only when Read or Write stands alone. For example, " Read" alone
        ' adds Read plus Synchronize; with both " Read" and " Write", the Read branch adds only
        ' Read and the Write branch adds only Write, so Synchronize is added by neither branch.
        If ApplyPermissions.Contains(" Read") Then
            If ApplyPermissions.Contains(" Write") Then
                _rights = _rights + FileSystemRights.Read
            Else
                _rights = _rights + FileSystemRights.Read
                _rights = _rights + FileSystemRights.Synchronize
            End If
        End If
        If ApplyPermissions.Contains(" Write") Then
            ' Write adds Synchronize only when neither " ReadAndExecute" nor " Read" is in the
            ' list.
            If ApplyPermissions.Contains(" ReadAndExecute") Or ApplyPermissions.Contains(" Read") Then
                _rights = _rights + FileSystemRights.Write
            Else
                _rights = _rights + FileSystemRights.Write
                _rights = _rights + FileSystemRights.Synchronize
            End If
        End If
        If ApplyPermissions.Contains(" ExecuteFile") Then
            _rights = _rights + FileSystemRights.ExecuteFile
        End If
        If ApplyPermissions.Contains(" ReadData") Then
            _rights = _rights + FileSystemRights.ReadData
        End If
        If ApplyPermissions.Contains(" ReadAttributes") Then
            _rights = _rights + FileSystemRights.ReadAttributes
        End If
        If ApplyPermissions.Contains(" ReadExtendedAttributes") Then
            _rights = _rights + FileSystemRights.ReadExtendedAttributes
        End If
        If ApplyPermissions.Contains(" CreateFiles") Then
            _rights = _rights + FileSystemRights.CreateFiles
        End If
        If ApplyPermissions.Contains(" AppendData") Then
            _rights = _rights + FileSystemRights.AppendData
        End If
        If ApplyPermissions.Contains(" WriteAttributes") Then
            _rights = _rights + FileSystemRights.WriteAttributes
        End If
        If ApplyPermissions.Contains(" WriteExtendedAttributes") Then
            _rights = _rights + FileSystemRights.WriteExtendedAttributes
        End If
        If ApplyPermissions.Contains(" DeleteSubdirectoriesAndFiles") Then
            _rights = _rights + FileSystemRights.DeleteSubdirectoriesAndFiles
        End If
        If ApplyPermissions.Contains(" Delete") Then
            _rights = _rights + FileSystemRights.Delete
        End If
        If ApplyPermissions.Contains(" ReadPermissions") Then
            _rights = _rights + FileSystemRights.ReadPermissions
        End If
        If ApplyPermissions.Contains(" ChangePermissions") Then
            _rights = _rights + FileSystemRights.ChangePermissions
        End If
        If ApplyPermissions.Contains(" TakeOwnership") Then
            _rights = _rights + FileSystemRights.TakeOwnership
        End If
        Return _rights
    End Function

    ''' <summary>
    ''' For each checked row, removes that row's SID from the directory's explicit rules and writes
    ''' each change back at once. Only rules whose SID string equals the text in the SID list view
    ''' are touched. The inheritance protection state is read each time and reapplied at the end.
    ''' </summary>
    Private Sub RemoveExistingAccountsFromDirectory(ByVal path As String, ByVal permissionlsit As ListView)
        _fileRights = 0
        Try
            Dim n As Integer
            Dim ars As AuthorizationRuleCollection
            Dim oDirInfo As DirectoryInfo
            Dim oDirSec As DirectorySecurity
            Dim ar As FileSystemAccessRule
            ' The loop walks permissionlsit, but the SID is taken from the SID list view at the
            ' same index, so the two must stay aligned.
            For n = 0 To permissionlsit.Items.Count - 1 Step 1
                If permissionlsit.Items(n).Checked Then
                    oDirInfo = New DirectoryInfo(path)
                    ' The descriptor is re-read for each checked row, so each row sees the changes
                    ' already written for earlier rows.
                    oDirSec = oDirInfo.GetAccessControl
                    _accountName = SID.Items(n).Text

                    ' Each checked row overwrites this flag, so the value from the last checked
                    ' row is the one used at the end.
                    If oDirSec.AreAccessRulesProtected = True Then
                        _inheritanceEnabled = False

                    Else
                        _inheritanceEnabled = True
                    End If

                    ' Only explicit rules are requested, and identities come back as
                    ' SecurityIdentifier, so ToString gives the same SID text form that the SID
                    ' list view holds.
                    ars = oDirSec.GetAccessRules(True, False, GetType(SecurityIdentifier))
                    For Each ar In ars
                        If ar.IsInherited = False Then
                            If _accountName <> String.Empty Then
                                If ar.IdentityReference.ToString = _accountName Then
                                    ' GetRights fills _fileRights. The removal rule reuses the
                                    ' found rule's inheritance, propagation and access type, so
                                    ' that RemoveAccessRule matches the existing entry.
                                    GetRights(ar)
                                    oDirSec.RemoveAccessRule(New FileSystemAccessRule( _
                                        New SecurityIdentifier(_accountName), _fileRights, ar.InheritanceFlags, ar.PropagationFlags, ar.AccessControlType))
                                    oDirInfo.SetAccessControl(oDirSec)
                                End If
                            End If
                        End If
                    Next
                End If
            Next
            ' Runs once after all rows, even when no rule was removed.
            ApplyInheritanceToPath(path, _inheritanceEnabled)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err().Description) = False Then
                ErrorDescription.Add(Err().Description)
            End If
            WriteToLog(Err().Number, Err().Description, "DataCom-Permission Manager", "ReplaceExistAccountsinDirectory")
        End Try

    End Sub

    ''' <summary>
    ''' File counterpart of RemoveExistingAccountsFromDirectory. It removes each checked row's
    ''' explicit rules whose SID matches and writes each change back immediately, but does not track
    ''' or reapply inheritance protection.
    ''' </summary>
    Private Sub RemoveExistingAccountsFromFile(ByVal path As String, ByVal permissionlsit As ListView)

        _fileRights = 0
        Try
            Dim n As Integer
            Dim ars As AuthorizationRuleCollection
            Dim oFileInfo As FileInfo
            Dim oFileSec As FileSecurity
            Dim ar As FileSystemAccessRule
            For n = 0 To permissionlsit.Items.Count - 1 Step 1
                If permissionlsit.Items(n).Checked Then
                    oFileInfo = New FileInfo(path)
                    ' The descriptor is re-read for each checked row, so a row never works on a
                    ' descriptor written before the previous row's removals.
                    oFileSec = oFileInfo.GetAccessControl
                    SetStausTextnew(_currentFolder, CopyPermission.Items(n).Text, " Replacing existing account permissions with the new permissions...", "")
                    _accountName = SID.Items(n).Text
                    ars = oFileSec.GetAccessRules(True, False, GetType(SecurityIdentifier))
                    For Each ar In ars
                        If ar.IsInherited = False Then
                            If _accountName <> String.Empty Then
                                If ar.IdentityReference.ToString = _accountName Then
                                    GetRights(ar)
                                    oFileSec.RemoveAccessRule(New FileSystemAccessRule _
                                        (New SecurityIdentifier(_accountName), _fileRights, ar.InheritanceFlags, ar.PropagationFlags, ar.AccessControlType))
                                    oFileInfo.SetAccessControl(oFileSec)
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err().Description) = False Then
                ErrorDescription.Add(Err().Description)
            End If
            WriteToLog(Err().Number, Err().Description, "DataCom-Permission Manager", "ReplaceExistAccountsinfile")
        End Try

    End Sub

    ''' <summary>
    ''' Turns an existing rule's raw rights mask into the mask used to remove it, storing the result
    ''' in _fileRights and also returning it. Four specific raw values are replaced by fixed named
    ''' combinations, and any other mask is passed through unchanged.
    ''' </summary>
    Public Function GetRights(ByVal objright As FileSystemAccessRule) As FileSystemRights

        Try
            ' A match on either of these two raw values is treated as FullControl.
            If objright.FileSystemRights = 268435456 Or objright.FileSystemRights = 270467583 Then
                _fileRights = FileSystemRights.FullControl
            ElseIf objright.FileSystemRights = -536805376 Then
                _fileRights = FileSystemRights.ReadData Or FileSystemRights.WriteData Or FileSystemRights.AppendData Or FileSystemRights.ReadExtendedAttributes Or
                    FileSystemRights.WriteExtendedAttributes Or FileSystemRights.ExecuteFile Or FileSystemRights.ReadAttributes Or
                    FileSystemRights.WriteAttributes Or FileSystemRights.Delete Or FileSystemRights.ReadPermissions Or FileSystemRights.Synchronize
            ElseIf objright.FileSystemRights = -1610612736 Then
                _fileRights = FileSystemRights.ReadData Or FileSystemRights.ReadExtendedAttributes Or FileSystemRights.ExecuteFile Or FileSystemRights.ReadAttributes Or
                    FileSystemRights.ReadPermissions Or FileSystemRights.Synchronize
            ElseIf objright.FileSystemRights = -535625281 Then
                _fileRights = FileSystemRights.Modify
            Else
                ' Masks not listed above are used as they stand.
                _fileRights = objright.FileSystemRights
            End If
            Return _fileRights
        Catch ex As Exception
            ' An exception is only logged here, and it does not change IsErrorFreeStatus.
            WriteToLog(Err().Number, Err().Description, "DataCom-Permission Manager", "GetPermissionRights")
        End Try
    End Function

    ''' <summary>
    ''' Updates the three status text boxes, but only when all three are set. A non-empty uitext
    ''' replaces only the task box and returns, leaving the folder and processing boxes as they
    ''' were. An empty Processingtext keeps the previous "Currently processing" text, which
    ''' ResetExistpermissionforCopy relies on when it passes "".
    ''' </summary>
    Public Function SetStausTextnew(ByVal Foldertext As String, ByVal Processingtext As String, ByVal ProcessingTaskname As String, ByVal uitext As String) As Boolean

        Try

            If _currentFolderBox IsNot Nothing AndAlso _folderProcessingTextBox IsNot Nothing AndAlso _processingTaskTextBox IsNot Nothing Then

                If uitext <> "" Then

                    _processingTaskTextBox.Text = uitext
                    Exit Function

                Else
                    _currentFolderBox.Text = ""
                    _currentFolderBox.Text = "Current folder: " + Foldertext

                    ' Only a non-empty account name replaces the processing text; the folder and
                    ' task boxes are always rewritten in this branch.
                    If Not String.Equals(Processingtext, String.Empty, StringComparison.InvariantCultureIgnoreCase) Then
                        _folderProcessingTextBox.Text = ""

                        _folderProcessingTextBox.Text = "Currently processing: " + Processingtext
                    End If


                    _processingTaskTextBox.Text = ""

                    _processingTaskTextBox.Text = ProcessingTaskname

                End If

            End If

        Catch ex As Exception
            ' Errors while updating the text boxes are only logged, so a status update never
            ' interrupts the permission work.
            WriteToLog(Err().Number, Err().Description, "DataCom-Permission Manager", "SetStausTextnew")
        End Try

    End Function


#End Region

End Class
