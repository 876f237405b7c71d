' Saves a permission-grant search built from the wizard's controls, and reads related settings
' back from the backend database. SaveSearch is the main path. It settles one search name, then
' passes the selected accounts, profiles, folders, ACE options, permissions and servers to save
' helpers under that name. Every database routine branches on ADConnectionManager.BackEndDatabase:
' the MDB option creates ADODB objects here and uses the plain helpers, while the SQL option uses
' the Ex helpers and a table-name prefix, and each closes with its matching helper. Tooltip
' helpers share HelpToolTip, which mouse-downs on the form or the account search box clear, and
' errors are logged through WriteToLog rather than raised.
Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmGrantPermissionWizard
    Inherits System.Windows.Forms.Form

#Region "Helper Functions"
    ''' <summary>
    ''' Show tool tip
    ''' </summary>
    Private Sub ShowTooltip(ByVal strMessage As String, ByRef objControl As IWin32Window, Optional ByVal strTitle As String = "", Optional ByRef IconType As ToolTipIcon = ToolTipIcon.None)

        ' Each call sets the title, icon and style again, so settings from an earlier call do not
        ' carry over. With ShowAlways set to False, the tip appears only while the form is active.
        With HelpToolTip

            .ToolTipTitle = strTitle
            .ToolTipIcon = IconType
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            ' The tip stays for 10000 milliseconds unless a mouse-down removes it first.
            .Show(strMessage, objControl, 10000)

        End With

    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The base call comes first so that MouseDown handlers attached to the form still run
        ' before the tooltips are cleared.
        MyBase.OnMouseDown(e)
        HelpToolTip.RemoveAll()
    End Sub

    Private Sub OnEnterKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _txtAccountSearch.KeyDown

        If (e.KeyValue = Keys.Enter) Then
        End If

    End Sub
    ''' <summary>
    ''' Hide tooltip
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub HideTooltipsOnMouseDown(sender As Object, e As MouseEventArgs) Handles _txtAccountSearch.MouseDown

        ' A click on a child control is raised on that control, not on the form, so the form-level
        ' OnMouseDown does not see it. This handler makes a click in the search box dismiss
        ' tooltips too.
        HelpToolTip.RemoveAll()

    End Sub



#End Region
    ''' <summary>
    ''' Adds the accounts of a profile to the list view
    ''' </summary>
    ''' <param name="objListView">ListView where the account name is to be added</param>
    ''' <param name="dctUserAccounts">dctUserAccounts contains the account names to be added to ListView</param>
    ''' <remarks>This function adds the list of users to be added to ListView</remarks>
    Public Sub AddAccountsFromProfile(ByRef objListView As ListView, ByVal dctUserAccounts As Dictionary(Of String, List(Of String)))

        Try
            ' An empty dictionary adds nothing. A Nothing dictionary throws, and the Catch below
            ' logs it.
            If dctUserAccounts.Keys.Count > 0 Then
                For Each strUserName As String In dctUserAccounts.Keys

                    Dim tmpUserItem As List(Of String) = New List(Of String)
                    ' The key comes from Keys, so the lookup finds it and replaces the new list
                    ' with the stored value, which is read as [display text, tag, ...].
                    dctUserAccounts.TryGetValue(strUserName, tmpUserItem)
                    ' Only names for which ListItemPresent returns False are added, so an account
                    ' already shown is not added again.
                    If ListItemPresent(objListView, strUserName) = False Then

                        ' The Add(key, text, imageKey) overload uses the account name as both the
                        ' item key and the item text, with no image.
                        Dim objItem As ListViewItem = objListView.Items.Add(strUserName, strUserName, "")
                        ' SubItems(0) is the item's own text. When more than one subitem already
                        ' exists, the first stored value is written there instead of into a new
                        ' column.
                        If (objItem.SubItems.Count > 1) Then

                            If (tmpUserItem.Count > 0) Then

                                objItem.SubItems(0).Text = tmpUserItem(0).ToString()
                                If (tmpUserItem.Count >= 2) Then
                                    objItem.SubItems(0).Tag = tmpUserItem(1).ToString()
                                End If

                            End If

                        Else

                            ' On this path a new subitem goes in at index 1, the second column.
                            ' For stored values ["A", "B", "C"], its text is "A", its Tag is "B"
                            ' and "C" is ignored. An empty list still inserts a blank subitem.
                            Dim objSubItem As ListViewItem.ListViewSubItem
                            objSubItem = New ListViewItem.ListViewSubItem
                            If (tmpUserItem.Count > 0) Then

                                objSubItem.Text = tmpUserItem(0).ToString()
                                If (tmpUserItem.Count >= 2) Then
                                    objSubItem.Tag = tmpUserItem(1).ToString()
                                End If

                            End If
                            objItem.SubItems.Insert(1, objSubItem)

                        End If

                    End If

                Next

            End If

        Catch ex As Exception
            ' A failure stops the loop, and items added before it stay in the list view.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "AddAccountFromProfile")
        End Try

    End Sub

    ''' <summary>
    ''' To return the list of server name where the folder scan has to be performed
    ''' </summary>
    ''' <param name="strTaskName"></param>
    Private Function GetHostListForTask(ByRef strTaskName As String) As String

        ' The result has the form ("\\host1","\\host2") built with Quotes. It is an empty string
        ' when no rows match, the connection does not open, or the backend is neither option.
        Dim strServerList As String = String.Empty
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim blnIsOpen As Boolean = False
        Dim blnIsRecordSetOpen As Boolean = False
        Dim ResName As String = String.Empty

        Try

            ' The MDB path must create the ADODB.Connection itself before opening. On the SQL
            ' path, OpenDBConnectionEx fills objConnection, and ResName supplies the prefix used
            ' in the table name.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConnection = CreateObject("ADODB.Connection")
                blnIsOpen = OpenConnection(objConnection, GObj_DataHandler.DbName("Power Search"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnIsOpen = OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName("Power Search"))
                ResName = GObj_DataHandler.GetTableResName("Power Search")
            End If

            If blnIsOpen Then

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objRecordset = CreateObject("ADODB.Recordset")
                    ' Rows are filtered by the task name, which is wrapped by Quotes. The MDB
                    ' recordset is forward-only and read-only, since it is read once from start to
                    ' end.
                    blnIsRecordSetOpen = OpenRecordSet(objRecordset, "Select * from [tblHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName), objConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    blnIsRecordSetOpen = OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & ResName & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName))
                End If

                If blnIsRecordSetOpen Then
                    Do While Not objRecordset.EOF
                        Dim strHostName As String = objRecordset("Host Name").Value
                        ' Text up to and including the first backslash is dropped. For rows
                        ' "CORP\SRV01" and "SRV02", the list becomes Quotes("\\SRV01") & "," &
                        ' Quotes("\\SRV02") & ",".
                        If Not InStr(strHostName, "\") = 0 Then
                            strHostName = Mid(strHostName, InStr(strHostName, "\") + 1)
                        End If
                        strServerList &= Quotes("\\" & strHostName) & ","
                        objRecordset.MoveNext()
                    Loop
                    ' The recordset is closed with the helper that matches the one used to open
                    ' it.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objRecordset, True)
                    Else
                        CloseRecordsetEx(objRecordset)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If

            End If
            ' Left drops the trailing comma, and the remaining list is wrapped in parentheses. An
            ' empty list is returned as is.
            If Not Len(strServerList) = 0 Then
                strServerList = "(" & Microsoft.VisualBasic.Left(strServerList, Len(strServerList) - 1) & ")"
            End If

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "PrepareSelectedServersListForShareEnum")
            ' On an exception the normal close steps may have been skipped, so
            ' CloseReportDbObjects releases both objects. Any text built so far is still returned.
            mGlob.CloseReportDbObjects(objConnection, objRecordset)

        End Try

        Return strServerList

    End Function

    ''' <summary>
    ''' This reads the Hide Identical Permissions flag for a report ID, a task name or both. Any
    ''' runtime error jumps to L1, which logs it and resumes at L0 so the objects are still closed.
    ''' </summary>
    Public Sub GetFolderPermBuiltinReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByVal strResName As String, Optional ByVal strTaskName As String = "")


        On Error GoTo L1

        Dim blnIsOpen As Boolean

        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim blnIsRecordSetOpen As Boolean = False

        ' The ByRef result is reset first. It stays False when both keys are empty, the open
        ' fails, no row matches or an error occurs.
        blnHideIdenticalPermissions = False

        ' At least one key must be non-empty. Without one, no WHERE clause would be built and the
        ' query would read the table's first row.
        If ISEmpty(strReportID) = False Or ISEmpty(strTaskName) = False Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConnection = CreateObject("ADODB.Connection")
                blnIsOpen = OpenConnection(objConnection, strDBFullPath)
                ' MDB tables carry no prefix, so whatever the caller passed in strResName is
                ' discarded.
                strResName = ""
            Else
                blnIsOpen = OpenDBConnectionEx(objConnection, strDBFullPath)
            End If
            If blnIsOpen Then


                Dim strWhereCond As String = Nothing
                Dim strSQL As String = "SELECT * FROM [" & strResName & "tblFolderPermReportLevelOptions] "

                ' For ReportID "R1" and task "T1", the query ends with WHERE [ReportID] =
                ' Quotes("R1") AND [TaskName] = Quotes("T1"). With only a task, it ends with "
                ' WHERE [TaskName] = ...".
                If ISEmpty(strReportID) = False Then
                    strWhereCond = "WHERE [ReportID] = " & Quotes(strReportID)
                End If

                If ISEmpty(strTaskName) = False Then
                    If ISEmpty(strWhereCond) = False Then
                        strWhereCond &= " AND [TaskName] = " & Quotes(strTaskName)
                    Else
                        strWhereCond = " WHERE [TaskName] = " & Quotes(strTaskName)
                    End If
                End If

                strSQL &= strWhereCond


                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objRecordset = CreateObject("ADODB.Recordset")
                    blnIsRecordSetOpen = OpenRecordSet(objRecordset, strSQL, objConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
                Else
                    blnIsRecordSetOpen = OpenRecordsetEx(objConnection, objRecordset, strSQL)
                End If
                If blnIsRecordSetOpen Then

                    ' Only the first matching row is read. Only the exact value "Y" sets True.
                    If Not objRecordset.EOF Then

                        blnHideIdenticalPermissions = IIf(objRecordset("Hide Identical Permissions").Value = "Y", True, False)

                    End If

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objRecordset, True)
                    Else
                        CloseRecordsetEx(objRecordset)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If

            End If

        End If

' Both the normal path and the error handler reach this point. Any object still not Nothing is
' closed with the helper for the current backend.
L0:
        If Not objRecordset Is Nothing Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseRecordset(objRecordset, True)
            Else
                CloseRecordsetEx(objRecordset)
            End If

        End If

        If Not objConnection Is Nothing Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If

        End If

        Exit Sub

L1:

        WriteToLog(Err.Number, Err.Description, "mGlob", "GetFolderPermBuiltinReportLevelOptions")
        ' Resume clears the error state and goes to the cleanup, so the connection is released
        ' after a failure too.
        Resume L0

    End Sub

    ''' <summary>
    ''' Function to save the search options to backend database
    ''' </summary>
    ''' <param name="blnProceedDataCollection">
    ''' This parameter decides whether the data collection method is called</param>
    ''' <remarks>This is called when we are done building our search out of options provided</remarks>
    Public Sub SaveSearch(ByVal blnProceedDataCollection As Boolean, Optional ByRef strSearchReportName As String = Nothing)
        ' The starting value 255 lies inside the 200 to 300 range tested next, so the
        ' generate-confirmation check runs.
        Dim intReportNumber As Short = 255
        Dim strSearchNameToSave As String = String.Empty
        Dim strFolderList As String = String.Empty
        Dim strExcludeEmptyGroups As String = String.Empty
        Dim strProfileName As String = String.Empty
        Dim strUserProfileName As String = String.Empty
        Try

            If intReportNumber > 200 And intReportNumber < 300 Then

                ' The prompt appears only when OK reads "&Generate", is enabled and inherited
                ' files are included. No leaves the method before anything is saved, and Yes sets
                ' _includeInheritedFiles to False.
                If cmdOK.Text = "&Generate" And cmdOK.Enabled = True Then

                    If _includeInheritedFiles Then

                        Dim shtResult As Short = MsgBox("You have chosen to include files that have the same permissions as that of the parent folder for viewing. This may consume significantly high memory resources depending on the number of files processed." & vbNewLine & vbNewLine & "Do you wish to proceed?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "NTFS Security Manager")
                        If shtResult = vbNo Then Exit Sub
                        _includeInheritedFiles = False

                    End If

                End If
            End If

            If blnProceedDataCollection = False Then
                'Turned off the following call to WSXML for now - We will do this within the Task Scheduler Utility.
            End If

            intReportNumber = 255

            LockWindowUpdate(Me.Handle.ToInt32)
            LockWindowUpdate(0)
            intReportNumber = 255
            ' With intReportNumber set to 255 above, this check and the > 220 check below both pass,
            ' so the save steps run.
            If intReportNumber > 200 And intReportNumber < 300 Then

                If intReportNumber > 220 Then
                    ' A Nothing or empty name becomes the placeholder. That name keys every save
                    ' below and is handed back through the ByRef parameter.
                    strSearchNameToSave = strSearchReportName
                    If String.IsNullOrEmpty(strSearchNameToSave) Then strSearchNameToSave = "<New search(unsaved)>"

                    strFolderList = _txtAccountName.Text.Trim()


                    ' SelectedUserEnumMode maps a profile type to a name. Types 1 and 2 use the
                    ' scan-profile account save, type 0 uses the plain grant save, and other keys
                    ' are skipped.
                    If SelectedUserEnumMode.Keys.Count > 0 Then

                        For Each intProfileType As Integer In SelectedUserEnumMode.Keys
                            If intProfileType = 2 Or intProfileType = 1 Then ' User Account from Local Computers

                                If intProfileType = 1 Then

                                    Dim strDomainName As String = String.Empty
                                    SelectedUserEnumMode.TryGetValue(intProfileType, strDomainName)

                                    Dim strPfType As NTFSManagerCommon.ScanProfileTypeEnum

                                    ' If the profile type cannot be read, the user is warned and
                                    ' the method exits. Saves from earlier keys in this loop
                                    ' remain, but nothing after this point runs.
                                    If GetScanProfileType(strDomainName, strPfType) = False Then

                                        MsgBox("Unable to retrive profile type for " & Quotes(strDomainName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                        Exit Sub

                                    End If

                                    ' Hosts are collected as unique strings "D" & domain & "\" &
                                    ' computer across every domain of the profile. For example,
                                    ' domain "CORP" with computer "PC1" gives "DCORP\PC1", added
                                    ' once even if it is listed twice.
                                    Dim lstAccountsAdded As New List(Of String)
                                    Dim arrComputerListForProf As Object = Nothing
                                    Dim arrDomainListForProf As Object = Nothing
                                    Dim arrIncludeUserListForProf As Object = Nothing
                                    Dim arrExcludeUserListForProf As Object = Nothing


                                    If GetDomainListForScanProfile(strDomainName, arrDomainListForProf, arrIncludeUserListForProf) Then

                                        If Not IsNothing(arrDomainListForProf) Then
                                            ' The arrays come back as late-bound Object values, so
                                            ' UBound and indexing resolve at run time. Nothing
                                            ' skips the loops.
                                            For i As Integer = 0 To UBound(arrDomainListForProf)

                                                If GetComputerListForScanProfile(strDomainName, arrDomainListForProf(i), arrComputerListForProf, arrExcludeUserListForProf) Then
                                                    If Not IsNothing(arrComputerListForProf) Then
                                                        For j As Integer = 0 To UBound(arrComputerListForProf)
                                                            If lstAccountsAdded.Contains("D" & arrDomainListForProf(i) & "\" & arrComputerListForProf(j)) = False Then
                                                                lstAccountsAdded.Add("D" & arrDomainListForProf(i) & "\" & arrComputerListForProf(j))
                                                            End If
                                                        Next
                                                    End If
                                                End If

                                            Next
                                        End If

                                    End If

                                    ' Hosts are written only when at least one was collected.
                                    If lstAccountsAdded.Count > 0 Then
                                        AddHostsForPermissionsReportsInDBInteractiveScanProfile("Reports-Enumeration-UserGroups", lstAccountsAdded, strSearchNameToSave, 1, strDomainName)
                                    End If

                                End If

                                If intProfileType = 2 Then
                                    Dim strGroupName As String = String.Empty
                                    SelectedUserEnumMode.TryGetValue(intProfileType, strGroupName)
                                    AddAccountProfileToDBUserEnumeration(strSearchNameToSave, "Reports-Enumeration-UserGroups", strGroupName)
                                End If

                                ' Both profile types 1 and 2 then save the selected accounts. The
                                ' SQL variant receives a name built from the local computer name
                                ' instead of a database file.
                                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                    SaveAccountsListForScanProfileGrant(lvwSelectedAccounts, strSearchNameToSave, REPORT_ID, GObj_DataHandler.DbName("Permission Manager"))
                                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                                    SaveAccountsListForScanProfileSQLGrant(lvwSelectedAccounts, strSearchNameToSave, REPORT_ID, "NTFSSecurityManager-" & My.Computer.Name)
                                End If

                            ElseIf intProfileType = 0 Then ' User Account from Active Directory

                                Dim strName As String = String.Empty
                                SelectedUserEnumMode.TryGetValue(intProfileType, strName)
                                ' The servers are stored before ValidateProfileAndStoreServers
                                ' runs for the same search name, and then the accounts are saved
                                ' with the profile name.
                                AddServersForPermissionsReportsInDBInteractive(strName, "Reports-Enumeration-UserGroups", strSearchNameToSave, 0, "")
                                ValidateProfileAndStoreServers(strSearchNameToSave)

                                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                    SaveAccountsListForGrant(lvwSelectedAccounts, strSearchNameToSave, REPORT_ID, strName, GObj_DataHandler.DbName("Permission Manager"))
                                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                                    SaveAccountsListSQLforGrant(lvwSelectedAccounts, strSearchNameToSave, REPORT_ID, strName, "NTFSSecurityManager-" & My.Computer.Name)
                                End If

                            End If

                        Next

                    Else

                        ' With no profile selected, the accounts are saved with an empty profile
                        ' name.
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            SaveAccountsListForGrant(lvwSelectedAccounts, strSearchNameToSave, REPORT_ID, "", GObj_DataHandler.DbName("Permission Manager"))
                        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                            SaveAccountsListSQLforGrant(lvwSelectedAccounts, strSearchNameToSave, REPORT_ID, "", "NTFSSecurityManager-" & My.Computer.Name)
                        End If

                    End If


                    ' IIf evaluates both of its value arguments, so DbName and SingleSQLDbName are
                    ' both called whichever backend is active.
                    SaveGrantSharedFoldersList(lvwFolders, REPORT_ID, strSearchNameToSave, _sharedFolders, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Permission Manager"), GObj_DataHandler.SingleSQLDbName("Permission Manager")), GObj_DataHandler.GetTableResName("Permission Manager"))

                    SaveSelectedAceList(strSearchNameToSave, GetSelectedAceType())

                    SaveSelectedApplyontoOption(strSearchNameToSave, GetSelectedApplyonto(), _chkApplyToSubfolders.CheckState = CheckState.Checked)

                    CollectSelectedPermissions()

                    SaveSelectedAdvancedPermissions2(strSearchNameToSave)

                    ' The radio-button and checkbox states are passed as separate booleans, so
                    ' this call has to change whenever an option control is added.
                    SaveSelectedApplyRules(strSearchNameToSave, _optReadOnly.Checked, AllowRadioButton.Checked, DenyRadioButton2.Checked, _chkInheritPermissions.CheckState = CheckState.Checked, _optFullControl.Checked, ThisFolderRadioButton.Checked, InheritRadioButton.Checked, InheritCheckBox.CheckState = CheckState.Checked)

                    ' "Y" is stored only when no accounts are selected.
                    If lvwSelectedAccounts.Items.Count > 0 Then
                        strExcludeEmptyGroups = "N"
                    Else
                        strExcludeEmptyGroups = "Y"
                    End If

                    ' The placeholder text means no profile was chosen, and the name then stays
                    ' empty. The same test applies to the user profile combo below.
                    If Not (_cboAccountType.Text = "--Select a Profile--") Then
                        strProfileName = _cboAccountType.Text
                    End If

                    If Not SelectionComboBox.Text = "--Select a Profile--" Then
                        strUserProfileName = SelectionComboBox.Text
                    End If

                    SaveReportDetails(strSearchNameToSave, strFolderList, strExcludeEmptyGroups, strProfileName, IsUser, strUserProfileName, IsLocalGroup, IsGlobalGroup)

                    ' Domain controllers are saved with empty workstation fields, as the mirror
                    ' image of the workstation loop that follows.
                    For Each strDCServer As String In SelectedDC.Keys
                        Dim strDCName As String = String.Empty
                        SelectedDC.TryGetValue(strDCServer, strDCName)
                        SaveSelectedServerForAccountEnumerationforGrant(strSearchNameToSave, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Permission Manager"), GObj_DataHandler.SingleSQLDbName("Permission Manager")), GObj_DataHandler.GetTableResName("Permission Manager"), strDCServer, strDCName, DCOption, "", "")
                    Next

                    ' Workstations are saved with empty domain controller fields and their mapped
                    ' workstation name.
                    For Each strWkServer As String In SelectedWk.Keys
                        Dim strWkName As String = String.Empty
                        SelectedWk.TryGetValue(strWkServer, strWkName)
                        SaveSelectedServerForAccountEnumerationforGrant(strSearchNameToSave, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Permission Manager"), GObj_DataHandler.SingleSQLDbName("Permission Manager")), GObj_DataHandler.GetTableResName("Permission Manager"), "", "", DCOption, strWkServer, strWkName)
                    Next

                    ' Server and host settings are updated for _currentDomain under the saved
                    ' search name.
                    UpdateServersForSearchReports(_currentDomain, strSearchNameToSave)

                    UpdateHostSettingsForSearchReports(_currentDomain, strSearchNameToSave)

                    ' The caller's name is set only after every save has finished. An early exit
                    ' or an exception leaves the value the caller passed in.
                    strSearchReportName = strSearchNameToSave

                    ' Permission options are collected here only when blnProceedDataCollection is
                    ' False.
                    If blnProceedDataCollection = False Then
                        CollectPermissionOptions(REPORT_ID, lvwFolders, FolderTreeView, strSearchNameToSave)
                    End If

                End If

                ' The in-progress flag is reset only on the normal path, not after an early Exit
                ' Sub or an exception.
                _searchInProgress = False

            End If

        Catch ex As Exception
            ' Exceptions are logged and not rethrown. A caller can tell a failed save only because
            ' strSearchReportName is unchanged.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SaveSearch")
        End Try

    End Sub


    ''' <summary>
    ''' The first checked button wins in the order tested, and "Nochange" is returned when none of
    ''' the three is checked.
    ''' </summary>
    Private Function GetSelectedInheritanceMode() As String

        Dim strAceRestrictMode As String = String.Empty

        If _optFullControl.Checked Then
            strAceRestrictMode = "AllowInherit"
        ElseIf ThisFolderRadioButton.Checked Then
            strAceRestrictMode = "CopyInherit"
        ElseIf InheritRadioButton.Checked Then
            strAceRestrictMode = "RemoveInherit"
        Else
            strAceRestrictMode = "Nochange"
        End If
        Return strAceRestrictMode

    End Function

    ''' <summary>
    ''' The saved value is the caption of the chosen radio button, so renaming a button changes what
    ''' gets stored. Any state other than subfolders-only returns the this-folder caption.
    ''' </summary>
    Public Function GetSelectedAceType() As String

        Dim strSelectedAceType As String = String.Empty
        Try
            If _optSubfoldersOnly.Checked Then
                strSelectedAceType = _optSubfoldersOnly.Text
            Else
                strSelectedAceType = _optThisFolderOnly.Text
            End If
        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "GetSelectedAceType")

        End Try

        Return strSelectedAceType

    End Function

End Class
End Namespace
