' Saves the revoke-permission wizard's current selections as a named search and gathers the
' permissions checked in the permission tree. SaveSearch picks a search name and stores the
' account and host choices for each selected enumeration mode. It then writes folders, ACE types,
' permissions, options, report details and the chosen domain controllers and workstations under
' that name, using the MDB or SQL target set by the back-end option. Before the permissions are
' written it calls CollectSelectedPermissions, which clears the shared ApplyPermissionList and
' walks the tree depth-first, passing each checked node to ApplySelectedPermisisonstoAccessList.
' That method skips a permission when a broader one is already listed, so the result depends on
' the order in which nodes are visited.
Imports System.IO
Imports System.Security.AccessControl
Imports Microsoft.Win32
Imports Pelvera.Common.Utilities
Imports Microsoft.VisualBasic.PowerPacks
Imports Pelvera.Win.SystemManager
Imports VB = Microsoft.VisualBasic
Imports Pelvera.Win.Wizards
Imports FennodexLicence
Imports Pelvera.DAC.Utilities
Imports Pelvera.Common
Imports Pelvera.Common.WinApplication
Imports Pelvera.Win.NTFSManager
Imports Pelvera.Win.ActiveDirectoryManager
Imports System.ComponentModel
Imports Pelvera.Win.ProgressTracker
Imports System.Collections.Concurrent
Imports ReportScheduling


Namespace NTFSMANAGER
Partial Public Class frmRevokePermissionWizard
    Inherits System.Windows.Forms.Form

