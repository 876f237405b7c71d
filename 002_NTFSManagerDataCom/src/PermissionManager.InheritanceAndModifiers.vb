' Changes NTFS permissions on the paths this class holds in SharedFolderList and SharedFolder. It
' turns inherited entries into explicit ones, blocks or re-enables inheritance, removes and adds
' account rules, and empties a report table. Failures caught inside these methods do not reach the
' caller: they set IsErrorFreeStatus to False, add a message to ErrorDescription once, and write a
' log entry, so callers inspect that state afterwards. Re-enabling inheritance goes through
' ApplyInheritanceToPath. For a share root, that call enumerates the host's shares with
' NetShareEnum, maps the share to its drive-letter admin path and hands that path to
' EnableInheritedPermission. The add and remove methods read selection state such as
' SelectedAccounts, SelectedAccountSid, lstSelectedIndex and IslocalDrive, which must be set
' before the call.
Imports System.Collections.Generic
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports NTFSManagerCommon

Imports VB = Microsoft.VisualBasic
Imports System.Media
Imports System.Threading

Partial Public Class PermissionManager

    ''' <summary>
    ''' Empties tblManagerReports in whichever backend ADConnectionManager.BackEndDatabase selects.
    ''' The MDB case opens the local PermissionManager.dat file through CurrentPath; any other
    ''' option opens a named connection that includes this computer's name.
    ''' </summary>
    Private Sub ClearReportTable()
        Dim bRetVal As Boolean = False
        Dim oDBconnection As Object = Nothing
        Dim sQuery As String = String.Empty
        Try
            sQuery = "Delete from [tblManagerReports]"

            ' The open and close helpers come in pairs per backend, so the same BackEndDatabase
            ' test picks the matching close call here and in the Catch block.
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                Dim strDBName As String = "PermissionManager.dat"
                bRetVal = AppConstants.DataAccessHelpers.OpenConnection(oDBconnection, CurrentPath(strDBName, True))
                oDBconnection.Execute(sQuery)
                AppConstants.DataAccessHelpers.CloseConnection(oDBconnection)
            Else
                bRetVal = AppConstants.DataAccessHelpers.OpenDBConnectionEx(oDBconnection, "NTFSSecurityManager-" + My.Computer.Name)
                oDBconnection.Execute(sQuery)
                AppConstants.DataAccessHelpers.CloseDBConnectionEx(oDBconnection)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then

                ErrorDescription.Add(Err.Description)
            End If
            ' The log tag here is ZapDataTable, not this method's name, so search the log under
            ' that tag.
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ZapDataTable")
            ' Closed only after the error is recorded: the close helpers clear Err.
            If oDBconnection IsNot Nothing Then
                If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    AppConstants.DataAccessHelpers.CloseConnection(oDBconnection)
                Else
                    AppConstants.DataAccessHelpers.CloseDBConnectionEx(oDBconnection)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reorders the explicit entries of a DACL into deny-before-allow order, working on an SDDL
    ''' copy and writing the result back into objectSecurity only. The caller must still persist it,
    ''' for example with Directory.SetAccessControl as CopyInheritance does.
    ''' </summary>
    Public Sub CanonicalizeDacl(objectSecurity As NativeObjectSecurity)
        If objectSecurity Is Nothing Then
            Throw New ArgumentNullException("objectSecurity")
        End If
        ' Nothing to do when the rules are already canonical, so an already ordered descriptor is
        ' never rewritten.
        If objectSecurity.AreAccessRulesCanonical Then
            Return
        End If

        ' A canonical ACL must have ACES sorted according to the following order:
        '   1. Access-denied on the object and subobjects
        '   2. Access-denied on the object
        '   3. Access-allowed on the object and subobjects
        '   4. Access-allowed on the object
        Dim descriptor = New RawSecurityDescriptor(objectSecurity.GetSecurityDescriptorSddlForm(AccessControlSections.Access))
        Dim originalDacl As List(Of CommonAce) = New List(Of CommonAce)()
        Dim deniedDacl As List(Of CommonAce) = New List(Of CommonAce)()
        Dim deniedDaclObjects As List(Of CommonAce) = New List(Of CommonAce)()
        Dim allowedDacl As List(Of CommonAce) = New List(Of CommonAce)()
        Dim allowedDaclObjects As List(Of CommonAce) = New List(Of CommonAce)()
        Dim deniedAceIndex As Integer
        Dim deniedObjectAceIndex As Integer
        Dim allowedAceIndex As Integer
        Dim allowedObjectAceIndex As Integer
        Dim index As Integer = 0

        Dim aceEnum As AceEnumerator
        Dim aceNew As CommonAce
        Dim dacl As RawAcl
        Dim currentAce As CommonAce

        'iterate through the ACEs and try to limit the amount of canonicalization that needs to occur.
        '  canonicalization -	Places all deny access control entries (ACEs) 
        '						in the DACL before any access allowed ACEs. 

        aceEnum = descriptor.DiscretionaryAcl.GetEnumerator()
        While aceEnum.MoveNext()
            currentAce = aceEnum.Current

            ' Inherited entries are set aside and never copied into the new ACL. Any inherited
            ' entry therefore makes the count check below abandon the rewrite.
            If (currentAce.AceFlags And AceFlags.Inherited) = AceFlags.Inherited Then
                originalDacl.Add(currentAce)
                Continue While
            End If

            Select Case currentAce.AceType
                Case AceType.AccessAllowed
                    allowedDacl.Add(currentAce)
                Case AceType.AccessDenied
                    deniedDacl.Add(currentAce)
                Case AceType.AccessAllowedObject
                    allowedDaclObjects.Add(currentAce)
                Case AceType.AccessDeniedObject
                    deniedDaclObjects.Add(currentAce)
                ' Other ACE types, such as audit or callback entries, are dropped from the sort.
                ' Like inherited entries, they make the final count differ from the original.
                Case Else
                    Continue While
            End Select
        End While

        'now sort according to the specified canonicalization order (deny,allow)
        index = 0
        deniedAceIndex = 0
        deniedObjectAceIndex = 0
        allowedAceIndex = 0
        allowedObjectAceIndex = 0
        ' The new ACL keeps the original revision and uses the original entry count only as its
        ' initial capacity. Entries are appended at a running index in the four bucket orders
        ' below.
        dacl = New RawAcl(descriptor.DiscretionaryAcl.Revision, descriptor.DiscretionaryAcl.Count)

        'process non-inherited
        For deniedAceIndex = 0 To deniedDacl.Count - 1 Step 1
            dacl.InsertAce(index, deniedDacl(deniedAceIndex))
            index += 1
        Next

        For deniedObjectAceIndex = 0 To deniedDaclObjects.Count - 1 Step 1
            dacl.InsertAce(index, deniedDaclObjects(deniedObjectAceIndex))
            index += 1
        Next

        For allowedAceIndex = 0 To allowedDacl.Count - 1 Step 1
            dacl.InsertAce(index, allowedDacl(allowedAceIndex))
            index += 1
        Next

        For allowedObjectAceIndex = 0 To allowedDaclObjects.Count - 1 Step 1
            dacl.InsertAce(index, allowedDaclObjects(allowedObjectAceIndex))
            index += 1
        Next

        'If the resultant ACL does not contain exactly the same ACEs as the original ACL, 
        'the DACL is left unchanged. 
        If index <> descriptor.DiscretionaryAcl.Count Then
            Return
        End If

        descriptor.DiscretionaryAcl = dacl
        ' Writes only the Access section back as SDDL, leaving owner, group and audit data on the
        ' security object untouched.
        objectSecurity.SetSecurityDescriptorSddlForm(descriptor.GetSddlForm(AccessControlSections.Access), AccessControlSections.Access)
    End Sub
    ''''' <summary>
    ''''' Copies the inherited permissions of each object as explicit permissions and blocks inheritance from the parent. 
    ''''' </summary>
    ''''' <remarks></remarks>
    Public Sub CopyInheritance()
        ' One Try covers the whole loop, so an exception on one path stops the remaining paths
        ' from being processed.
        Try

            For Each listobjectSelectionPath As String In Me.SharedFolderList
                SetStausTextnew(listobjectSelectionPath, "", "Copying inheritance from this object's parent...", "")
                If Directory.Exists(listobjectSelectionPath) Then
                    _directorySecurity = System.IO.Directory.GetAccessControl(listobjectSelectionPath, AccessControlSections.Access)
                    ' Works only on objects that still inherit. An object that is already
                    ' protected has no inherited rules left to copy, so it is reported as a
                    ' failure instead.
                    If Not _directorySecurity.AreAccessRulesProtected = True Then
                        ' The second True keeps the inherited rules as explicit ones when the
                        ' object is protected. This is the "copy" step; passing False would strip
                        ' them.
                        _directorySecurity.SetAccessRuleProtection(True, True)
                        System.IO.Directory.SetAccessControl(listobjectSelectionPath, _directorySecurity)
                        ' The descriptor is re-read after the write so that the converted, now
                        ' explicit entries are what gets checked for canonical order.
                        _inheritedDirectorySecurity = System.IO.Directory.GetAccessControl(listobjectSelectionPath, AccessControlSections.Access)
                        If Not _inheritedDirectorySecurity.AreAccessRulesCanonical = True Then
                            ' After protection, all entries are explicit, so CanonicalizeDacl's
                            ' entry-count check can pass and the reordered DACL is written in a
                            ' second SetAccessControl call.
                            CanonicalizeDacl(_inheritedDirectorySecurity)
                            System.IO.Directory.SetAccessControl(listobjectSelectionPath, _inheritedDirectorySecurity)
                        End If
                    Else
                        IsErrorFreeStatus = False
                        If Not ErrorDescription.Contains("Unable to Copy the Inherited permission for the folder " + listobjectSelectionPath) Then
                            ErrorDescription.Add("Unable to Copy the Inherited permission for the folder " + listobjectSelectionPath)
                        End If
                        WriteToLog(0, "Unable to Copy the Inherited permission for the folder " + listobjectSelectionPath, "DataCom-Permission Manager", "CopyInheritance")
                    End If
                Else
                    ' Any path that is not an existing directory is treated as a file. A path that
                    ' does not exist at all fails in GetAccessControl and is caught below, ending
                    ' the loop.
                    _fileSecurity = System.IO.File.GetAccessControl(listobjectSelectionPath, AccessControlSections.Access)
                    If Not _fileSecurity.AreAccessRulesProtected = True Then
                        _fileSecurity.SetAccessRuleProtection(True, True)
                        System.IO.File.SetAccessControl(listobjectSelectionPath, _fileSecurity)
                        _fileSecurity = System.IO.File.GetAccessControl(listobjectSelectionPath, AccessControlSections.Access)
                        If Not _fileSecurity.AreAccessRulesCanonical = True Then
                            CanonicalizeDacl(_fileSecurity)
                            System.IO.File.SetAccessControl(listobjectSelectionPath, _fileSecurity)
                        End If
                    Else
                        ' The message for a protected file uses the same "folder" wording as the
                        ' directory branch.
                        IsErrorFreeStatus = False
                        If Not ErrorDescription.Contains("Unable to Copy the Inherited permission for the folder " + listobjectSelectionPath) Then
                            ErrorDescription.Add("Unable to Copy the Inherited permission for the folder " + listobjectSelectionPath)
                        End If
                        WriteToLog(0, "Unable to Copy the Inherited permission for the folder " + listobjectSelectionPath, "DataCom-Permission Manager", "CopyInheritance")
                    End If

                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then

                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CopyInheritance")
        End Try

    End Sub
    ''''' <summary>
    ''''' Sets up the directory or file to SharedFolderList to not allow inheritable permissions from the parent to propagate to it. 
    ''''' </summary>
    ''''' <remarks></remarks>
    Public Sub RemoveInheritance()
        ' The actual protection change is done per path by RemoveSelectedShareInheritance. An
        ' exception stops the loop at that path.
        Try
            For Each listobjectSelectionPath As String In Me.SharedFolderList
                SetStausTextnew(listobjectSelectionPath, "", "Removing inheritance from this object's parent...", "")
                Me.RemoveSelectedShareInheritance(listobjectSelectionPath)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then

                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveInheritance")
        End Try
    End Sub
    ''''' <summary>
    ''''' Sets up the directory or file to SharedFolderList to allow inheritable permissions from the parent to propagate to it. 
    ''''' </summary>
    ''''' <remarks></remarks>
    Public Sub AllowInheritance()
        Try
            ' Each path goes through ApplyInheritanceToPath with True, which chooses between the
            ' share-root route and a direct EnableInheritedPermission call.
            For Each listobjectSelectionPath As String In Me.SharedFolderList
                SetStausTextnew(listobjectSelectionPath, "", "Allowing inheritance from this object's parent...", "")
                ApplyInheritanceToPath(listobjectSelectionPath, True)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "AllowInheritance")
        End Try
    End Sub

    ''' <summary>
    ''' Caches the host's share list in _shareCollection and then resolves strpath against that
    ''' cached list. GetHostShares is not wrapped here, so its exceptions go to the caller of this
    ''' method.
    ''' </summary>
    Public Sub GetSharesFromHost(ByVal strpath As String)
        Me._shareCollection = GetHostShares(strpath)
        ' This call only reads the managed copies in _shareCollection.
        ResolveSharedPath(strpath, Me._shareCollection)
    End Sub

    ''' <summary>
    ''' The shares (name, path, type, remark) of the server named in the UNC path, through
    ''' NetShareEnum level 2. A failing call throws to the caller.
    ''' </summary>
    Public Function GetHostShares(ByVal strpath As String) As ShareCollection
        ' A new collection, so that shares from an earlier host cannot match.
        Dim shares As New ShareCollection
        Dim retVal As Integer
        Dim totalentries As Integer
        Dim level As Integer
        Dim entriesread As Integer
        Dim nStructSize As Integer
        Dim BufPtr As New IntPtr
        Dim strHostname As String = String.Empty
        Dim i As Integer
        Try
            ' Level is fixed at 2, so IIf picks SHARE_INFO_2 and the loop below takes the level-2
            ' branch, which also returns each share's local path.
            level = 2
            i = 0
            BufPtr = IntPtr.Zero
            strHostname = GetServerNameFromUNCPath(strpath)
            ' A preferred maximum length of -1 lets the API allocate a buffer large enough for
            ' every entry in one call. A non-zero return code leaves shares empty rather than
            ' throwing.
            retVal = NetShareEnum(strHostname, level, BufPtr, -1,
                    entriesread, totalentries, i)
            If (0 = retVal) AndAlso (entriesread > 0) Then

                Dim iter As Integer = 0
                ' The address is held as a 64-bit integer so that each entry's offset can be added
                ' without overflowing on 64-bit processes.
                Dim intBufPtr As Long = BufPtr.ToInt64()
                Dim structtype As Type = IIf(2 = level, _
                GetType(SHARE_INFO_2), GetType(SHARE_INFO_1))

                ' The entries are laid out back to back in the API buffer. For example, with a
                ' structure size of 32 bytes, the third entry starts 64 bytes after BufPtr.
                nStructSize = Marshal.SizeOf(structtype)

                While (iter < entriesread)
                    Dim itrBufPtr As New IntPtr(intBufPtr)

                    If 1 = level Then
                        Dim shi1 As SHARE_INFO_1
                        shi1 = CType(Marshal.PtrToStructure(itrBufPtr, structtype),
                                SHARE_INFO_1)
                        shares.Add(shi1.netname, "Access Denied", shi1.ShareType, shi1.Remark)
                    Else
                        Dim shi2 As SHARE_INFO_2
                        shi2 = CType(Marshal.PtrToStructure(itrBufPtr,
                                structtype),
                                SHARE_INFO_2)
                        shares.Add(shi2.shi2_netname, shi2.shi2_path, shi2.shi2_type, shi2.shi2_remark, shi2.shi2_max_uses)
                    End If

                    iter += 1
                    intBufPtr = intBufPtr + nStructSize

                End While

            End If
        Finally
            ' The API buffer is released in Finally so that it is freed even if marshalling an
            ' entry throws.
            If (IntPtr.Zero <> BufPtr) Then
                NetApiBufferFree(BufPtr)
            End If
        End Try
        Return shares
    End Function
    ''' <summary>
    ''' Only acts when inheritflag is True. The number of backslashes decides whether the path is a
    ''' share root or a path beneath one.
    ''' </summary>
    Private Sub ApplyInheritanceToPath(ByVal foldername As String, ByVal inheritflag As Boolean)
    
        Try
            If inheritflag Then
                Dim i As Integer = 0
                If foldername.Contains("\") Then
                    ' Iterating a String yields characters, which are converted to one-character
                    ' strings here for the comparison.
                    For Each ch As String In foldername
                        If String.Equals(ch, "\") Then
                            i += 1
                        End If
                    Next
                End If
                ' Example: \\server\share has 3 backslashes and goes through the share lookup.
                ' \\server\share\folder has 4 and goes straight to EnableInheritedPermission.
                If i <= 3 Then
                    GetSharesFromHost(foldername)
                Else
                    EnableInheritedPermission(foldername)
                End If
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then

                ErrorDescription.Add(Err.Description)
            End If
            ' The tag and source arguments are in the reverse order from the other log calls in
            ' this class.
            mGlob.WriteToLog(Err.Number, Err.Description, "checkInheritanceandApply", "DataCom-Permission Manager")
        End Try

    End Sub
    ''' <summary>
    ''' Maps a share path to the administrative path of its local folder on the host and enables
    ''' inherited permissions there. It needs a share list for the same host in modifier.
    ''' </summary>
    Private Sub ResolveSharedPath(ByVal folderPath As String, ByVal modifier As ShareCollection)

        Dim foldername As String = String.Empty
        Dim i As Integer = 0
      
        Dim strsharename As String = String.Empty
        Dim strpath As String = String.Empty
        Dim UNCPath As String = String.Empty
        Try

            If Directory.Exists(folderPath) Or File.Exists(folderPath) Then
                foldername = Path.GetFileName(folderPath)
                ' Only the server part of the UNC path is kept; the share path found below is
                ' appended to it.
                UNCPath = "\\" & GetServerNameFromUNCPath(folderPath)

                If modifier.ShareCount > 0 Then
                    For i = 0 To modifier.Shares.Length - 1
                        ' Matches the last path segment against share names, ignoring case, and
                        ' accepts only type 0 shares, which are plain disk shares. The first match
                        ' wins.
                        If String.Equals(foldername, modifier.Shares(i).Name,
                                            StringComparison.InvariantCultureIgnoreCase) And modifier.Shares(i).Type = 0 Then
                            foldername = modifier.Shares(i).Name
                            strpath = modifier.Shares(i).Path
                            Exit For
                        End If
                    Next
                End If
                ' Example: a share whose local path is D:\Shares\Data becomes D$\Shares\Data, and
                ' combining that with \\server gives \\server\D$\Shares\Data.
                strpath = strpath.Replace(":", "$")
                If (Not String.IsNullOrWhiteSpace(strpath)) Then
                    strsharename = Path.Combine(UNCPath, strpath)
                    EnableInheritedPermission(strsharename)
                Else
                    ' No matching disk share leaves strpath empty, so control jumps into the Else
                    ' branch and the path is reported as not found.
                    GoTo line1


                End If
            Else
line1:

                IsErrorFreeStatus = False
                If Not ErrorDescription.Contains(folderPath & " not found") Then
                    ErrorDescription.Add(folderPath & " not found")
                End If
                WriteToLog(Err.Number, folderPath & " not found", "DataCom-Permission Manager", "CheckandAllowInheritance")

            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then

                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CheckandAllowInheritance")
        End Try

    End Sub
    ''' <summary>
    ''' Removes rules of the selected account from SharedFolder, dispatching on whether it is a
    ''' directory or a file. A path that is neither is recorded as not found.
    ''' </summary>
    Public Sub RemoveAdvancedEmptyRightsAccount()
        Try
            SetStausTextnew(Me.SharedFolder, "", "Updating the permissions...", "")
            If Directory.Exists(Me.SharedFolder) Then
                RemoveAccountFromDirectory(Me.SharedFolder)
            ElseIf File.Exists(Me.SharedFolder) Then
                RemoveAccountFromFile(Me.SharedFolder)
            Else

                IsErrorFreeStatus = False
                If Not ErrorDescription.Contains(Me.SharedFolder & " not found") Then
                    ErrorDescription.Add(Me.SharedFolder & " not found")
                End If
                WriteToLog(Err.Number, Me.SharedFolder & " not found", "DataCom-Permission Manager", "RemoveAdvancedEmptyRightsAccount")
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then

                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveAdvancedEmptyRightsAccount")
        End Try
    End Sub
    ''' <summary>
    ''' Removes, for each index in lstSelectedIndex, the selected account's rule whose access type
    ''' comes from the global share list entry at that index. Afterwards, inheritance is re-applied
    ''' on network paths.
    ''' </summary>
    Private Sub RemoveAccountFromDirectory(ByVal modelPath As String)
        Try
            Me._directoryInfo = New DirectoryInfo(modelPath)
            Me._directorySecurity = System.IO.Directory.GetAccessControl(modelPath, AccessControlSections.Access)
            ' Records whether the object still inherits before any change, so the same state can
            ' be restored through ApplyInheritanceToPath at the end.
            If (Me._directorySecurity.AreAccessRulesProtected) Then
                Me._inheritanceEnabled = False
            Else
                Me._inheritanceEnabled = True
            End If
            SetStausTextnew(modelPath, Me.SelectedAccountname, "Updating the permissions...", "")
            _accountSid = Me.SelectedAccountSid.ToString()
            For Each listitemindex As Integer In Me.lstSelectedIndex
                ' The rule covers FullControl, so RemoveAccessRule takes every right the account
                ' holds in rules with the same access type and inheritance and propagation flags
                ' as Inheritenceflag and Propagationflag.
                Dim fileserverrule As New System.Security.AccessControl.FileSystemAccessRule(New System.Security.Principal.SecurityIdentifier(_accountSid), System.Security.AccessControl.FileSystemRights.FullControl, CType(Inheritenceflag, System.Security.AccessControl.InheritanceFlags), CType(Propagationflag, System.Security.AccessControl.PropagationFlags), CType(mGlob.shareEnum.Shares(listitemindex).AccessType, System.Security.AccessControl.AccessControlType))
                Me._directorySecurity.RemoveAccessRule(fileserverrule)
                ' The descriptor is written after each removal, so earlier removals stay on disk
                ' if a later index throws.
                Me._directoryInfo.SetAccessControl(Me._directorySecurity)
            Next
            If (Me.IslocalDrive = False) Then
                ' With _inheritanceEnabled False, ApplyInheritanceToPath does nothing, so a
                ' protected object stays protected.
                ApplyInheritanceToPath(modelPath, Me._inheritanceEnabled)
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then

                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveAdvancedEmptyRightsAccountfromDir")
        End Try

    End Sub
    ''' <summary>
    ''' Same steps as RemoveAccountFromDirectory, but it reads and writes the descriptor through
    ''' FileInfo for a single file.
    ''' </summary>
    Private Sub RemoveAccountFromFile(ByVal modelPath As String)
        Try
            Me._fileInfo = New FileInfo(modelPath)
            Me._fileSecurity = System.IO.File.GetAccessControl(modelPath, AccessControlSections.Access)
            If (Me._fileSecurity.AreAccessRulesProtected) Then
                Me._inheritanceEnabled = False
            Else
                Me._inheritanceEnabled = True
            End If
            SetStausTextnew(modelPath, Me.SelectedAccountname, "Updating the permissions...", "")
            _accountSid = Me.SelectedAccountSid.ToString()
            For Each listitemindex As Integer In Me.lstSelectedIndex
                Dim fileserverrule As New System.Security.AccessControl.FileSystemAccessRule(New System.Security.Principal.SecurityIdentifier(_accountSid), System.Security.AccessControl.FileSystemRights.FullControl, CType(Inheritenceflag, System.Security.AccessControl.InheritanceFlags), CType(Propagationflag, System.Security.AccessControl.PropagationFlags), CType(mGlob.shareEnum.Shares(listitemindex).AccessType, System.Security.AccessControl.AccessControlType))
                Me._fileSecurity.RemoveAccessRule(fileserverrule)
                Me._fileInfo.SetAccessControl(Me._fileSecurity)
            Next
            If (Me.IslocalDrive = False) Then
                ApplyInheritanceToPath(modelPath, Me._inheritanceEnabled)
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then

                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveAdvancedEmptyRightsAccountfromFile")
        End Try

    End Sub

    ''''' <summary>
    ''''' Removes specific user accounts from the DACL. The user accounts selected by the user are used to find and remove the various permssions associated with the user account in the DACL. 
    ''''' </summary>
    ''''' <remarks></remarks>
    Public Sub RemoveSelectedModifierAccountstoRemove()
        ' _currentFolder is set before dispatch, and this method has no Try of its own. Exceptions
        ' that the called helper does not catch reach the caller.
        _currentFolder = Me.SharedFolder
        SetStausTextnew(Me.SharedFolder, "", "Removing the selected account...", "")
        If Directory.Exists(Me.SharedFolder) Then
            RemoveAccountsFromDirectory()
        ElseIf File.Exists(Me.SharedFolder) Then
            RemoveAccountsFromFile()
        Else
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Me.SharedFolder & " not found") Then
                ErrorDescription.Add(Me.SharedFolder & " not found")
            End If
            WriteToLog(Err.Number, Me.SharedFolder & " not found", "DataCom-Permission Manager", "RemoveSelectedModifierAccountstoRemove")
        End If


    End Sub
    ''''' <summary>
    ''''' Adds the permission for users to the selected folder or file. 
    ''''' </summary>
    ''''' <remarks></remarks>
    Public Sub AddSelectedModifierAccounts()
        ' Dispatches on the kind of object at SharedFolder. Like the remove counterpart, it relies
        ' on the helper to catch its own errors.
        SetStausTextnew(Me.SharedFolder, "", "Adding permissions for the selected accounts...", "")
        If Directory.Exists(Me.SharedFolder) Then
            AddAccountsToDirectory()
        ElseIf File.Exists(Me.SharedFolder) Then
            AddAccountsToFile()
        Else
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Me.SharedFolder & " not found") Then
                ErrorDescription.Add(Me.SharedFolder & " not found")
            End If
            WriteToLog(Err.Number, Me.SharedFolder & " not found", "DataCom-Permission Manager", "AddSelectedModifierAccounts")
        End If
    End Sub

   
    ''' <summary>
    ''' Grants each name in SelectedAccounts read-and-execute on SharedFolder. Afterwards,
    ''' inheritance is re-applied on network paths if the folder inherited before.
    ''' </summary>
    Private Sub AddAccountsToDirectory()
        Try
            Dim strUserName As String
            Me._directoryInfo = New DirectoryInfo(Me.SharedFolder)
            Me._directorySecurity = System.IO.Directory.GetAccessControl(Me.SharedFolder, AccessControlSections.Access)
            If (Me._directorySecurity.AreAccessRulesProtected) Then
                Me._inheritanceEnabled = False
            Else
                Me._inheritanceEnabled = True
            End If
            For Each lstitem In SelectedAccounts
                strUserName = lstitem
                Me._accountName = strUserName.Trim()
                SetStausTextnew(Me.SharedFolder, Me._accountName, "Adding permissions for the selected accounts...", "")
                ' An empty SID means the name could not be resolved. That account is reported and
                ' skipped while the rest of the list continues.
                Me._accountSid = GetSidValue(Me._accountName, Me.SharedFolder)
                If Me._accountSid <> String.Empty Then
                    ' A cross-domain warning is only added to ErrorDescription and the log,
                    ' without the duplicate check and without clearing IsErrorFreeStatus, and the
                    ' account is still granted access.
                    If Not IsAccountInSameDomain(Me.SharedFolder, Me._accountName) Then
                        If Not CheckUserAndShareDomain(Me.SharedFolder, Me._accountName) Then
                            ErrorDescription.Add("The domains for the share path """ + Me.SharedFolder + """ and the user name """ + Me._accountName + """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ")
                            WriteToLog(Err.Number, "The domains for the share path """ + Me.SharedFolder + """ and the user name """ + Me._accountName + """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ", "DataCom-Permission Manager", "AddSelectedModifierAccountsforDir")
                        End If
                    End If
                    ' ContainerInherit with ObjectInherit and no propagation flags makes the grant
                    ' apply to the folder, its subfolders and its files.
                    Dim newAccountdir As New FileSystemAccessRule(New SecurityIdentifier(Me._accountSid), FileSystemRights.ReadAndExecute, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Allow)
                    AddPermissionToDirectory(newAccountdir, Me._directorySecurity, Me._directoryInfo)
                Else
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains("Unable to add the account """ + Me._accountName + """ to the directory """ + Me.SharedFolder + """ permission list.") Then
                        ErrorDescription.Add("Unable to add the account """ + Me._accountName + """ to the directory """ + Me.SharedFolder + """ permission list.")
                    End If
                    WriteToLog(Err.Number, "Unable to add the account """ + Me._accountName + """ to the directory """ + Me.SharedFolder + """ permission list.", "DataCom-Permission Manager", "AddSelectedModifierAccountsforDir")
                End If
            Next

            ' Runs once after all accounts, using the inheritance state read before the first
            ' grant.
            If (Me.IslocalDrive = False) Then
                ApplyInheritanceToPath(Me.SharedFolder, Me._inheritanceEnabled)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then

                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "AddSelectedModifierAccountsforDir")
        End Try
    End Sub

End Class
