' Removes or re-adds NTFS access rules for one selected account on the path held in SharedFolder,
' which may be a directory or a single file. Each public entry point first tests whether the path
' is a directory, then whether it is a file, and passes it to a helper. The helpers in this file
' read the path's access rules, walk the entries of shareEnum.Shares whose positions are listed in
' lstSelectedIndex, build FileSystemAccessRule objects for the SID in SelectedAccountSid, and
' write the changed rules back. They share the class fields _directoryInfo, _directorySecurity,
' _fileInfo, _fileSecurity, _accountSid and _inheritanceEnabled, so calls must not overlap. Errors
' caught by a helper clear IsErrorFreeStatus, add the message to ErrorDescription if it is not
' already there, and write it to the log.
Imports System
Imports NTFSManagerCommon.mGlob
Imports System.DirectoryServices
Imports System.IO
Imports System.Security
Imports System.Security.Permissions
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Management

Partial Public Class PermissionManager

#Region "Remove Empty Deny Rights"

    ''' <summary>
    ''' Entry point that strips the selected account's deny entries from SharedFolder. It chooses
    ''' the directory helper or the file helper based on what exists at the path.
    ''' </summary>
    Public Sub RemoveBasicEmptyDenyRightsAccount()
        Try
            SetStausTextnew(SharedFolder, "", "Updating deny permissions for the selected account...", "")
            ' The directory test comes first, so a path that exists as a folder is never treated
            ' as a file. If neither test passes, no ACL is read.
            If IO.Directory.Exists(SharedFolder) = True Then
                RemoveBasicDenyRightsForDirectory(SharedFolder)
            ElseIf IO.File.Exists(SharedFolder) = True Then
                RemoveBasicDenyRightsForFile(SharedFolder)
            Else
                ' A missing path counts as a failure. The same "not found" text is added to
                ' ErrorDescription only once, however many times this runs.
                IsErrorFreeStatus = False
                If ErrorDescription.Contains(SharedFolder & " not found") = False Then ErrorDescription.Add(SharedFolder & " not found")
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, SharedFolder & " not found", "RemoveBasicEmptyDenyRightsAccount", "DataCom-Permission Manager")
            End If
        Catch ex As Exception
            ' This catches errors raised here, such as from the status update or the existence
            ' checks. Errors inside the helper are handled by the helper's own Catch.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveBasicEmptyDenyRightsAccount")
        End Try
    End Sub