#Region "Private Variables"
#End Region

    ''' <summary>
    ''' strSearchReportName is both input and output: a name passed in is used as the search key,
    ''' and on a finished save the name actually used is written back, so a caller that passed
    ''' Nothing gets the placeholder name.
    ''' </summary>
    Public Sub SaveSearch(blnProceedDataCollection As Boolean, Optional ByRef strSearchReportName As String = Nothing)
        Dim mnCurrentMenuID As Short
        Dim intProfileType As NTFSManagerCommon.ScanProfileTypeEnum
        Dim strFromDateSch As String = ""
        Dim strToDateSch As String = ""
        Dim strSearchName As String = ""
        Dim strADDs As String = String.Empty
        Dim strAllAccounts As String = String.Empty

        Try

            ' The ID is set to 255 here, inside 201..299, so the prompt can appear. Answering No
            ' abandons the whole save before anything is written.
            mnCurrentMenuID = 255
            If (mnCurrentMenuID > 200 And mnCurrentMenuID < 300) Then
                ' The memory prompt appears only while the OK button reads "&Generate", is
                ' enabled, and the include-parent-permission-files flag is set; DefaultButton2
                ' makes No the default answer.
                If cmdOK.Text = "&Generate" And cmdOK.Enabled = True Then
                    If _includeFilesWithParentPermissions Then
                        Dim response As Short
                        response = VB.MsgBox("You have chosen to include files that have the same permissions as that of the parent folder for viewing. This may consume significantly high memory resources depending on the number of files processed." & vbCrLf & vbCrLf & "Do you wish to proceed?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "NTFS Security Manager")
                        If response = MsgBoxResult.No Then Return
                        ' After a Yes the flag is cleared, so it stays false for the rest of this
                        ' save and a later call does not ask again.
                        _includeFilesWithParentPermissions = False
                    End If
                End If
            End If

            If blnProceedDataCollection = False Then

            End If
            mnCurrentMenuID = 255


            LockWindowUpdate(Me.Handle.ToInt32)
            LockWindowUpdate(0)

            'Set parameter to worry about several reports by giving proper REPORT ID.
            mnCurrentMenuID = 255
            ' With the ID fixed at 255, this test and the "> 220" test below both hold, so the
            ' save block runs on every call that gets past the prompt.
            If (mnCurrentMenuID > 200 And mnCurrentMenuID < 300) Then
                If mnCurrentMenuID > 220 Then
                    strSearchName = strSearchReportName
                    ' Every record below is keyed by strSearchName, so an empty or Nothing name
                    ' still yields one consistent key, the placeholder.
                    If String.IsNullOrEmpty(strSearchName) Then
                        strSearchName = "<New search(unsaved)>"
                    End If
                    strADDs = SearchTextBox.Text.Trim

                    If SelectedUserEnumMode.Keys.Count > 0 Then

                        ' Each key is a UserEnumMode value and its dictionary value is a profile
                        ' name, group name or accounts string, depending on the key. Keys other
                        ' than the three tested here are skipped.
                        For Each item As Integer In SelectedUserEnumMode.Keys

                            If item = UserEnumMode.UserGroupProfile Or item = UserEnumMode.ComputerProfile Then
                                If item = UserEnumMode.ComputerProfile Then
                                    Dim strProfileName As String = String.Empty

                                    SelectedUserEnumMode.TryGetValue(item, strProfileName)

                                    ' A profile whose type can't be read ends the whole save here.
                                    ' Records already written for earlier keys stay, and
                                    ' _isValidated and strSearchReportName are left unchanged.
                                    If GetScanProfileType(strProfileName, intProfileType) = False Then
                                        VB.MsgBox("Unable to retrive profile type for " & Quotes(strProfileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                        Exit Sub
                                    End If

                                    Dim Domains As New List(Of String)
                                    Dim Computers As Object = Nothing
                                    Dim arrDisplayDomains As Object = Nothing
                                    Dim arrDisplayComputers As Object = Nothing
                                    Dim arrComputerDisplayNames As Object = Nothing
                                    If GetDomainListForScanProfile(strProfileName, arrDisplayDomains, arrDisplayComputers) = True Then
                                        If IsNothing(arrDisplayDomains) = False Then
                                            ' UBound works late-bound on the Object arrays. Each
                                            ' host entry is "D" + domain + "\" + computer, so
                                            ' domain "X" and computer "PC1" give "DX\PC1". The
                                            ' Contains check keeps a computer listed under the
                                            ' same domain twice from being added again.
                                            For d As Integer = 0 To UBound(arrDisplayDomains)

                                                If GetComputerListForScanProfile(strProfileName, arrDisplayDomains(d), Computers, arrComputerDisplayNames) = True Then

                                                    If IsNothing(Computers) = False Then
                                                        For c As Integer = 0 To UBound(Computers)
                                                            If Domains.Contains("D" & arrDisplayDomains(d) & "\" & Computers(c)) = False Then
                                                                Domains.Add("D" & arrDisplayDomains(d) & "\" & Computers(c))
                                                            End If
                                                        Next
                                                    End If
                                                End If

                                            Next
                                        End If
                                    End If

                                    ' Hosts are written only when at least one domain/computer
                                    ' pair was found; a profile with no domains or computers adds
                                    ' nothing here.
                                    If Domains.Count > 0 Then
                                        AddHostsForScanProfile("Reports-Enumeration-UserGroups", Domains, strSearchName, 1, strProfileName)
                                    End If
                                End If

                                If item = UserEnumMode.UserGroupProfile Then
                                    Dim strGrpName As String = String.Empty
                                    SelectedUserEnumMode.TryGetValue(item, strGrpName)
                                    AddAccountProfileToDBUserEnumeration(strSearchName, "Reports-Enumeration-UserGroups", strGrpName)
                                End If
                                ' The selected accounts are saved once for each profile key
                                ' processed, so having both a group profile and a computer profile
                                ' selected runs this save twice. A back end that is neither MDB
                                ' nor SQL skips the account save.
                                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                    SaveAccountsListForScanProfileRevoke(lvwSelectedAccounts, strSearchName, REPORT_ID, GObj_DataHandler.DbName("Permission Manager"))

                                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                                    SaveAccountsListForScanProfileSQLRevoke(lvwSelectedAccounts, strSearchName, REPORT_ID, "NTFSSecurityManager-" + My.Computer.Name)
                                End If

                            ElseIf item = UserEnumMode.Server Then

                                Dim strAccounts As String = String.Empty
                                SelectedUserEnumMode.TryGetValue(item, strAccounts)
                                ' In the Server mode the same dictionary value goes both to the
                                ' interactive server list and, below, to the account save as its
                                ' accounts string.
                                AddServersForPermissionsReportsInteractive(strAccounts, "Reports-Enumeration-UserGroups", strSearchName, 0, "")
                                ValidateProfileAndStoreServers(strSearchName)

                                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                    SaveAccountsListForRevoke(lvwSelectedAccounts, strSearchName, REPORT_ID, strAccounts, GObj_DataHandler.DbName("Permission Manager"))
                                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                                    SaveAccountsListSQLforRevoke(lvwSelectedAccounts, strSearchName, REPORT_ID, strAccounts, "NTFSSecurityManager-" + My.Computer.Name)
                                End If

                            End If

                        Next
                    Else
                        ' With no enumeration mode selected, the accounts are saved with an empty
                        ' accounts string.
                        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            SaveAccountsListForRevoke(lvwSelectedAccounts, strSearchName, REPORT_ID, "", GObj_DataHandler.DbName("Permission Manager"))
                        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                            SaveAccountsListSQLforRevoke(lvwSelectedAccounts, strSearchName, REPORT_ID, "", "NTFSSecurityManager-" + My.Computer.Name)
                        End If
                    End If

                    ' Or does not short-circuit, so ReplaceRadio is read even when RevokeMode is
                    ' 0. Either condition adds the all-account save on top of the account saves
                    ' above.
                    If RevokeMode = 0 Or ReplaceRadio.Checked Then
                        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            SaveAccountsListForRevokeAllAccount(lvwSelectedAccounts, strSearchName, REPORT_ID, GObj_DataHandler.DbName("Permission Manager"))
                        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                            SaveAccountsListforRevokeAllAccountSql(lvwSelectedAccounts, strSearchName, REPORT_ID, "NTFSSecurityManager-" + My.Computer.Name)
                        End If

                    End If


                    ' IIf evaluates both branches, so DbName and SingleSQLDbName are both called
                    ' whatever the back end; only the matching result is passed. The last two
                    ' arguments report whether subfolders and files are included.
                    SaveRevokeSharedFolders(lvwFolders, REPORT_ID, strSearchName, SelectedServers, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Permission Manager"), GObj_DataHandler.SingleSQLDbName("Permission Manager")), GObj_DataHandler.GetTableResName("Permission Manager"), Me.ApplySubdirsCheckBox.CheckState = CheckState.Checked, Me.FilesCheckBox2.CheckState = CheckState.Checked)
                    SaveRevokeSelectedAceTypes(strSearchName, GetSelectedAceType())
                    ' CollectSelectedPermissions runs right before the permission save, so
                    ' ApplyPermissionList reflects the tree's current checks at that moment and
                    ' not an earlier run.
                    CollectSelectedPermissions()
                    SaveRevokeSelectedPermissions(strSearchName)
                    SaveRevokeOptions(strSearchName, (ApplyToFilesRadio.Checked), (ApplyToFolderRadio.Checked), (ReplaceRadio.Checked), (InheritRadio.Checked), (ApplyToSubfoldersRadio.Checked), (ApplyToAllRadio.Checked), ReplaceCheckBox.CheckState = CheckState.Checked)
                    ' strAllAccounts is "Y" when the selected-accounts list is empty and "N" when
                    ' it holds any item.
                    If lvwSelectedAccounts.Items.Count > 0 Then
                        strAllAccounts = "N"
                    Else
                        strAllAccounts = "Y"
                    End If
                    ' The "--Select a Profile--" placeholder in either combo box leaves the
                    ' matching value as an empty string, not the placeholder text.
                    If AccountComboBox.Text <> "--Select a Profile--" Then
                        strFromDateSch = AccountComboBox.Text
                    End If
                    If PermissionComboBox.Text <> "--Select a Profile--" Then
                        strToDateSch = PermissionComboBox.Text
                    End If
                    SaveReportDetails(strSearchName, strADDs, strAllAccounts, strFromDateSch, strToDateSch, IsUser, IsLocalGroup, IsGlobalGroup)

                    ' Each selected domain controller is saved with its key and full name and
                    ' empty workstation fields. Each workstation below is saved the other way
                    ' round. Empty dictionaries save nothing.
                    For Each item1 As String In SelectedDC.Keys
                        Dim strDCFullName As String = String.Empty

                        SelectedDC.TryGetValue(item1, strDCFullName)
                        SaveSelectedServerForAccountEnumerationforRevoke(strSearchName, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Permission Manager"), GObj_DataHandler.SingleSQLDbName("Permission Manager")), GObj_DataHandler.GetTableResName("Permission Manager"), item1, strDCFullName, DCOption, "", "")
                    Next
                    For Each item2 As String In SelectedWk.Keys
                        Dim strMachineName As String = String.Empty
                        SelectedWk.TryGetValue(item2, strMachineName)
                        SaveSelectedServerForAccountEnumerationforRevoke(strSearchName, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Permission Manager"), GObj_DataHandler.SingleSQLDbName("Permission Manager")), GObj_DataHandler.GetTableResName("Permission Manager"), "", "", DCOption, item2, strMachineName)
                    Next

                    ' Both host updates use _currentStatus together with the final search name, so
                    ' they run only after the name is settled.
                    UpdateRevokeHostsTaskName(_currentStatus, strSearchName)
                    UpdateRevokeReportHostSettings(_currentStatus, strSearchName)
                    strSearchReportName = strSearchName


                    ' The folder-permissions report is prepared only when the caller passes False;
                    ' with True the save ends after the name is written back.
                    If blnProceedDataCollection = False Then
                        Call PrepareFolderPermissionsReport(REPORT_ID, lvwFolders, TreeViewPermissions, strSearchName)
                    End If


                End If
                ' The validation flag is reset after each pass through the save block, so the
                ' wizard has to validate again before the next save.
                _isValidated = False
            End If

        Catch ex As Exception
            ' Errors are logged and not rethrown. IsDialogCancelled is set, so a caller that
            ' closes the form next does not take the save that stopped partway as done, and
            ' strSearchReportName may not have been assigned.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SaveSearch")
            _managerSelectionInfo.IsDialogCancelled = True
        End Try

    End Sub
    ''' <summary>
    ''' The function name is the result variable. Both boxes checked gives ["Both"], one checked
    ''' gives that box's caption text, and neither gives an empty list, so the result never has more
    ''' than one item.
    ''' </summary>
    Public Function GetSelectedAceType() As List(Of String)
        GetSelectedAceType = New List(Of String)
        Try

            If InheritCheckBox.Checked And DenyCheckBox.Checked Then
                GetSelectedAceType.Add("Both")
            ElseIf InheritCheckBox.Checked Then
                GetSelectedAceType.Add(InheritCheckBox.Text)
            ElseIf DenyCheckBox.Checked Then
                GetSelectedAceType.Add(DenyCheckBox.Text)
            End If

        Catch ex As Exception
            ' On an exception the partly built list, which may be empty, is still returned after
            ' logging.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "GetSelectedAceType")
        End Try
    End Function
    Public Sub CollectSelectedPermissions()

        Try
            ' Clearing first means each call rebuilds the list from the tree alone, with no
            ' entries kept from a previous save.
            ApplyPermissionList.Clear()
            ' Root nodes are handled before their children (depth-first pre-order), and that visit
            ' order decides which permissions survive the skipping rules.
            For Each tnCurrentNode As TreeNode In TreeViewPermissions.Nodes
                'for level 1 childs
                If tnCurrentNode.Checked Then
                    ApplySelectedPermisisonstoAccessList(tnCurrentNode)
                End If
                ' Descendants are searched whether or not the root is checked, so a checked child
                ' under an unchecked parent is still collected.
                SearchSubPermissionnodes(tnCurrentNode)
            Next
        Catch ex As Exception
            ' If an exception is logged here, ApplyPermissionList keeps whatever was added before
            ' it occurred.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "CollectSelectedPermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Recursion goes as deep as the tree; ByRef has no effect here because the node reference is
    ''' never reassigned.
    ''' </summary>
    Public Sub SearchSubPermissionnodes(ByRef PresentNode As TreeNode)
        If PresentNode.Nodes.Count > 0 Then

            For Each childnode As TreeNode In PresentNode.Nodes
                'also avaliable then call the same method recursively
                If childnode.Checked Then
                    ApplySelectedPermisisonstoAccessList(childnode)
                End If
                SearchSubPermissionnodes(childnode)
            Next
        End If

    End Sub
    Public Sub ApplySelectedPermisisonstoAccessList(ByVal CurrentNode As TreeNode)
        Dim strPermission As String
        Dim blnPermisionChecked As Boolean = True
        strPermission = CurrentNode.Text

        ' blnPermisionChecked is always True, so each branch is an exact, case-sensitive match on
        ' the node text; any other text adds nothing. Full Control is always added, and nothing
        ' stops a name already listed from being added again.
        If blnPermisionChecked = (strPermission = "Full Control") Then
            ApplyPermissionList.Add(strPermission)
        ElseIf blnPermisionChecked = (strPermission = "Modify") Then
            ' A permission is skipped only if a broader one is already in the list. With Full
            ' Control visited first and Read later, the list ends as ["Full Control"]. With Read
            ' first, it ends as ["Read", "Full Control"].
            If Not ApplyPermissionList.Contains("Full Control") Then
                ApplyPermissionList.Add(strPermission)
            End If
        ElseIf blnPermisionChecked = (strPermission = "Read and Execute (List folder contents)") Then
            ' Read and Execute is held back only by Full Control or Modify.
            If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify")) Then
                ApplyPermissionList.Add("Read and Execute (List folder contents)")
            End If
        ElseIf blnPermisionChecked = (strPermission = "Read") Then
            ' Read is held back by Full Control, Modify or Read and Execute.
            If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify") Or ApplyPermissionList.Contains("Read and Execute (List folder contents)")) Then
                ApplyPermissionList.Add("Read")
            End If
        ElseIf blnPermisionChecked = (strPermission = "Write") Then
            ' Write is held back by Full Control or Modify, not by the read-side entries.
            If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify")) Then
                ApplyPermissionList.Add("Write")
            End If
        ElseIf blnPermisionChecked = (strPermission = "Traverse Folder/Execute File") Then
            ' Traverse is held back by Read and Execute and the two broader rights, but not by
            ' Read.
            If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify") Or ApplyPermissionList.Contains("Read and Execute (List folder contents)")) Then
                ApplyPermissionList.Add("Traverse Folder/Execute File")
            End If
        ElseIf blnPermisionChecked = (strPermission = "List Folder/Read Data") Then
            ' The read-data and attribute entries are held back by any of Full Control, Modify,
            ' Read and Execute, or Read.
            If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify") Or ApplyPermissionList.Contains("Read and Execute (List folder contents)") Or ApplyPermissionList.Contains("Read")) Then
                ApplyPermissionList.Add("List Folder/Read Data")
            End If
        ElseIf blnPermisionChecked = (strPermission = "Read Attributes") Then
            If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify") Or ApplyPermissionList.Contains("Read and Execute (List folder contents)") Or ApplyPermissionList.Contains("Read")) Then
                ApplyPermissionList.Add("Read Attributes")
            End If
        ElseIf blnPermisionChecked = (strPermission = "Read Extended Attributes") Then
            If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify") Or ApplyPermissionList.Contains("Read and Execute (List folder contents)") Or ApplyPermissionList.Contains("Read")) Then
                ApplyPermissionList.Add("Read Extended Attributes")
            End If
        ElseIf blnPermisionChecked = (strPermission = "Create Files/Write Data") Then
            ' The create, append and write-attribute entries are held back by Full Control, Modify
            ' or Write.
            If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify") Or ApplyPermissionList.Contains("Write")) Then
                ApplyPermissionList.Add("Create Files/Write Data")
            End If
        ElseIf blnPermisionChecked = (strPermission = "Create Folders/Append Data") Then
            If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify") Or ApplyPermissionList.Contains("Write")) Then
                ApplyPermissionList.Add("Create Folders/Append Data")
            End If
        ElseIf blnPermisionChecked = (strPermission = "Write Attributes") Then
            If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify") Or ApplyPermissionList.Contains("Write")) Then
                ApplyPermissionList.Add("Write Attributes")
            End If
        ElseIf blnPermisionChecked = (strPermission = "Write Extended Attributes") Then
            If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify") Or ApplyPermissionList.Contains("Write")) Then
                ApplyPermissionList.Add("Write Extended Attributes")
            End If
        ElseIf blnPermisionChecked = (strPermission = "Delete Subfolders and Files") Then
            ' Delete Subfolders and Files, Change Permissions and Take Ownership are held back
            ' only by Full Control, so they are added even when Modify is listed.
            If Not ApplyPermissionList.Contains("Full Control") Then
                ApplyPermissionList.Add("Delete Subfolders and Files")
            End If
        ElseIf blnPermisionChecked = (strPermission = "Delete") Then
            ' Delete is held back by Full Control or Modify.
            If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify")) Then
                ApplyPermissionList.Add("Delete")
            End If
        ElseIf blnPermisionChecked = (strPermission = "Read Permissions") Then
            ' Read Permissions uses the same four read-side conditions as Read Attributes.
            If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify") Or ApplyPermissionList.Contains("Read and Execute (List folder contents)") Or ApplyPermissionList.Contains("Read")) Then
                ApplyPermissionList.Add("Read Permissions")
            End If
        ElseIf blnPermisionChecked = (strPermission = "Change Permissions") Then
            If Not ApplyPermissionList.Contains("Full Control") Then
                ApplyPermissionList.Add("Change Permissions")
            End If
        ElseIf blnPermisionChecked = (strPermission = "Take Ownership") Then
            If Not ApplyPermissionList.Contains("Full Control") Then
                ApplyPermissionList.Add("Take Ownership")
            End If
        End If
    End Sub
End Class

End Namespace
