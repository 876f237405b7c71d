' Loads SQL query results into a grid and saves account lists from list views into the
' BRtblAccountsList table. FillDGridSQL fills a DataSet and closes the connection. It then builds
' columns either from the result or from a tab-separated header string, and copies rows cell by
' cell. During the copy, window repaints are locked, and the main form's progress bar and message
' label show progress. Both save routines follow one pattern: call ZapSQLTable with the report's
' ID, open an empty recordset on the table, and add one record per list item.
' OpenOLEDBSQLConnection opens a Jet OLE DB connection to a file path and returns success as a
' Boolean.
#Region " Imports "

Imports System.Data.OleDb
Imports System.Data.SqlClient

#End Region

Namespace ReportScheduling
Partial Module DomainTreeHelpers

#Region " Methods "

    ''' <summary>
    ''' Fills Grd from AStr_Query, run over the connection that OpenSQLConnection opens. When
    ''' blnClearGrid is False, the existing columns are kept and new rows are appended after the
    ''' current last row. Errors go to ErrHandler, which resumes at the next statement, so a failure
    ''' part-way leaves a partly filled grid instead of ending the method.
    ''' </summary>
    Public Sub FillDGridSQL(ByRef Grd As Object, ByRef AStr_Query As String, _
        ByRef AStr_DbFullPath As String, Optional ByRef AStr_GrdHeader As String = "", _
        Optional ByRef blnMergeCol2 As Boolean = False, _
        Optional ByRef blnClearGrid As Boolean = True)

        On Error GoTo ErrHandler
        Dim _SqIntCnt As Short
        Dim _IntCnt As Integer
        Dim _Connection As SqlConnection = Nothing
        Dim _DataAdapter As SqlDataAdapter = Nothing
        Dim _StrTemp As String = String.Empty
        Dim _MasterSet As DataSet = Nothing
        Dim _ObjAcl As Object = Nothing
        Dim tmpObj As New Object
        Dim Row As DataRow
        Dim blnIsUserName As Boolean
        Dim blnIsSec As Boolean
        Dim strHeader() As String = Nothing
        Dim grd1 As NTFSMANAGER.VssProgressControl = Nothing
        Dim bln_isSame As Boolean

        Grd.Parent.Refresh()

        If OpenSQLConnection(_Connection, "") Then

            _DataAdapter = New SqlDataAdapter(AStr_Query, _Connection)
            _MasterSet = New DataSet()

            'Dont repaint when populating grid with stuff. CRITICAL, because if the grid repaints with every addition of a row, it takes
            ' a huge amount of time for big data sets and may generate a stack overflow error.
            LockWindowUpdate(Grd.Handle.ToInt32)
            ' The connection is closed straight after Fill, so everything below works only on the
            ' in-memory DataSet.
            _DataAdapter.Fill(_MasterSet, "ResultTable")
            _DataAdapter = Nothing
            CloseSQLConnection(_Connection, True)

            My.Forms.MainForm.ShowPbar()
            ' The progress control is created only when there are rows. With zero rows the row
            ' loop never runs, so the Nothing grd1 is never used.
            If _MasterSet.Tables("ResultTable").Rows.Count > 0 Then
                My.Forms.MainForm.MessageLabel.Text = "Displaying details"

                grd1 = New NTFSMANAGER.VssProgressControl
                grd1.Initialize()
                grd1.Maximum = _MasterSet.Tables("ResultTable").Rows.Count
            End If
            With Grd
                blnIsUserName = False
                blnIsSec = False

                If blnClearGrid Then
                    ' Removing all columns first keeps headers from an earlier query from
                    ' lingering.
                    .ColumnCount = 0 'clear old headers
                End If

                If blnClearGrid Then
                    If ISEmpty(AStr_GrdHeader) Then
                        .ColumnCount = _MasterSet.Tables("ResultTable").Columns.Count 'set headers from the result columns
                    Else
                        .ColumnCount = Occurs(AStr_GrdHeader, vbTab) + 1
                    End If

                    If ISEmpty(AStr_GrdHeader) Then
                        For _IntCnt = 0 To .ColumnCount - 1
                            .Columns(_IntCnt).HeaderText = _MasterSet.Tables("ResultTable").Columns(_IntCnt).Caption
                            ' In the two Resources tabs, this records whether "User Name" or
                            ' "Security" columns exist, which later decides whether each row is
                            ' checked for "Same as parent".
                            If StartupHelpers.GObj_DataHandler.GStr_Tab = "Resources-Folders" Or StartupHelpers.GObj_DataHandler.GStr_Tab = "Resources-Files" Then
                                If blnIsUserName = False Then
                                    blnIsUserName = (_MasterSet.Tables("ResultTable").Columns(_IntCnt).Caption = "User Name")
                                End If
                                If blnIsSec = False Then
                                    blnIsSec = (_MasterSet.Tables("ResultTable").Columns(_IntCnt).Caption = "Security")
                                End If
                            End If
                        Next
                    Else
                        strHeader = AStr_GrdHeader.Split(vbTab)
                        ' The first split field is skipped and this overrides the count set above.
                        ' For example, "\tName\tSize" splits into "", "Name" and "Size", giving
                        ' two columns headed Name and Size.
                        .ColumnCount = strHeader.GetLength(0) - 1
                        For _SqIntCnt = 1 To strHeader.GetLength(0) - 1
                            .Columns(_SqIntCnt - 1).HeaderText = strHeader(_SqIntCnt)
                        Next
                    End If
                End If

                ' Without the blank new-row entry, RowCount - 1 below always points at the row
                ' just added.
                .AllowUserToAddRows = False

                For Each Row In _MasterSet.Tables("ResultTable").Rows
                    My.Forms.MainForm.MessageLabel.Text = "Displayed " & grd1.Value & " of " & grd1.Maximum
                    .RowCount += 1
                    bln_isSame = False
                    If StartupHelpers.GObj_DataHandler.GStr_Tab = "Resources-Folders" Or StartupHelpers.GObj_DataHandler.GStr_Tab = "Resources-Files" Then
                        If blnIsUserName = True Then
                            bln_isSame = (Row("User Name") = "Same as parent")
                        End If
                        If blnIsSec = True Then
                            ' When both columns exist, the Security value wins because it is
                            ' tested second.
                            bln_isSame = (Row("Security") = "Same as parent")
                        End If
                    End If

                    'this is to fill in values inside Grid
                    For _IntCnt = 0 To .ColumnCount - 1
                        ' Values are copied by position, so the query's column order must match
                        ' the header order.
                        .Rows(.RowCount - 1).Cells(_IntCnt).Value = CStr(Nvl(Row(_IntCnt), ""))
                        ' The cell to the right of a "Sub-Folders" column is set bold when the row
                        ' reads "Same as parent", and regular otherwise. It is styled through
                        ' CurrentCell, which also moves the grid's selection there.
                        If .Columns(_IntCnt).HeaderText = "Sub-Folders" Then

                            .CurrentCell = .Rows(.RowCount - 1).Cells(_IntCnt + 1)
                            If bln_isSame = True Then
                                .CurrentCell.Style.Font = New Font(System.Windows.Forms.Control.DefaultFont, FontStyle.Bold)
                            Else
                                .CurrentCell.Style.Font = New Font(System.Windows.Forms.Control.DefaultFont, FontStyle.Regular)
                            End If
                        End If
                    Next
                    grd1.Increment()
                Next
                ' Repainting is released only after every row is added; ErrHandler releases it
                ' too.
                LockWindowUpdate(0)
            End With
        End If


        Grd.Refresh()

        If (Grd.RowCount = 2 And Not (StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports")) Then ' Means only one row and no details is available
            Grd.ColumnHeadersVisible = True
        End If

        ' Every branch here leaves the column headers visible, whatever the row count or resource.
        If (Grd.RowCount >= 1 And StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports") Then
            Grd.ColumnHeadersVisible = True
        Else
            If (Grd.RowCount >= 1) Then
                Grd.ColumnHeadersVisible = True
            Else
                Grd.ColumnHeadersVisible = True
            End If
        End If

        My.Forms.MainForm.HidePbar()
        CloseSQLConnection(_Connection, True)


        If _DataAdapter IsNot Nothing Then
            _DataAdapter.Dispose()
            _DataAdapter = Nothing
        End If
        If _MasterSet IsNot Nothing Then
            _MasterSet.Dispose()
            _MasterSet = Nothing
        End If
        If strHeader IsNot Nothing Then
            strHeader = Nothing
        End If
        grd1 = Nothing
        Exit Sub
ErrHandler:
        ' Each error is logged and shown with its number and description, then execution resumes
        ' after the failing statement. Repainting is unlocked first so the grid is not left
        ' frozen.
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "FillDGridSQL")
        LockWindowUpdate(0&)
        If Err.Number <> 0 Then
            MsgBox(Err.Number & vbTab & Err.Description)
            If Err.Number = 3265 Then
                Resume Next
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "FillGridSQL")
            Resume Next
        End If
        LockWindowUpdate(0)
        CloseSQLConnection(_Connection, True)
    End Sub
    ''' <summary>
    ''' Returns True only when the Jet OLE DB connection to the file at DataSource opens; any
    ''' exception gives False. On failure, dbConnection still holds the new, unopened connection, so
    ''' callers should test the result, not the reference.
    ''' </summary>
    Public Function OpenOLEDBSQLConnection(ByRef dbConnection As OleDbConnection, ByVal DataSource As String) As Boolean
        Try
            OpenOLEDBSQLConnection = False
            dbConnection = New OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " & DataSource)
            dbConnection.Open()
            OpenOLEDBSQLConnection = True
        Catch ex As Exception
            OpenOLEDBSQLConnection = False
        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This routine will save the list of accounts added in the accounts information tab 
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub SaveAccountsListSQL(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)
        Dim _IntCnt As Integer
        Dim objRecordset As Object = Nothing
        Dim _ObjConn As Object = Nothing
        Dim strTemp As String = String.Empty

        Try
            ' ZapSQLTable is called with this report's ID before any record is added, and it runs
            ' even if the connection below fails to open.
            ZapSQLTable("[BRtblAccountsList]", strDBName, "[ReportID] = " & Quotes(strReportID))

            If (OpenDBConnectionEx(_ObjConn, strDBName)) Then
                ' "where 1=2" matches no rows, so the recordset opens empty and serves only to add
                ' records with the table's columns.
                If (OpenRecordsetEx(_ObjConn, objRecordset, "Select * from [BRtblAccountsList] where 1=2")) Then
                    For _IntCnt = 0 To objListView.Items.Count - 1
                        objRecordset.AddNew()
                        ' A blank or all-space task name leaves TaskName unset in the new record.
                        If Not ISEmpty(Trim$(strTaskName)) Then
                            objRecordset("TaskName").Value = strTaskName
                        End If

                        ' Every record gets the same server name, strHostName.
                        objRecordset("ServerName").Value = strHostName
                        objRecordset("Account Name").Value = objListView.Items(_IntCnt).Text
                        objRecordset("ReportID").Value = strReportID
                        objRecordset.Update()
                    Next
                    CloseRecordsetEx(objRecordset)
                End If
                CloseDBConnectionEx(_ObjConn)
            End If
        Catch ex As Exception
            ' The failure is logged and the recordset and connection are closed, but the exception
            ' is not passed on, so the caller gets no sign that the save stopped.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "SaveAccountsListSQL")
            CloseRecordsetEx(objRecordset)
            CloseDBConnectionEx(_ObjConn)
        Finally
            objRecordset = Nothing
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This routine will save the list of accounts added for a Scan Profile. 
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub SaveAccountsListForScanProfileSQL(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        ' A failed statement is logged and stops the save; rows added before it remain saved, and
        ' the error reaches the caller once the connection is released.
        On Error GoTo ErrHandler
        Dim _IntCnt As Integer
        Dim objRecordset As Object = Nothing
        Dim _ObjConn As Object = Nothing

        ' As in SaveAccountsListSQL, ZapSQLTable runs for this report's ID before the connection
        ' is opened.
        ZapSQLTable("[BRtblAccountsList]", strDBName, "[ReportID] = " & Quotes(strReportID))

        If (OpenDBConnectionEx(_ObjConn, strDBName)) Then
            If (OpenRecordsetEx(_ObjConn, objRecordset, "Select * from [BRtblAccountsList] where 1=2")) Then
                For _IntCnt = 0 To objListView.Items.Count - 1
                    objRecordset.AddNew()
                    If Not ISEmpty(Trim$(strTaskName)) Then
                        objRecordset("TaskName").Value = strTaskName
                    End If
                    Dim strServerName As String = String.Empty
                    ' An item without a second subitem, or with an empty Tag, gives an empty server
                    ' name.
                    If objListView.Items(_IntCnt).SubItems.Count > 1 Then strServerName = CStr(objListView.Items(_IntCnt).SubItems(1).Tag)
                    If Not String.IsNullOrEmpty(strServerName) Then
                        ' For example, "\\HOST01" is stored as "HOST01"; a name without the
                        ' leading backslashes is stored unchanged.
                        If strServerName.StartsWith("\\") Then
                            strServerName = strServerName.Remove(0, 2)
                        End If
                    End If
                    objRecordset("ServerName").Value = strServerName
                    objRecordset("Account Name").Value = objListView.Items(_IntCnt).Text
                    objRecordset("ReportID").Value = strReportID
                    objRecordset.Update()
                Next
                CloseRecordsetEx(objRecordset)
            End If
            CloseDBConnectionEx(_ObjConn)
        End If
        objRecordset = Nothing
        Exit Sub
ErrHandler:
        ' The exception is captured before the logging and closing calls, which may reset Err, so
        ' the one thrown is the original error.
        Dim exSave As Exception = Err.GetException()
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "SaveAccountsListForScanProfileSQL")
        CloseRecordsetEx(objRecordset)
        CloseDBConnectionEx(_ObjConn)
        Throw exSave
    End Sub

#End Region

End Module
End Namespace