#Region "Helper Methods"

    ''' <summary>
    ''' Removes the selected allow entries from a directory's DACL. It reads the rules once, removes
    ''' one rule per qualifying selected entry, and writes the whole security object back after each
    ''' removal.
    ''' </summary>
    Private Sub RemoveBasicAllowRightsForDirectory(ByVal strSharedFolder As String)
        Dim ObjFSRIntegerAllow As FileSystemRights = CType(0, FileSystemRights)
        Dim selectedPosition As Integer
        Dim objFSAccessAllowRule As FileSystemAccessRule
        Try
            _directoryInfo = New DirectoryInfo(strSharedFolder)
            ' Only the Access section is requested, so the owner and audit rules are neither
            ' loaded nor rewritten by SetAccessControl.
            _directorySecurity = Directory.GetAccessControl(strSharedFolder, AccessControlSections.Access)

            ' The protection state is captured before any change. It is passed to
            ' ApplyInheritanceToPath after the loop.
            If _directorySecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If

            SetStausTextnew(strSharedFolder, SelectedAccountname, "Updating allow permissions for the selected account...", "")
            ' The SID is turned into its string form here and parsed back with New
            ' SecurityIdentifier for each rule. A string that does not parse throws and ends the
            ' loop through the Catch.
            _accountSid = SelectedAccountSid.ToString()
            ' Chk Index Pos

            For selectedPosition = 0 To lstSelectedIndex.Count - 1
                ' AccessType 0 marks allow entries. Deny entries (AccessType 1) are handled by the
                ' deny helpers.
                If shareEnum.Shares(lstSelectedIndex.Item(selectedPosition)).AccessType = 0 Then
                    ObjFSRIntegerAllow = shareEnum.Shares(lstSelectedIndex.Item(selectedPosition)).Permissions
                    If (ObjFSRIntegerAllow And FileSystemRights.FullControl = FileSystemRights.FullControl Or ObjFSRIntegerAllow And FileSystemRights.ReadAndExecute = FileSystemRights.ReadAndExecute Or ObjFSRIntegerAllow And FileSystemRights.Write = FileSystemRights.Write Or ObjFSRIntegerAllow And FileSystemRights.Delete = FileSystemRights.Delete Or ObjFSRIntegerAllow And 0) Then
                        ' The rule uses the entry's rights and the directory scope
                        ' ContainerInherit Or ObjectInherit with no propagation flags.
                        ' RemoveAccessRule only strips rights from existing entries for this SID
                        ' and type that match it.
                        objFSAccessAllowRule = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), ObjFSRIntegerAllow, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Allow)
                        ' RemoveAccessRule returns a Boolean that is not checked. If nothing
                        ' matches, the ACL is unchanged but is still written on the next line.
                        _directorySecurity.RemoveAccessRule(objFSAccessAllowRule)
                        ' Writing inside the loop persists each removal as it is made. Because
                        ' _directorySecurity keeps accumulating changes, a later write also
                        ' carries the earlier removals.
                        _directoryInfo.SetAccessControl(_directorySecurity)
                    End If
                End If
            Next

            ' This runs once after the loop, even when lstSelectedIndex is empty and nothing was
            ' removed. It is skipped for local drives.
            If IslocalDrive = False Then
                ApplyInheritanceToPath(strSharedFolder, _inheritanceEnabled)
            End If
        Catch objException As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "RemoveBasicEmptyAllowRightsAccountforDir", "DataCom-Permission Manager")

        End Try
    End Sub

    ''' <summary>
    ''' File counterpart of the directory allow-removal helper. It uses FileInfo and FileSecurity,
    ''' and builds rules with no inheritance flags, since a file has no children.
    ''' </summary>
    Private Sub RemoveBasicAllowRightsForFile(ByVal strSharedFolder As String)
        Dim ObjFSRIntegerAllow As FileSystemRights = CType(0, FileSystemRights)
        Dim selectedPosition As Integer
        Dim objFSAccessAllowRule As FileSystemAccessRule
        Try
            _fileInfo = New FileInfo(strSharedFolder)
            _fileSecurity = File.GetAccessControl(strSharedFolder, AccessControlSections.Access)

            If _fileSecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If

            SetStausTextnew(strSharedFolder, SelectedAccountname, "Updating allow permissions for the selected account...", "")
            _accountSid = SelectedAccountSid.ToString()
            For selectedPosition = 0 To lstSelectedIndex.Count - 1
                If shareEnum.Shares(lstSelectedIndex.Item(selectedPosition)).AccessType = 0 Then
                    ObjFSRIntegerAllow = shareEnum.Shares(lstSelectedIndex.Item(selectedPosition)).Permissions
                    If (ObjFSRIntegerAllow And FileSystemRights.FullControl = FileSystemRights.FullControl Or ObjFSRIntegerAllow And FileSystemRights.ReadAndExecute = FileSystemRights.ReadAndExecute Or ObjFSRIntegerAllow And FileSystemRights.Write = FileSystemRights.Write Or ObjFSRIntegerAllow And FileSystemRights.Delete = FileSystemRights.Delete Or ObjFSRIntegerAllow And 0) Then
                        ' InheritanceFlags.None is the scope a file entry carries. Rules built
                        ' with container flags would not match the file's entries for removal.
                        objFSAccessAllowRule = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), ObjFSRIntegerAllow, InheritanceFlags.None, PropagationFlags.None, AccessControlType.Allow)
                        _fileSecurity.RemoveAccessRule(objFSAccessAllowRule)
                        _fileInfo.SetAccessControl(_fileSecurity)
                    End If
                End If
            Next
            If IslocalDrive = False Then
                ApplyInheritanceToPath(strSharedFolder, _inheritanceEnabled)
            End If
        Catch objException As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "RemoveBasicEmptyAllowRightsAccountforFile", "DataCom-Permission Manager")

        End Try
    End Sub

    ''' <summary>
    ''' Removes the selected deny entries from a directory's DACL. It follows the same steps as the
    ''' allow version, but filters on AccessType 1 and builds Deny rules.
    ''' </summary>
    Private Sub RemoveBasicDenyRightsForDirectory(ByVal strSharedFolder As String)
        Dim ObjFSRIntegerDeny As FileSystemRights = CType(0, FileSystemRights)
        Dim selectedPosition As Integer
        Dim objFSAccessDenyRule As FileSystemAccessRule
        Try
            _directoryInfo = New DirectoryInfo(strSharedFolder)
            _directorySecurity = Directory.GetAccessControl(strSharedFolder, AccessControlSections.Access)

            If _directorySecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If

            SetStausTextnew(strSharedFolder, SelectedAccountname, "Updating deny permissions for the selected account...", "")

            _accountSid = SelectedAccountSid.ToString()
            ' Chk Index Pos
            For selectedPosition = 0 To lstSelectedIndex.Count - 1
                ' AccessType 1 marks deny entries. Allow entries in the selection are skipped
                ' here.
                If shareEnum.Shares(lstSelectedIndex.Item(selectedPosition)).AccessType = 1 Then
                    ObjFSRIntegerDeny = shareEnum.Shares(lstSelectedIndex.Item(selectedPosition)).Permissions
                    If (ObjFSRIntegerDeny And FileSystemRights.FullControl = FileSystemRights.FullControl Or ObjFSRIntegerDeny And FileSystemRights.ReadAndExecute = FileSystemRights.ReadAndExecute Or ObjFSRIntegerDeny And FileSystemRights.Write = FileSystemRights.Write Or ObjFSRIntegerDeny And FileSystemRights.Delete = FileSystemRights.Delete Or ObjFSRIntegerDeny And 0) Then
                        ' The rule uses the directory scope ContainerInherit Or ObjectInherit with
                        ' PropagationFlags.None. Only deny entries for this SID with matching
                        ' flags have these rights removed.
                        objFSAccessDenyRule = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), ObjFSRIntegerDeny, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Deny)
                        _directorySecurity.RemoveAccessRule(objFSAccessDenyRule)
                        _directoryInfo.SetAccessControl(_directorySecurity)
                    End If
                End If
            Next
            If IslocalDrive = False Then
                ApplyInheritanceToPath(strSharedFolder, _inheritanceEnabled)
            End If
        Catch objException As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "RemoveBasicEmptyDenyRightsAccountforDir", "DataCom-Permission Manager")
        End Try
    End Sub

    ''' <summary>
    ''' File counterpart of the deny removal. It reads the FileSecurity once and writes it back
    ''' after each qualifying selected deny entry.
    ''' </summary>
    Private Sub RemoveBasicDenyRightsForFile(ByVal strSharedFolder As String)
        Dim ObjFSRIntegerDeny As FileSystemRights = CType(0, FileSystemRights)
        Dim selectedPosition As Integer
        Dim objFSAccessDenyRule As FileSystemAccessRule
        Try
            _fileInfo = New FileInfo(strSharedFolder)
            _fileSecurity = File.GetAccessControl(strSharedFolder, AccessControlSections.Access)

            If _fileSecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If

            SetStausTextnew(strSharedFolder, SelectedAccountname, "Updating deny permissions for the selected account...", "")
            _accountSid = SelectedAccountSid.ToString()
            For selectedPosition = 0 To lstSelectedIndex.Count - 1
                If shareEnum.Shares(lstSelectedIndex.Item(selectedPosition)).AccessType = 1 Then
                    ObjFSRIntegerDeny = shareEnum.Shares(lstSelectedIndex.Item(selectedPosition)).Permissions
                    If (ObjFSRIntegerDeny And FileSystemRights.FullControl = FileSystemRights.FullControl Or ObjFSRIntegerDeny And FileSystemRights.ReadAndExecute = FileSystemRights.ReadAndExecute Or ObjFSRIntegerDeny And FileSystemRights.Write = FileSystemRights.Write Or ObjFSRIntegerDeny And FileSystemRights.Delete = FileSystemRights.Delete Or ObjFSRIntegerDeny And 0) Then
                        ' A file rule carries InheritanceFlags.None, which matches how
                        ' non-container entries are stored.
                        objFSAccessDenyRule = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), ObjFSRIntegerDeny, InheritanceFlags.None, PropagationFlags.None, AccessControlType.Deny)
                        _fileSecurity.RemoveAccessRule(objFSAccessDenyRule)
                        _fileInfo.SetAccessControl(_fileSecurity)
                    End If
                End If
            Next
            If IslocalDrive = False Then
                ApplyInheritanceToPath(strSharedFolder, _inheritanceEnabled)
            End If
        Catch objException As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "RemoveBasicEmptyDenyRightsAccountforFile", "DataCom-Permission Manager")

        End Try
    End Sub

#End Region

#End Region

#Region "Allow"

    ''' <summary>
    ''' Entry point for applying the basic allow permissions to SharedFolder. It dispatches to the
    ''' directory or file update routine, and a missing path is recorded the same way as in the
    ''' removal entry point.
    ''' </summary>
    Public Sub UpdateBasicAllowpermissiononAccount()
        Try
            SetStausTextnew(SharedFolder, "", "Updating allow permissions for the selected account...", "")

            If IO.Directory.Exists(SharedFolder) Then
                UpdateBasicAllowPermissionForDir(SharedFolder)
            ElseIf IO.File.Exists(SharedFolder) Then
                UpdateBasicAllowPermissionForFile(SharedFolder)
            Else
                IsErrorFreeStatus = False
                If ErrorDescription.Contains(SharedFolder & " not found") = False Then ErrorDescription.Add(SharedFolder & " not found")
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, SharedFolder & " not found", "UpdateBasicAllowpermissiononAccount", "DataCom-Permission Manager")
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "UpdateBasicAllowpermissiononAccount", "DataCom-Permission Manager")
        End Try
    End Sub

