' Drives one page of the export form: three radio buttons choose between a profile combo, a second
' profile combo and checked tree nodes, and the Next button follows that choice. The profile
' buttons open the shared scan-profile dialog to create or edit profiles.
' ValidateProfileAndStoreServers turns the selected profile into host names, and
' WriteHostsToTempTable replaces that report's rows in tblHostsListForObjectEnum;
' LoadSelectedProfile reads those rows back. Every database routine branches on
' ADConnectionManager.BackEndDatabase: MDB uses late-bound ADODB objects and bare table names,
' while SQL uses the Ex helpers and puts the GetTableResName prefix before table names. Other
' routines build quoted IN lists for account queries, fill a grid, collect hosts with no status
' rows and manage a list of typed account names.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when any of the three radio buttons changes. Each group of controls is enabled only
    ''' while its own radio button is checked, so switching modes disables the other mode's
    ''' controls.
    ''' </summary>
    Private Sub UpdateControlStates(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptFilterAll.CheckedChanged, OptFilterActive.CheckedChanged, OptFilterFailed.CheckedChanged
        Try
            SortOrderComboBox.Enabled = OptFilterAll.Checked
            CancelButton.Enabled = OptFilterAll.Checked
            RefreshButton.Enabled = OptFilterAll.Checked
            ' This button ignores the radio choice and is enabled only when the enumeration mode
            ' is Active Directory.
            OpenButton.Enabled = IIf(ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory, True, False)


            ExportFormatComboBox.Enabled = OptFilterFailed.Checked
            PrintButton.Enabled = OptFilterFailed.Checked
            CopyButton.Enabled = OptFilterFailed.Checked


            ' Next follows the active mode. In tree mode it depends on HasCheckedNode2 over
            ' DetailTreeView; in either combo mode it is enabled unless the selected item is the
            ' placeholder text.
            If OptFilterActive.Checked = True Then
                cmdNext.Enabled = Me.HasCheckedNode2(DetailTreeView)
            ElseIf OptFilterAll.Checked = True Then
                ' If the combo has no selected item, SelectedItem.ToString throws; the Catch logs
                ' it and cmdNext keeps its previous state.
                If SortOrderComboBox.SelectedItem.ToString <> "--Select a Profile--" Then
                    cmdNext.Enabled = True
                Else
                    cmdNext.Enabled = False
                End If


            ElseIf OptFilterFailed.Checked = True Then
                If Me.ExportFormatComboBox.SelectedItem.ToString <> "--Select a Profile--" Then
                    cmdNext.Enabled = True
                Else
                    cmdNext.Enabled = False
                End If

            End If

        Catch ex As Exception
            ' Errors are written to the log and not rethrown, so no exception leaves this event
            ' handler.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "optSelectServer_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the scan-profile dialog in create-new mode, passing the profile combo itself, the
    ''' selected item's text as the name, an empty default-events string and 1.
    ''' </summary>
    Private Sub OnNewProfileClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Dim strProfileName As String = String.Empty, strDefaultEvents As String = String.Empty
        Try
            If SortOrderComboBox.Items.Count > 0 Then
                ' Does nothing unless an item is selected, since SelectedIndex is -1 when there is
                ' none.
                If SortOrderComboBox.SelectedIndex >= 0 Then
                    strProfileName = Compatibility.VB6.Support.GetItemString(SortOrderComboBox, SortOrderComboBox.SelectedIndex)

                    DomainTreeHelpers.InvokeScanProfileDialog(Me.SortOrderComboBox, strProfileName, NTFSManagerCommon.ScanProfileCreationDispositionEnum.spDispositionCreateNew, strDefaultEvents, 1)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "cmdNewProfile_Click")

        End Try
    End Sub

    ''' <summary>
    ''' Same call as the new-profile handler, but in edit-existing mode, so the dialog works on the
    ''' selected profile.
    ''' </summary>
    Private Sub OnEditProfileClick2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshButton.Click
        Dim strProfileName As String = String.Empty, strDefaultEvents As String = String.Empty
        Try
            If SortOrderComboBox.Items.Count > 0 Then
                If SortOrderComboBox.SelectedIndex >= 0 Then
                    ' Entries whose VB6-style item data is -1 are skipped, so they never open in
                    ' edit mode.
                    If Compatibility.VB6.Support.GetItemData(SortOrderComboBox, SortOrderComboBox.SelectedIndex) <> -1 Then
                        strProfileName = Compatibility.VB6.Support.GetItemString(SortOrderComboBox, SortOrderComboBox.SelectedIndex)

                        DomainTreeHelpers.InvokeScanProfileDialog(Me.SortOrderComboBox, strProfileName, NTFSManagerCommon.ScanProfileCreationDispositionEnum.spDispositionEditExisting, strDefaultEvents, 1)
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "cmdEditProfile_Click")
        End Try
    End Sub
    Private Sub OnPaintHandler(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles fraServerSelForUserList.Paint

    End Sub
    ''' <summary>
    ''' Returns True once the selected profile's hosts are resolved, and stored under RepName if
    ''' there are any. It returns False when the domain check fails, when a placeholder or empty
    ''' selection is rejected in the restricted version, or when an exception is logged.
    ''' </summary>
    Private Function ValidateProfileAndStoreServers(ByVal RepName As String) As Boolean
        Dim blnAdd As Boolean
        Dim lstServerNames As New List(Of String)
        blnAdd = False
        Try

            ' In the restricted (non-full) version the selection must be a real profile and pass
            ' IsValidScanProfileDomainList; otherwise the restriction message is shown.
            If mGlob.GB_FullVersion = False Then
                If (SortOrderComboBox.SelectedItem.ToString <> "--Select a Profile--") And (SortOrderComboBox.SelectedItem.ToString <> String.Empty) Then
                    If Not (DomainTreeHelpers.IsValidScanProfileDomainList(SortOrderComboBox.SelectedItem.ToString)) Then
                        DomainTreeHelpers.ShowAppEvalDomainRestrictionMessage()
                        blnAdd = False
                        ' Exit Function skips the final assignment to the function name, so the
                        ' caller gets the default False.
                        Exit Function
                    End If

                    ' GetComputerListView fills lstServerNames by reference. An empty result
                    ' writes no rows but still counts as success.
                    Call DomainTreeHelpers.GetComputerListView(SortOrderComboBox.SelectedItem.ToString, lstServerNames)
                    If lstServerNames.Count > 0 Then
                        ' The object-type key is fixed to Reports-Enumeration-UserGroups, the same
                        ' tab name InitializeEnumerator sets on the data handler.
                        Call WriteHostsToTempTable(RepName, "Reports-Enumeration-UserGroups", lstServerNames, SortOrderComboBox.SelectedItem.ToString)
                    End If
                    blnAdd = True

                End If
            Else
                ' The full version skips both the placeholder check and the domain check and
                ' resolves whatever item is selected.
                Call DomainTreeHelpers.GetComputerListView(SortOrderComboBox.SelectedItem.ToString, lstServerNames)
                If lstServerNames.Count > 0 Then
                    Call WriteHostsToTempTable(RepName, "Reports-Enumeration-UserGroups", lstServerNames, SortOrderComboBox.SelectedItem.ToString)
                End If
                blnAdd = True
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "ValidateProfileAndStoreServers")

        End Try
        ValidateProfileAndStoreServers = blnAdd
    End Function
    ''' <summary>
    ''' Replaces the stored host list for one report and object type. It first deletes the rows for
    ''' the (Report Name, Enum Object Type) pair, then appends one row per host, so repeated calls
    ''' for the same pair do not pile up old rows.
    ''' </summary>
    Private Sub WriteHostsToTempTable(ByVal RepName As String, ByRef strTabName As String, ByRef lstHosts As List(Of String), ByVal strProfileName As String)
        Dim cnScannedItems As Object = Nothing
        Dim tScannedItems As Object = Nothing
        Dim Ret As Boolean = False
        Dim blnRecordsetOpened As Boolean = False
        Dim strHostName As String, strComputerName As String
        Dim strTableResName As String = String.Empty
        ' For MDB the table prefix stays empty; for SQL, GetTableResName supplies the prefix used
        ' before each table name below. If neither backend matches or the open fails, Ret stays
        ' False and nothing is deleted or written.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            cnScannedItems = CreateObject("ADODB.Connection")
            Ret = mGlob.OpenConnection(cnScannedItems, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            Ret = mGlob.OpenDBConnectionEx(cnScannedItems, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strTableResName = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        '------------------------------------------------------------------------------------------------------
        'UPDATING TempScheduleInfo
        If Ret = True Then
            strHostName = RepName
            ' Text values are passed through mGlob.Quotes before being joined into the SQL text.
            cnScannedItems.Execute("Delete from [" & strTableResName & "tblHostsListForObjectEnum] where [Report Name] = " & mGlob.Quotes(strHostName) & " and [Enum Object Type] = " & mGlob.Quotes(strTabName), , mGlob.adExecuteNoRecords)

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                tScannedItems = CreateObject("ADODB.Recordset")
                ' The where 1=2 condition returns no rows. It opens an empty recordset whose
                ' columns AddNew can fill, without reading existing data.
                blnRecordsetOpened = mGlob.OpenRecordSet(tScannedItems, "Select * from tblHostsListForObjectEnum where 1=2", cnScannedItems, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnRecordsetOpened = mGlob.OpenRecordsetEx(cnScannedItems, tScannedItems, "Select * from [" & strTableResName & "tblHostsListForObjectEnum] where 1=2")

            End If

            If blnRecordsetOpened = True Then
                For Each tview As String In lstHosts
                    Dim strServerName As String = Nothing
                    strComputerName = tview
                    strServerName = Mid(strComputerName, InStr(strComputerName, "\") + 1)
                    tScannedItems.AddNew()
                    ' The full host string is stored, including any part before a backslash. Each
                    ' row carries HostOption 2 and the profile name.
                    tScannedItems("Host Name") = strComputerName
                    tScannedItems("Report Name") = strHostName
                    tScannedItems("Enum Object Type") = strTabName
                    tScannedItems("HostOption") = 2
                    tScannedItems("ProfileName") = strProfileName
                    tScannedItems.Update()
                Next

                ' Recordset and connection are each closed with the helper that matches the
                ' backend that opened them.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call mGlob.CloseRecordset(tScannedItems, True)
                Else
                    Call mGlob.CloseRecordsetEx(tScannedItems)
                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call mGlob.CloseConnection(cnScannedItems)
            Else
                Call mGlob.CloseDBConnectionEx(cnScannedItems)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds to lstMissingHosts each non-empty host that has no tblStatus row with Src equal to
    ''' \\host and a matching ReportName. A host already in the list is not added again, so one list
    ''' can collect results across calls.
    ''' </summary>
    Private Sub CollectUnreportedHosts(ByVal lstHosts As List(Of String), ByRef strTabName As String, ByRef strDBName As String, ByRef lstMissingHosts As List(Of String), ByVal strTableResName As String)
        Dim blnFound As Boolean
        Dim strReportName As String, strHost As String
        Try
            Dim strQuery As String
            ' MDB tables have no prefix, so any passed prefix is cleared; strTableResName is
            ' ByVal, so the caller's value is unchanged.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then strTableResName = ""
            blnFound = False
            ' The report name is the text after the first hyphen, so
            ' Reports-Enumeration-UserGroups gives Enumeration-UserGroups. With no hyphen InStr
            ' returns 0 and Mid from 1 keeps the whole name.
            strReportName = Mid(strTabName, InStr(strTabName, "-") + 1)
            If lstHosts.Count > 0 Then
                For Each strHost In lstHosts
                    If Not String.IsNullOrEmpty(strHost) Then
                        strQuery = "Select * from [" & strTableResName & "tblStatus] where [Src] = " & mGlob.Quotes("\\" & strHost) & "  And [ReportName] = " & mGlob.Quotes(strReportName)
                        ' Each host costs one HasData query against strDBName.
                        If Not mGlob.HasData(strQuery, strDBName) Then
                            If Not String.IsNullOrEmpty(strHost) Then
                                If Not lstMissingHosts.Contains(strHost) Then lstMissingHosts.Add(strHost)
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "HostSelChangedForObjectEnumeration_Profile")
        End Try
    End Sub

    ''' <summary>
    ''' Acts only while the profile-combo mode is checked, enabling Next for any selection other
    ''' than the placeholder.
    ''' </summary>
    Private Sub UpdateNextButtonEnabled(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SortOrderComboBox.SelectedIndexChanged

        If OptFilterAll.Checked = True Then
            If Me.SortOrderComboBox.Items.Count > 0 Then
                If Me.SortOrderComboBox.SelectedItem.ToString <> "--Select a Profile--" Then
                    Me.cmdNext.Enabled = True
                Else
                    Me.cmdNext.Enabled = False
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Points the shared data handler's resource and tab at the user/group enumeration report. It
    ''' copies each host into arrServers with its prefix removed, then, if there was at least one
    ''' host, runs the backend's check routine for the Enumerator database.
    ''' </summary>
    Private Sub InitializeEnumerator(ByVal lstHosts As List(Of String))
        ' intIndex is a Short, so it can count up to 32767 hosts.
        Dim intIndex As Short
        Dim AnalyseReports As NTFSManagerAnalyser.Enumerator
        Dim strServer As String
        Dim arrServers() As String = Nothing

        Dim StrCDrive As String = String.Empty

        StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
        AnalyseReports = New NTFSManagerAnalyser.Enumerator()
        AnalyseReports.GObj_DataHandler = StartupHelpers.GObj_DataHandler
        intIndex = 0

        ' arrServers starts as Nothing and is sized here to one slot per host; intIndex then fills
        ' it in list order.
        If lstHosts.Count > 0 Then ReDim arrServers(lstHosts.Count - 1)
        If lstHosts.Count > 0 Then
            For Each strHostName As String In lstHosts
                StrCDrive = strHostName
                strServer = StrCDrive
                ' Only the text after the first backslash is kept: DOMAIN\SRV01 gives SRV01,
                ' \\SRV01 gives \SRV01, and a name with no backslash is kept as it is.
                If InStr(strServer, "\") <> 0 Then strServer = Mid(strServer, InStr(strServer, "\") + 1)
                arrServers(intIndex) = strServer
                intIndex = intIndex + 1
            Next

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
        End If
        AnalyseReports = Nothing
        arrServers = Nothing
    End Sub

    ''' <summary>
    ''' Builds a quoted, comma-separated list from the checked account-type boxes, then refreshes
    ''' the remove button state. With User and the global group checked it yields 'User','&lt;global
    ''' group caption&gt;' once the trailing comma is cut.
    ''' </summary>
    Private Sub BuildAccountTypeFilter(ByRef lvwAccounts As ListView, ByRef Servernames As List(Of String), ByRef strFilter As String)
        ' With On Error Resume Next, a failing statement is skipped and execution continues with
        ' the next one.
        On Error Resume Next
        Dim strAccountTypes As String = ""
        If chkUser.CheckState = CheckState.Checked Then
            strAccountTypes = strAccountTypes & "'User',"
        End If
        ' The group entries use the checkbox captions as their values, while the user entry is the
        ' literal User.
        If chkGlobalGroup.CheckState = CheckState.Checked Then
            strAccountTypes = strAccountTypes & "'" & chkGlobalGroup.Text & "',"
        End If
        If chkLocalGroup.CheckState = CheckState.Checked Then
            strAccountTypes = strAccountTypes & "'" & chkLocalGroup.Text & "',"
        End If
        If Not mGlob.ISEmpty(strAccountTypes) Then
            strAccountTypes = Strings.Left(strAccountTypes, Len(strAccountTypes) - 1)
        End If
        UpdateRemoveButtonState()
    End Sub

    ''' <summary>
    ''' Binds objgrdview to the distinct account name, type and server rows for the given servers.
    ''' When strFilter, a ready quoted list, is not empty, the rows are also limited to those
    ''' account types and sorted by account name.
    ''' </summary>
    Public Sub LoadAllAccountsListToListView_Profile(ByRef objgrdview As DataGridView, ByRef Servernames As List(Of String), ByRef strFilter As String, ByRef strDBName As String)
        ' Any failing step is skipped, so a bad query or failed fill leaves the grid unbound and
        ' raises nothing.
        On Error Resume Next
        Dim strQuery As String
        Dim StrComputerNames As String = String.Empty

        '---------------------
        Dim cmdDataAdapter As OleDb.OleDbDataAdapter
        Dim cnDb As OleDbConnection
        Dim MyDataSet As DataSet
        Dim mycmdDataAdapter As SqlClient.SqlDataAdapter
        Dim cnsqlDb As SqlConnection
        Dim mySqlDataSet As DataSet
        For Each NodeObj As String In Servernames
            ' Each server becomes a quoted \\name literal with single quotes doubled: SRV1 and A'B
            ' give '\\SRV1','\\A''B' after the trailing comma is removed.
            StrComputerNames = StrComputerNames & "'" & "\\" & Replace(NodeObj, "'", "''") & "',"
        Next
        ' With no servers the IN list stays empty.
        If Not mGlob.ISEmpty(StrComputerNames) Then
            StrComputerNames = Strings.Left(StrComputerNames, Len(StrComputerNames) - 1)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If mGlob.ISEmpty(strFilter) Then
                strQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in ( " & StrComputerNames & ")"

            Else
                strQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in (" & StrComputerNames & ")  And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If

        Else

            ' On SQL the table is named through the database given in strDBName and dbo; on MDB
            ' the connection itself is opened on strDBName.
            If mGlob.ISEmpty(strFilter) Then
                strQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] in ( " & StrComputerNames & ")"

            Else
                strQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] in (" & StrComputerNames & ")  And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If

        End If


        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            cnDb = Nothing
            cmdDataAdapter = Nothing
            ' The grid is unbound before loading, so a failed open leaves it empty rather than
            ' showing earlier rows.
            objgrdview.DataSource = Nothing

            If DomainTreeHelpers.OpenOLEDBConnection(cnDb, strDBName) Then
                cmdDataAdapter = New OleDbDataAdapter(strQuery, cnDb)
                MyDataSet = New DataSet()
                cmdDataAdapter.Fill(MyDataSet, "ResultTable")
                objgrdview.DataSource = MyDataSet.Tables("ResultTable")
            End If
            ' The close helper is called even when the open failed.
            DomainTreeHelpers.CloseOLEDBConnection(cnDb)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            cnsqlDb = New SqlConnection
            mycmdDataAdapter = Nothing
            objgrdview.DataSource = Nothing
            If mGlob.OpenSQLConnection(cnsqlDb, strDBName) Then
                mycmdDataAdapter = New SqlClient.SqlDataAdapter(strQuery, cnsqlDb)
                mySqlDataSet = New DataSet()
                mycmdDataAdapter.Fill(mySqlDataSet, "ResultTable")
                objgrdview.DataSource = mySqlDataSet.Tables("ResultTable")
            End If
            ' The SQL connection is closed whether or not the open and fill succeeded.
            mGlob.CloseSQLConnection(cnsqlDb, False)
        End If
    End Sub


    ''' <summary>
    ''' Reads the rows stored for strReportName, with CurrentProfileName as the object type, and
    ''' returns ProfileName and HostOption through ByRef parameters. With several rows the last one
    ''' read wins; with none, both outputs keep their incoming values.
    ''' </summary>
    Private Sub LoadSelectedProfile(ByRef nObjScanOption As Integer, ByVal strReportName As String, ByVal CurrentProfileName As String, ByRef strProfileName As String)
        Dim blnRet As Boolean, blnConnAD As Boolean
        Dim cnADO As Object = Nothing, rsTempSchedInfo As Object = Nothing
        Dim blnRec As Boolean
        Dim StrProfileQuery As String = Nothing
        blnRet = False
        blnConnAD = False
        blnRec = False
        Dim strTableResName As String = String.Empty
        Try
            Cursor.Current = Cursors.WaitCursor
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                cnADO = CreateObject("ADODB.Connection")
                blnConnAD = mGlob.OpenConnection(cnADO, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnConnAD = mGlob.OpenDBConnectionEx(cnADO, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                strTableResName = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
            End If

            ' The query text is built before the connection result is checked; it is used only
            ' when the open succeeded.
            StrProfileQuery = "Select distinct * from [" & strTableResName & "tblHostsListForObjectEnum] where [Report Name] = " & mGlob.Quotes(strReportName) & " And [Enum Object Type] = " & mGlob.Quotes(CurrentProfileName)
            If blnConnAD Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    rsTempSchedInfo = CreateObject("ADODB.Recordset")
                    blnRec = mGlob.OpenRecordSet(rsTempSchedInfo, StrProfileQuery, cnADO, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    blnRec = mGlob.OpenRecordsetEx(cnADO, rsTempSchedInfo, StrProfileQuery)
                End If
                If blnRec = True Then
                    blnRet = rsTempSchedInfo.EOF
                    Do While Not rsTempSchedInfo.EOF
                        ' A NULL ProfileName becomes an empty string and a NULL HostOption becomes
                        ' 0.
                        If Not IsDBNull(rsTempSchedInfo("ProfileName").Value) Then
                            strProfileName = rsTempSchedInfo("ProfileName").Value
                        Else
                            strProfileName = ""
                        End If
                        If Not IsDBNull(rsTempSchedInfo("HostOption").Value) Then
                            nObjScanOption = rsTempSchedInfo("HostOption").Value
                        Else
                            nObjScanOption = 0
                        End If

                        rsTempSchedInfo.MoveNext()
                    Loop

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Call mGlob.CloseRecordset(rsTempSchedInfo, True)
                    Else
                        Call mGlob.CloseRecordsetEx(rsTempSchedInfo)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call mGlob.CloseConnection(cnADO)
                Else
                    Call mGlob.CloseDBConnectionEx(cnADO)
                End If
            End If

            mGlob.LockWindowUpdate(0)
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "LoadSelectedProfileForObjectEnum")
        End Try
    End Sub


    Private Sub OnSelectAccountsCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If OptFilterActive.Checked Then
        End If
    End Sub

    ''' <summary>
    ''' Adds the trimmed search text to lvwSelectedAccounts when IsValidAccountName accepts it and
    ''' ListItemPresent reports it absent.
    ''' </summary>
    Private Sub OnAddAccountClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        Dim bIsValidAccount As Boolean
        Dim strAccount As String = String.Empty
        Dim strToolTipText As String = String.Empty

        strAccount = Trim(SearchTextBox.Text)

        ' Empty input skips validation and leaves bIsValidAccount False, which leads to the format
        ' message.
        If Not String.IsNullOrEmpty(strAccount) Then

            bIsValidAccount = mGlob.IsValidAccountName(strAccount)
        End If


        If bIsValidAccount Then
            If Not DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, strAccount) Then
                ' The item key is the lower-cased name, while the shown text keeps the case the
                ' user typed.
                lvwSelectedAccounts.Items.Add(LCase(strAccount), strAccount, "")

                ' The text box is cleared only after a successful add, so a rejected entry stays
                ' there to be corrected.
                SearchTextBox.Text = String.Empty
            Else
                MessageBox.Show(mGlob.Quotes(strAccount) & " already exists in the list.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            MessageBox.Show("Specify a valid account name in Domain\Account format.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        ' A non-empty list enables remove and selects the first item; Next follows the same
        ' non-empty condition below.
        If lvwSelectedAccounts.Items.Count > 0 Then
            cmdRemoveAccntFromList.Enabled = True
            lvwSelectedAccounts.Items(0).Selected = True
        Else
            cmdRemoveAccntFromList.Enabled = False
        End If

        If SearchTextBox.Enabled Then
            SearchTextBox.Focus()
        End If

        UpdateRemoveButtonState()

        cmdNext.Enabled = lvwSelectedAccounts.Items.Count > 0
    End Sub

    ''' <summary>
    ''' Shows a balloon tip on the search box that explains the Domain\Account forms it accepts.
    ''' </summary>
    Private Sub ShowAccountTooltips(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseButton.Click

        Me.ShowBalloonTip("Enter user or group account names for which you" & vbCrLf & "would like to view permissions on files/folders. " & vbCrLf & vbCrLf & "Example. " & vbCrLf & "For Builtin account, BUILTIN\Administrators" & vbCrLf & "For domain account, <Domain Name>\<account Name>" & vbCrLf & "For Local account, <Server Name>\<Account name>", Me.SearchTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
        Me.ShowBalloonTip("Enter user or group account names for which you" & vbCrLf & "would like to view permissions on files/folders. " & vbCrLf & vbCrLf & "Example. " & vbCrLf & "For Builtin account, BUILTIN\Administrators" & vbCrLf & "For domain account, <Domain Name>\<account Name>" & vbCrLf & "For Local account, <Server Name>\<Account name>", Me.SearchTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)

    End Sub


End Class
End Namespace
