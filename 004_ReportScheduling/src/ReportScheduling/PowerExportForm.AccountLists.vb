' Reads per-report host lists and account lists from the scheduling store, and either an Access
' (MDB) file or SQL Server holds that store, chosen by ADConnectionManager.BackEndDatabase. Each
' method opens its own connection and runs a query against tblHostsListForObjectEnum or
' tblAccountsList, filtered by the quoted report name. It then walks the recordset forward only
' and closes the recordset and the connection with the close helper that matches the backend. On
' SQL a table prefix from GetTableResName is put before each table name, while on MDB the name is
' left bare. Host names stored as "DOMAIN\host" are cut to the part after the first backslash
' before use. Account rows fill a ListView keyed by the lower-cased name, and the remove button is
' enabled only while that list holds items.
Imports NTFSManagerCommon
Imports NTFSManagerAnalyser
Imports VB = Microsoft.VisualBasic
Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    'Purpose      : This procedure checks whether the selected list of hosts to enumarate is empty or not
    '
    'Parameters   : ByRef pReportName As String ,report name which is stored in db
    '               ByRef pEnumFlag As String, enumeration flag for the hosts which can be either dc or exchange server
    '
    'Returns      : bResult
    'Functionality: Returns result as false if the selected list of hosts to enumerate is empty otherwise returns true
    Private Function HasEnumerationEntry(ByRef pReportName As String, ByRef pEnumFlag As String) As Boolean
        Dim lobj_Connection As Object = Nothing
        Dim lobj_Recordset As Object = Nothing
        Dim lbln_Open As Boolean = False
        Dim bRes As Boolean

        Dim lbln_DataExists As Boolean = False

        ' The wait cursor shows for the whole check and is put back to the default just before
        ' returning.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim lstrInstanceName As String = String.Empty

        'Initialize values
        bRes = True

        ' If the backend matches neither option, lbln_Open stays False and the method returns the
        ' default True.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            lobj_Connection = CreateObject("ADODB.Connection")
            lbln_Open = OpenConnection(lobj_Connection, GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            lbln_Open = OpenDBConnectionEx(lobj_Connection, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            ' Only the SQL branch fills the prefix. On MDB it stays empty, so the query below
            ' names the bare table.
            lstrInstanceName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        If lbln_Open = True Then

            lobj_Recordset = CreateObject("ADODB.Recordset")
            ' The report name and enum flag are wrapped by Quotes before being joined into the SQL
            ' text. With a prefix of "X_" the table becomes [X_tblHostsListForObjectEnum].
            lobj_Recordset = lobj_Connection.Execute("Select count(*) as FldCount from [" & lstrInstanceName & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(pReportName) & " And [Enum Object Type] = " & Quotes(pEnumFlag))

            ' ADO State is a bit field and a nonzero value counts as True here, so the count is
            ' read only when the recordset is open.
            If lobj_Recordset.state Then
                If lobj_Recordset("FldCount").Value = 0 Then
                    bRes = False
                End If
            End If

            ' Each backend has its own close helper, and the connection must be closed with the
            ' one matching how it was opened.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(lobj_Connection)
            Else
                CloseDBConnectionEx(lobj_Connection)
            End If

        End If

        HasEnumerationEntry = bRes
        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Function
    'Purpose      : This procedure checks whether the host names are mapped to a domain or not
    '
    'Parameters   : ByRef pReportName As String ,report name which is stored in db
    '               ByRef pEnumFlag As String, enumeration flag for the hosts which can be either dc or exchange server
    '               ByRef pScheduleName As String, schedule name of the selected schedule for which the existence of the hosts is checked
    '               ByVal lstrInstanceName As String, table prefix of the status table
    '
    'Returns      : bResult
    'Functionality: Returns result as true if the host names are not mapped to a domain otherwise returns false
    Private Function HasMissingHostStatus(ByRef pReportName As String, ByRef pEnumFlag As String, ByRef pScheduleName As String, ByVal lstrInstanceName As String) As Boolean
        Dim lobj_Connection As Object = Nothing
        Dim lobj_Recordset As Object = Nothing
        Dim lbln_Open As Boolean = False

        Dim lbln_DataExists As Boolean = False

        ' Defaults to False. It becomes True only when some host row has no matching status row.
        HasMissingHostStatus = False

        Dim sDomainName As String
        Dim lstrTableResName As String = String.Empty

        Dim lstrHostName As String

        ' The domain is the text after the first "-" in the flag, so "Exch-CORP" gives "CORP".
        ' When there is no "-", InStr returns 0, Mid starts at 1 and the whole flag is used.
        sDomainName = VB.Mid(pEnumFlag, InStr(pEnumFlag, "-") + 1)

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            lobj_Connection = CreateObject("ADODB.Connection")
            lbln_Open = OpenConnection(lobj_Connection, GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            lbln_Open = OpenDBConnectionEx(lobj_Connection, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            ' This prefix applies only to the host-list query. The tblStatus lookup uses the
            ' lstrInstanceName argument instead.
            lstrTableResName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        If lbln_Open = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                lobj_Recordset = CreateObject("ADODB.Recordset")
                lbln_DataExists = OpenRecordSet(lobj_Recordset, "Select * from [tblHostsListForObjectEnum] where [Report Name] = " & Quotes(pReportName) & " And [Enum Object Type] = " & Quotes(pEnumFlag), lobj_Connection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                ' On MDB the status-table prefix argument is cleared, so the tblStatus lookup
                ' below always uses the bare table name.
                lstrInstanceName = String.Empty
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                lbln_DataExists = OpenRecordsetEx(lobj_Connection, lobj_Recordset, "Select * from [" & lstrTableResName & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(pReportName) & " And [Enum Object Type] = " & Quotes(pEnumFlag))
            End If

            If lbln_DataExists = True Then
                ' Checks the hosts in order and stops at the first host that lacks a status row.
                Do While Not lobj_Recordset.EOF
                    lstrHostName = lobj_Recordset("Host Name").Value
                    ' InStr gives the position of the backslash, and any nonzero position counts
                    ' as True. For example, "CORP\DC01" becomes "DC01".
                    If InStr(lstrHostName, "\") Then
                        lstrHostName = VB.Mid(lstrHostName, InStr(lstrHostName, "\") + 1)
                    End If

                    ' Status rows store the source as a UNC-style "\\host" and the domain in
                    ' ReportName. HasData is also handed the schedule name.
                    If Not HasData("Select * from [" & lstrInstanceName & "tblStatus] where [Src] = " & Quotes("\\" & lstrHostName) & "  And [ReportName] = " & Quotes(sDomainName), pScheduleName) Then
                        HasMissingHostStatus = True
                        ' Leaving the loop skips MoveNext, but the recordset and connection below
                        ' are still closed.
                        Exit Do
                    End If

                    lobj_Recordset.MoveNext()
                Loop

                ' The recordset is closed only when it was opened with data, and the connection is
                ' closed in either case.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(lobj_Recordset, True)
                Else
                    CloseRecordsetEx(lobj_Recordset)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(lobj_Connection)
            Else
                CloseDBConnectionEx(lobj_Connection)
            End If
        End If

    End Function

    'Purpose      : This procedure loads the list of hosts selected for enumeration
    '
    'Parameters   : ByRef pReportName As String ,report name which is stored in db
    '               ByRef pEnumFlag As String, enumeration flag for the hosts which can be either dc or exchange server
    '
    'Returns      : none
    'Functionality: Get list of hosts selected for enumeration.
    Private Sub LoadHostNames(ByRef pReportName As String, ByRef pEnumFlag As String)
        Dim lbln_EOF As Boolean
        Dim lint_Count As Short
        Dim lstr_Hosts() As String

        Dim lobj_Connection As Object = Nothing
        Dim lobj_Recordset As Object = Nothing
        Dim lbln_Open As Boolean = False

        Dim lbln_DataExists As Boolean = False

        Dim lobjEnumerator As Enumerator

        Dim lstrHostName As String

        Dim lstrInstanceName As String = String.Empty


        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            lobj_Connection = CreateObject("ADODB.Connection")
            lbln_Open = OpenConnection(lobj_Connection, GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            lbln_Open = OpenDBConnectionEx(lobj_Connection, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            lstrInstanceName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        ' The enumerator is created whether or not the connection opens, and it is released at the
        ' end of the method.
        lobjEnumerator = New Enumerator

        If lbln_Open = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                lobj_Recordset = CreateObject("ADODB.Recordset")
                lobj_Recordset.CursorLocation = 3
                lbln_DataExists = OpenRecordSet(lobj_Recordset, "Select * from [tblHostsListForObjectEnum] where [Report Name] = " & Quotes(pReportName) & " And [Enum Object Type] = " & Quotes(pEnumFlag), lobj_Connection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                lbln_DataExists = OpenRecordsetEx_WithLocation(lobj_Connection, lobj_Recordset, "Select * from [" & lstrInstanceName & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(pReportName) & " And [Enum Object Type] = " & Quotes(pEnumFlag), CursorLocation.adUseClient)
            End If

            If lbln_DataExists = True Then
                lbln_EOF = lobj_Recordset.EOF
                If lbln_EOF = False Then
                    ' The shared data handler gets the "Reports" resource and the user-groups tab
                    ' before it is handed to the enumerator. The Enumerator tables are then
                    ' checked for the active backend. This happens only when at least one host row
                    ' exists.
                    GObj_DataHandler.GStr_Resource = "Reports"
                    GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
                    lobjEnumerator.GObj_DataHandler = GObj_DataHandler
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        GObj_DataHandler.CheckDb("Enumerator")
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        GObj_DataHandler.CheckSQLDBTables("Enumerator")
                    End If
                    ' Sized from the row count, so 3 rows give slots 0 to 2. lint_Count starts at
                    ' 0 and advances once per row, which keeps the writes below inside the array.
                    ReDim lstr_Hosts(lobj_Recordset.recordcount - 1)
                End If

                Do While Not lobj_Recordset.EOF
                    lstrHostName = lobj_Recordset("Host Name").Value
                    If InStr(lstrHostName, "\") Then
                        lstrHostName = VB.Mid(lstrHostName, InStr(lstrHostName, "\") + 1)
                    End If
                    ' Host names are stored in recordset order with any "DOMAIN\" part already
                    ' removed.
                    lstr_Hosts(lint_Count) = lstrHostName
                    lint_Count = lint_Count + 1
                    lobj_Recordset.MoveNext()
                Loop

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(lobj_Recordset, True)
                Else
                    CloseRecordsetEx(lobj_Recordset)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(lobj_Connection)
            Else
                CloseDBConnectionEx(lobj_Connection)
            End If
        End If

        lobjEnumerator = Nothing
        lstr_Hosts = Nothing

    End Sub
    'Purpose      : This procedure load selected user names and group names
    '
    'Parameters   : ByRef plvw_SelectedAccounts As ListView,ByRef pReportName As String,ByRef pIniFileName As String
    '
    'Returns      : none
    'Functionality: Load selected user names and group names
    Private Sub LoadHostsByGroup(ByRef plvw_SelectedAccounts As ListView, ByRef pReportName As String, ByRef pIniFileName As String)
        ' With On Error Resume Next, any runtime error in this method moves on to the next
        ' statement instead of reaching the caller.
        On Error Resume Next

        Dim lstr_WhereString As String = String.Empty
        Dim lstrHostName As String = String.Empty

        Dim lobj_Connection As Object = Nothing
        Dim lobj_Recordset As Object = Nothing
        Dim lbln_Open As Boolean = False, lbln_EOF As Boolean = False
        Dim LstrInstanceName As String = String.Empty

        ' Builds a comma-separated list of quoted account types from the checked boxes. With User
        ' and the global group checked, it reads "'User','<global group text>'".
        If Me.chkUser.CheckState = Windows.Forms.CheckState.Checked Then
            lstr_WhereString = lstr_WhereString & "'User',"
        End If

        If Me.chkGlobalGroup.CheckState = Windows.Forms.CheckState.Checked Then
            lstr_WhereString = lstr_WhereString & "'" & chkGlobalGroup.Text & "',"
        End If

        If Me.chkLocalGroup.CheckState = Windows.Forms.CheckState.Checked Then
            lstr_WhereString = lstr_WhereString & "'" & chkLocalGroup.Text & "',"
        End If

        ' Cuts the single trailing comma left after the last entry was appended.
        If ISEmpty(lstr_WhereString) = False Then
            lstr_WhereString = VB.Left(lstr_WhereString, Len(lstr_WhereString) - 1)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            lobj_Connection = CreateObject("ADODB.Connection")
            lbln_Open = OpenConnection(lobj_Connection, GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            lbln_Open = OpenDBConnectionEx(lobj_Connection, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            LstrInstanceName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        If lbln_Open = True Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                lobj_Recordset = CreateObject("ADODB.Recordset")
                ' The enum type is fixed to "Reports-Enumeration-UserGroups", the same tab name
                ' LoadHostNames sets on the data handler.
                lbln_EOF = OpenRecordSet(lobj_Recordset, "Select * from [tblHostsListForObjectEnum] where [Report Name] = " & Quotes(pReportName) & " And [Enum Object Type] = " & Quotes("Reports-Enumeration-UserGroups"), lobj_Connection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                lbln_EOF = OpenRecordsetEx(lobj_Connection, lobj_Recordset, "Select * from [" & LstrInstanceName & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(pReportName) & " And [Enum Object Type] = " & Quotes("Reports-Enumeration-UserGroups"))
            End If

            ' lbln_EOF holds the open helper's result, the same result the other methods keep in
            ' lbln_DataExists. It is not an end-of-file flag.
            If lbln_EOF = True Then
                ' Each host row has its "DOMAIN\" part stripped in turn until the recordset is
                ' exhausted.
                Do While Not lobj_Recordset.EOF
                    lstrHostName = lobj_Recordset("Host Name").Value
                    If InStr(lstrHostName, "\") <> 0 Then
                        lstrHostName = VB.Mid(lstrHostName, InStr(lstrHostName, "\") + 1)
                    End If

                    lobj_Recordset.MoveNext()
                Loop

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(lobj_Recordset, True)
                Else
                    CloseRecordsetEx(lobj_Recordset)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(lobj_Connection)
            Else
                CloseDBConnectionEx(lobj_Connection)
            End If
        End If


        ' Sets the remove button from the item count of lvwSelectedAccounts.
        UpdateRemoveButtonState()

    End Sub
    'Purpose      : This procedure loads selected users and groups from a database
    '
    'Parameters   : ByRef plvw_SelectedAccounts As ListView, ByRef pReportName As String
    '               , ByRef pIniFileName As String, pInstanceName As String
    '
    'Returns      : none
    'Functionality: Checks database type and stores the relevent values from db to the list view
    Private Sub LoadSelectedAccounts(ByRef plvw_SelectedAccounts As ListView, ByRef pReportName As String, ByRef pIniFileName As String, pInstanceName As String)
        Dim lobj_Connection As Object = Nothing
        Dim lobj_Recordset As Object = Nothing
        Dim lbln_Open As Boolean = False
        Dim bRes As Boolean = False


        ' Any exception is written to the log using Err.Number and Err.Description and is not
        ' rethrown. The list may then be left partly filled and the button state unchanged.
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                lobj_Connection = CreateObject("ADODB.Connection")
                ' Unlike the host-list methods, the connection source here is the pIniFileName
                ' argument on both backends.
                lbln_Open = OpenConnection(lobj_Connection, pIniFileName)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                lbln_Open = OpenDBConnectionEx(lobj_Connection, pIniFileName)
            End If


            If lbln_Open = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    lobj_Recordset = CreateObject("ADODB.Recordset")
                    bRes = OpenRecordSet(lobj_Recordset, "Select * from [tblAccountsList] where [ReportID] = " & Quotes(pReportName), lobj_Connection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    ' The instance prefix is applied only on SQL. The MDB query names the bare
                    ' table.
                    bRes = OpenRecordsetEx(lobj_Connection, lobj_Recordset, "Select * from [" & pInstanceName & "tblAccountsList] where [ReportID] = " & Quotes(pReportName))
                End If

                If bRes = True Then
                    Do While Not lobj_Recordset.EOF
                        ' A name that ListItemPresent already finds in the list is skipped, so
                        ' repeated rows or repeated loads add each account once.
                        If Not ListItemPresent(plvw_SelectedAccounts, lobj_Recordset("Account Name").Value.ToString) Then
                            ' The item key is the lower-cased account name and the text is the
                            ' name as stored. The server name goes into Tag, so "CORP\Alice" gets
                            ' the key "corp\alice".
                            plvw_SelectedAccounts.Items.Add(LCase(lobj_Recordset("Account Name").Value), lobj_Recordset("Account Name").Value, "").Tag = lobj_Recordset("ServerName").Value
                        End If

                        lobj_Recordset.MoveNext()
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(lobj_Recordset, True)
                    Else
                        CloseRecordsetEx(lobj_Recordset)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(lobj_Connection)
                Else
                    CloseDBConnectionEx(lobj_Connection)
                End If

            End If

            ' The remove button is enabled only when the list has at least one item, whether or
            ' not anything was loaded this time.
            If plvw_SelectedAccounts.Items.Count > 0 Then
                cmdRemoveAccntFromList.Enabled = True
            Else
                cmdRemoveAccntFromList.Enabled = False
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "LoadSelectedAccountsFromDB")
        End Try

    End Sub
    'Purpose      : This procedure saves the selected accounts for each host of the report
    '
    'Parameters   : ByVal pScheduleName As String,ByVal pReportName As String,ByVal pIniFileName As String,ByVal pInstanceName As String
    '
    'Returns      : none
    'Functionality: Save selected accounts
    Private Sub SaveSelectedAccounts(ByVal pScheduleName As String, ByVal pReportName As String, ByVal pIniFileName As String, ByVal pInstanceName As String)
        Dim lobj_Connection As Object = Nothing
        Dim lobj_Recordset As Object = Nothing
        Dim lbln_Open As Boolean = False
        Dim bRes As Boolean = False

        Dim lstrHostName As String = Nothing

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            lobj_Connection = CreateObject("ADODB.Connection")
            lbln_Open = OpenConnection(lobj_Connection, pIniFileName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            lbln_Open = OpenDBConnectionEx(lobj_Connection, pIniFileName)
        End If

        If lbln_Open = True Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                lobj_Recordset = CreateObject("ADODB.Recordset")
                ' There is no enum-type filter, so every host row of the report is returned,
                ' across all object types.
                bRes = OpenRecordSet(lobj_Recordset, "Select * from [tblHostsListForObjectEnum] where [Report Name] = " & Quotes(pReportName), lobj_Connection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                bRes = OpenRecordsetEx(lobj_Connection, lobj_Recordset, "Select * from [" & pInstanceName & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(pReportName))
            End If

            If bRes = True Then
                Do While Not lobj_Recordset.EOF
                    lstrHostName = lobj_Recordset("Host Name").Value

                    ' The whole selected-accounts list is saved once per host row, so two host
                    ' rows mean two calls. The host name is passed as stored, including any
                    ' "DOMAIN\" part.
                    SaveAccountsList(lvwSelectedAccounts, pScheduleName, pReportName, lstrHostName, pIniFileName, pInstanceName)

                    lobj_Recordset.MoveNext()
                Loop

                ' ReuseEnumeration is set from the include-disabled check box and saved only when
                ' the host query succeeded.
                My.Settings.ReuseEnumeration = Me.IncludeDisabledCheckBox.Checked
                My.Settings.Save()
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(lobj_Recordset, True)
                Else
                    CloseRecordsetEx(lobj_Recordset)
                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(lobj_Connection)
            Else
                CloseDBConnectionEx(lobj_Connection)
            End If

        End If
    End Sub
    'Purpose      : This procedure add the selected item in the listview with its existing subitem value.
    '
    'Parameters   : ByRef plvwDest As ListView, ByRef lsi As ListViewItem
    '
    'Returns      : none
    'Functionality: Add the selected item in the listview with its existing subitem value.
    Private Sub AddListItemWithSubItem(ByRef plvwDest As ListView, ByRef lsi As ListViewItem)
        Dim lsiNew As ListViewItem

        ' The copy keeps the source item's Name as its key and its Text, with an empty image key.
        lsiNew = plvwDest.Items.Add(lsi.Name, lsi.Text, "")

        ' A newly added item normally has only subitem 0, which is its own text, so the Else
        ' branch usually runs. The source item must have a subitem at index 1, or reading
        ' SubItems(1) throws.
        If lsiNew.SubItems.Count > 1 Then
            lsiNew.SubItems(1).Text = lsi.SubItems(1).Text
        Else
            ' The second column's text is copied into a new subitem with no owner, placed at index
            ' 1.
            lsiNew.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, lsi.SubItems(1).Text))
        End If
    End Sub
    'Purpose      : This procedure enables the remove button if the listview contains items
    '
    'Parameters   : 
    '
    'Returns      : none
    'Functionality: Enables or disables the remove button.
    Private Sub UpdateRemoveButtonState()

        ' Uses the same item-count rule as LoadSelectedAccounts, so both places leave the button
        ' in the same state for the same list.
        If lvwSelectedAccounts.Items.Count > 0 Then
            cmdRemoveAccntFromList.Enabled = True
        Else
            cmdRemoveAccntFromList.Enabled = False
        End If

    End Sub

End Class
End Namespace