#End Region

#Region "Deny"

    ''' <summary>
    ''' Entry point for applying the basic deny permissions to SharedFolder, using the same
    ''' directory-then-file dispatch and the same not-found handling.
    ''' </summary>
    Public Sub UpdateBasicDenypermissiononAccount()
        Try
            SetStausTextnew(SharedFolder, "", "Updating deny permissions for the selected account...", "")

            If IO.Directory.Exists(SharedFolder) Then
                UpdateBasicDenyPermissionForDir(SharedFolder)
            ElseIf IO.File.Exists(SharedFolder) Then
                UpdateBasicDenyPermissionForFile(SharedFolder)
            Else
                IsErrorFreeStatus = False
                If ErrorDescription.Contains(SharedFolder & " not found") = False Then ErrorDescription.Add(SharedFolder & " not found")
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, SharedFolder & " not found", "UpdateBasicDenypermissiononAccount", "DataCom-Permission Manager")
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "UpdateBasicDenypermissiononAccount", "DataCom-Permission Manager")
        End Try
    End Sub

#End Region

#Region "Maintain Special Allow"


    ''' <summary>
    ''' Re-adds the selected account's special allow entries after a basic update. Unlike the other
    ''' entry points, it sets no status text before dispatching.
    ''' </summary>
    Public Sub PersistSpecialAllowpermissions()
        Try

            If IO.Directory.Exists(SharedFolder) Then
                PersistSpecialAllowForDirectory(SharedFolder)
            ElseIf IO.File.Exists(SharedFolder) Then
                PersistSpecialAllowForFile(SharedFolder)
            Else
                IsErrorFreeStatus = False
                If ErrorDescription.Contains(SharedFolder & " not found") = False Then ErrorDescription.Add(SharedFolder & " not found")
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, SharedFolder & " not found", "PersistSpecialAllowpermissions", "DataCom-Permission Manager")
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "PersistSpecialAllowpermissions", "DataCom-Permission Manager")
        End Try
    End Sub

#End Region

#Region "Maintain Special Deny"


    ''' <summary>
    ''' Deny counterpart of PersistSpecialAllowpermissions. It has no Try block, so an exception
    ''' from the status update or the existence checks goes to the caller. Failures inside the
    ''' directory helper are caught there.
    ''' </summary>
    Public Sub PersistSpecialDenypermissions()
        SetStausTextnew(SharedFolder, "", "Updating deny permissions for the selected account...", "")
        If IO.Directory.Exists(SharedFolder) Then
            PersistSpecialDenyForDirectory(SharedFolder)
        ElseIf IO.File.Exists(SharedFolder) Then
            PersistSpecialDenyPermissionForFile(SharedFolder)
        Else
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(SharedFolder & " not found") = False Then ErrorDescription.Add(SharedFolder & " not found")
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, SharedFolder & " not found", "PersistSpecialDenypermissions", "DataCom-Permission Manager")
        End If
    End Sub

#Region "Helper Methods"

    ''' <summary>
    ''' Re-adds selected explicit allow entries to a directory, using each entry's own rights,
    ''' inheritance flags and propagation flags. The ACL is re-read from disk for every entry that
    ''' qualifies, so each addition starts from the state written by the previous one.
    ''' </summary>
    Private Sub PersistSpecialAllowForDirectory(ByVal strSharedFolder As String)

        Dim shareIndex As Integer = 0
        Dim idx As Integer
        Dim objFSAccessAllowRule, objFSAccessAllowRule1 As FileSystemAccessRule
        Try

            For idx = 0 To lstSelectedIndex.Count - 1
                shareIndex = lstSelectedIndex.Item(idx)
                ' Only explicit allow entries are re-added. Inherited entries come from the parent
                ' and are left alone.
                If shareEnum.Shares(shareIndex).AccessType = 0 And shareEnum.Shares(shareIndex).Isinherited = False Then
                    ' Inheritance flag 3 is ContainerInherit Or ObjectInherit, and propagation 0
                    ' is None. An entry with any other scope, for example flag 1 (subfolders
                    ' only), goes through this branch and is re-added unless its rights equal one
                    ' of the three excluded values.
                    If shareEnum.Shares(shareIndex).inheritanceflag <> &H3 Or shareEnum.Shares(shareIndex).Propagationflag <> &H0 Then
                        _directoryInfo = New DirectoryInfo(strSharedFolder)
                        _directorySecurity = Directory.GetAccessControl(strSharedFolder, AccessControlSections.Access)

                        If _directorySecurity.AreAccessRulesProtected Then
                            _inheritanceEnabled = False
                        Else
                            _inheritanceEnabled = True
                        End If

                        _accountSid = SelectedAccountSid.ToString()

                        ' Entries whose rights equal exactly one of these three raw values are
                        ' never re-added. Any other value passes this check.
                        If shareEnum.Shares(shareIndex).Permissions <> CType(&H10000000, FileSystemRights) And _
                         shareEnum.Shares(shareIndex).Permissions <> CType(&HE0010000, FileSystemRights) And _
                         shareEnum.Shares(shareIndex).Permissions <> CType(&HA0000000, FileSystemRights) Then


                            ' The entry's stored flags are passed through unchanged, so the
                            ' re-added rule keeps the scope the entry had.
                            objFSAccessAllowRule = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), shareEnum.Shares(shareIndex).Permissions, shareEnum.Shares(shareIndex).inheritanceflag, shareEnum.Shares(shareIndex).Propagationflag, AccessControlType.Allow)
                            ' AddAccessRule merges the rights into an existing allow entry for the
                            ' same SID and flags, or adds a new entry if there is none.
                            _directorySecurity.AddAccessRule(objFSAccessAllowRule)
                            _directoryInfo.SetAccessControl(_directorySecurity)
                            If IslocalDrive = False Then
                                ApplyInheritanceToPath(strSharedFolder, _inheritanceEnabled)
                            End If
                        End If
                    Else
                        ' For entries with the standard folder scope, the three raw values are
                        ' excluded first, and then the basic-rights test below decides.
                        If shareEnum.Shares(shareIndex).Permissions <> CType(&H10000000, FileSystemRights) And _
                        shareEnum.Shares(shareIndex).Permissions <> CType(&HE0010000, FileSystemRights) And _
                        shareEnum.Shares(shareIndex).Permissions <> CType(&HA0000000, FileSystemRights) Then
                            ' The entry is re-added only if its rights do not fully contain
                            ' FullControl, ReadAndExecute, Write or Delete. For example, rights
                            ' 0x301BF And ReadAndExecute (0x200A9) gives 0x200A9, so the entry is
                            ' skipped. Rights 0x81 fully contain none of the four, so it is
                            ' re-added.
                            If Not ((shareEnum.Shares(shareIndex).Permissions And FileSystemRights.FullControl) = FileSystemRights.FullControl Or (shareEnum.Shares(shareIndex).Permissions And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute Or (shareEnum.Shares(shareIndex).Permissions And FileSystemRights.Write) = FileSystemRights.Write Or (shareEnum.Shares(shareIndex).Permissions And FileSystemRights.Delete) = FileSystemRights.Delete Or (shareEnum.Shares(shareIndex).Permissions And 0) <> 0) Then
                                _directoryInfo = New DirectoryInfo(strSharedFolder)
                                _directorySecurity = Directory.GetAccessControl(strSharedFolder, AccessControlSections.Access)

                                If _directorySecurity.AreAccessRulesProtected Then
                                    _inheritanceEnabled = False
                                Else
                                    _inheritanceEnabled = True
                                End If

                                _accountSid = SelectedAccountSid.ToString()
                                objFSAccessAllowRule1 = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), shareEnum.Shares(shareIndex).Permissions, shareEnum.Shares(shareIndex).inheritanceflag, shareEnum.Shares(shareIndex).Propagationflag, AccessControlType.Allow)
                                _directorySecurity.AddAccessRule(objFSAccessAllowRule1)
                                _directoryInfo.SetAccessControl(_directorySecurity)
                                If IslocalDrive = False Then
                                    ApplyInheritanceToPath(strSharedFolder, _inheritanceEnabled)
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Catch objException As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "PersistSpecialAllowpermissionsforDir", "DataCom-Permission Manager")
        End Try
    End Sub

    ''' <summary>
    ''' Deny counterpart for directories. It re-adds selected explicit deny entries, and the scope
    ''' decides which checks run first.
    ''' </summary>
    Private Sub PersistSpecialDenyForDirectory(ByVal strSharedFolder As String)
        Dim shareIndex As Integer = 0
        Dim idx As Integer
        Dim objFSAccessDenyRule, objFSAccessDenyRule1 As FileSystemAccessRule
        Try
            For idx = 0 To lstSelectedIndex.Count - 1
                shareIndex = lstSelectedIndex.Item(idx)
                ' AccessType 1 limits this to deny entries, and inherited deny entries are
                ' skipped.
                If shareEnum.Shares(shareIndex).AccessType = 1 And shareEnum.Shares(shareIndex).Isinherited = False Then
                    ' For a non-standard scope, only the three raw values are excluded. Any other
                    ' deny entry with such a scope is re-added as is.
                    If shareEnum.Shares(shareIndex).inheritanceflag <> &H3 Or shareEnum.Shares(shareIndex).Propagationflag <> &H0 Then
                        If shareEnum.Shares(shareIndex).Permissions <> CType(&H10000000, FileSystemRights) And _
                        shareEnum.Shares(shareIndex).Permissions <> CType(&HE0010000, FileSystemRights) And _
                        shareEnum.Shares(shareIndex).Permissions <> CType(&HA0000000, FileSystemRights) Then
                            _directoryInfo = New DirectoryInfo(strSharedFolder)
                            _directorySecurity = Directory.GetAccessControl(strSharedFolder, AccessControlSections.Access)

                            If _directorySecurity.AreAccessRulesProtected Then
                                _inheritanceEnabled = False
                            Else
                                _inheritanceEnabled = True
                            End If

                            _accountSid = SelectedAccountSid.ToString()
                            objFSAccessDenyRule = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), shareEnum.Shares(shareIndex).Permissions, shareEnum.Shares(shareIndex).inheritanceflag, shareEnum.Shares(shareIndex).Propagationflag, AccessControlType.Deny)
                            _directorySecurity.AddAccessRule(objFSAccessDenyRule)
                            _directoryInfo.SetAccessControl(_directorySecurity)
                            If IslocalDrive = False Then
                                ApplyInheritanceToPath(strSharedFolder, _inheritanceEnabled)
                            End If
                        End If
                    Else
                        ' For the standard scope (3/0), the basic-rights test runs before the ACL
                        ' is read. An entry that fully contains FullControl, ReadAndExecute, Write
                        ' or Delete is skipped without touching the disk.
                        If Not ((shareEnum.Shares(shareIndex).Permissions And FileSystemRights.FullControl) = FileSystemRights.FullControl Or (shareEnum.Shares(shareIndex).Permissions And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute Or (shareEnum.Shares(shareIndex).Permissions And FileSystemRights.Write) = FileSystemRights.Write Or (shareEnum.Shares(shareIndex).Permissions And FileSystemRights.Delete) = FileSystemRights.Delete Or (shareEnum.Shares(shareIndex).Permissions And 0) <> 0) Then
                            _directoryInfo = New DirectoryInfo(strSharedFolder)
                            _directorySecurity = Directory.GetAccessControl(strSharedFolder, AccessControlSections.Access)

                            If _directorySecurity.AreAccessRulesProtected Then
                                _inheritanceEnabled = False
                            Else
                                _inheritanceEnabled = True
                            End If

                            _accountSid = SelectedAccountSid.ToString()

                            ' Here the raw-value exclusion comes after the ACL read. An excluded
                            ' entry causes a read but no write.
                            If shareEnum.Shares(shareIndex).Permissions <> CType(&H10000000, FileSystemRights) And _
                            shareEnum.Shares(shareIndex).Permissions <> CType(&HE0010000, FileSystemRights) And _
                            shareEnum.Shares(shareIndex).Permissions <> CType(&HA0000000, FileSystemRights) Then
                                ' The Deny rule reuses the entry's stored rights and flags.
                                ' AddAccessRule merges it into a matching deny entry for this SID
                                ' if one exists.
                                objFSAccessDenyRule1 = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), shareEnum.Shares(shareIndex).Permissions, shareEnum.Shares(shareIndex).inheritanceflag, shareEnum.Shares(shareIndex).Propagationflag, AccessControlType.Deny)
                                _directorySecurity.AddAccessRule(objFSAccessDenyRule1)
                                _directoryInfo.SetAccessControl(_directorySecurity)
                                If IslocalDrive = False Then
                                    ApplyInheritanceToPath(strSharedFolder, _inheritanceEnabled)
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Catch objException As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "PersistSpecialDenypermissionsforDir")
        End Try
    End Sub

    ''' <summary>
    ''' Re-adds selected explicit allow entries to a single file. There is no scope branch: each
    ''' entry must pass both the raw-value exclusion and the basic-rights test before the file's ACL
    ''' is read and the rule is added.
    ''' </summary>
    Private Sub PersistSpecialAllowForFile(ByVal strSharedFolder As String)
        Dim shareIndex As Integer = 0
        Dim idx As Integer
        Dim objFSAccessAllowRule As FileSystemAccessRule

        Try
            For idx = 0 To lstSelectedIndex.Count - 1
                shareIndex = lstSelectedIndex.Item(idx)
                ' Only non-inherited allow entries are considered. Deny entries are not handled by
                ' this routine.
                If shareEnum.Shares(shareIndex).AccessType = 0 And shareEnum.Shares(shareIndex).Isinherited = False Then
                    If shareEnum.Shares(shareIndex).Permissions <> CType(&H10000000, FileSystemRights) And _
                        shareEnum.Shares(shareIndex).Permissions <> CType(&HE0010000, FileSystemRights) And _
                        shareEnum.Shares(shareIndex).Permissions <> CType(&HA0000000, FileSystemRights) Then

                        ' As in the directory routine, an entry is skipped if its rights fully
                        ' contain FullControl, ReadAndExecute, Write or Delete. For example, 0x116
                        ' And Write (0x116) equals Write, so that entry is not re-added.
                        If Not ((shareEnum.Shares(shareIndex).Permissions And FileSystemRights.FullControl) = FileSystemRights.FullControl Or (shareEnum.Shares(shareIndex).Permissions And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute Or (shareEnum.Shares(shareIndex).Permissions And FileSystemRights.Write) = FileSystemRights.Write Or (shareEnum.Shares(shareIndex).Permissions And FileSystemRights.Delete) = FileSystemRights.Delete Or (shareEnum.Shares(shareIndex).Permissions And 0) <> 0) Then
                            _fileInfo = New FileInfo(strSharedFolder)
                            _fileSecurity = File.GetAccessControl(strSharedFolder, AccessControlSections.Access)

                            If _fileSecurity.AreAccessRulesProtected Then
                                _inheritanceEnabled = False
                            Else
                                _inheritanceEnabled = True
                            End If

                            _accountSid = SelectedAccountSid.ToString()
                            ' The entry's own inheritance and propagation flags are passed to the
                            ' file rule unchanged. This differs from the removal helpers, which
                            ' always use None for files.
                            objFSAccessAllowRule = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), shareEnum.Shares(shareIndex).Permissions, shareEnum.Shares(shareIndex).inheritanceflag, shareEnum.Shares(shareIndex).Propagationflag, AccessControlType.Allow)
                            _fileSecurity.AddAccessRule(objFSAccessAllowRule)
                            _fileInfo.SetAccessControl(_fileSecurity)
                            If IslocalDrive = False Then
                                ApplyInheritanceToPath(strSharedFolder, _inheritanceEnabled)
                            End If
                        End If
                    End If
                End If
            Next
        Catch objException As Exception
            ' An exception on one entry stops the loop, but additions already written to the file
            ' are kept.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "PersistSpecialAllowpermissionsforFile")
        End Try
    End Sub

#End Region

#End Region

End Class
