' Loads query results from a Jet OLE DB file or a SQL Server database into a DataSet, then either
' hands them to a report viewer component or copies them row by row into a grid.
' ShowReportViewerEX picks the backend from ADConnectionManager.BackEndDatabase, renames columns
' from a tab-separated list, adds header lines, and loads the viewer or shows its export dialog.
' FillDGrid reads only through OLE DB, sizes grid columns from the result or a header string, and
' advances a progress control per row. Both freeze painting with LockWindowUpdate and afterwards
' release it and call CloseOLEDBConnection, which pairs with OpenOLEDBConnection through a ByRef
' connection variable.
Imports System.Data.OleDb
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.IO.Path
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports NTFSManagerCommon
Imports NTFSMANAGER


Namespace ReportScheduling
Partial Module DomainTreeHelpers

#Region "Report related Function"
    ''' <summary>
    ''' Returns True only when the whole chain succeeds: the connection opens, the fill works, the
    ''' report is created, and the viewer loads. In export mode the export dialog must also return
    ''' True. Int_Counter carries the result: -1 becomes True in Finally, and 0 becomes False.
    ''' </summary>
    Public Function ShowReportViewerEX(ByVal ObjFrm As Object, ByVal strQuery As String, ByVal strDBFullPath As String, ByVal iReportViewerShowType As NTFSManagerCommon.ReportViewerShowTypeEnum, Optional ByVal FieldDisplayName As String = "", Optional ByVal strDomainName As String = "Nothing", Optional ByVal strHostName As String = "Nothing", Optional ByVal IsPermissionReport As Boolean = False, Optional ByVal ReportGeneratedDate As String = Nothing) As Boolean
        Dim dbConnectsql As SqlConnection = Nothing
        Dim MyDataAdapter As OleDbDataAdapter = Nothing
        Dim MyDataAdaptersql As SqlDataAdapter = Nothing
        Dim str_SQL As String = String.Empty

        Dim Ds As DataSet = Nothing
        Dim dbConnect As OleDbConnection = Nothing
        Dim objReportViewer As Object = Nothing
        Dim ColumnName As Object = New System.Object
        Dim objReport As Pelvera.ReportViewer.Manager.Main = Nothing

        Dim GStr_Items As String = ""

        Dim aarr_Str() As String = Nothing
        Dim Bln_DBopen As Boolean = False
        Dim Int_Counter As Short = 0
        Dim i As Integer
        Dim blnDemo As Boolean
        Dim IsFullLicence As Boolean

        Try
            If gVssEvalType = mGlob.VSSEvalType.VssEvalTypeEval Then
                blnDemo = True
            Else
                blnDemo = False
            End If

            ' ObjFrm is late-bound, so it must expose ReportHeaderName and Handle. The header name
            ' is read even when the query is empty.
            GStr_Items = ObjFrm.ReportHeaderName

            ' An empty query leaves before the cursor or painting lock is touched, and Finally
            ' still runs, so the result is False.
            If ISEmpty(strQuery) = True Then Exit Function

            Cursor.Current = Cursors.WaitCursor

            ' Painting of the form stays frozen until LockWindowUpdate(0), which both the normal
            ' path and the Catch block call.
            LockWindowUpdate(ObjFrm.Handle.ToInt32)

            ' Permission reports always read the Jet file at strDBFullPath, whatever backend is
            ' configured.
            If IsPermissionReport = False Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                    Bln_DBopen = OpenOLEDBConnection(dbConnect, strDBFullPath)

                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                    ' The SQL branch ignores strDBFullPath and passes an empty string to
                    ' OpenSQLConnection.
                    Bln_DBopen = OpenSQLConnection(dbConnectsql, "")

                End If
            Else
                Bln_DBopen = OpenOLEDBConnection(dbConnect, strDBFullPath)
            End If
            ' If no connection opened, no DataSet is built and Int_Counter stays 0, so the
            ' function returns False.
            If Bln_DBopen = True Then
                If IsPermissionReport = False Then

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        MyDataAdapter = New OleDbDataAdapter(strQuery, dbConnect)
                        Ds = New DataSet
                        MyDataAdapter.Fill(Ds, "ResultTable")

                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                        MyDataAdaptersql = New SqlDataAdapter(strQuery, dbConnectsql)
                        Ds = New DataSet
                        MyDataAdaptersql.Fill(Ds, "ResultTable")

                    End If
                Else
                    MyDataAdapter = New OleDbDataAdapter(strQuery, dbConnect)
                    Ds = New DataSet
                    MyDataAdapter.Fill(Ds, "ResultTable")
                End If
                ' The SQL connection is closed as soon as the fill is done, while the OLE DB
                ' connection stays open until after the report is handled.
                If IsPermissionReport = False Then


                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        MyDataAdaptersql = Nothing
                        CloseSQLConnection(dbConnectsql, True)
                    End If
                End If
                Err.Clear()
                ' Element 0 of the tab-split list is skipped and element i names column i-1. For
                ' example, "x<TAB>Name<TAB>Size" renames columns 0 and 1 to Name and Size. More
                ' names than columns raises an error, which goes to Catch.
                If ISEmpty(FieldDisplayName) = False Then

                    aarr_Str = FieldDisplayName.Split(vbTab)
                    For i = 1 To aarr_Str.GetLength(0) - 1
                        Ds.Tables("ResultTable").Columns(i - 1).ColumnName = aarr_Str(i)
                    Next
                End If
                ' The constructor's sixth argument receives the negation of mGlob.GB_FullVersion.
                If mGlob.GB_FullVersion = True Then
                    IsFullLicence = False
                Else
                    IsFullLicence = True
                End If
                ' The two constructor calls differ only in the ninth and tenth Booleans: True,
                ' False in window mode and False, True otherwise.
                If iReportViewerShowType = NTFSManagerCommon.ReportViewerShowTypeEnum.ShowReportViewWindow Then
                    objReport = New Pelvera.ReportViewer.Manager.Main("NTFS Security Manager", "2.2", NTFS_AUDITOR, mGlob.CurrentPath("", False), mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True), IsFullLicence, mGlob.gstrLicenseDisplayName, 10, True, False, True, False)
                Else
                    objReport = New Pelvera.ReportViewer.Manager.Main("NTFS Security Manager", "2.2", NTFS_AUDITOR, mGlob.CurrentPath("", False), mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True), IsFullLicence, mGlob.gstrLicenseDisplayName, 10, False, True, True, False)
                End If

                ' Colons, slashes and equals signs become dashes, so "Users/Groups: A=B" becomes
                ' "Users-Groups- A-B".
                GStr_Items = GStr_Items.Replace(":", "-")
                GStr_Items = GStr_Items.Replace("/", "-")
                GStr_Items = GStr_Items.Replace("=", "-")
                objReport.AddReportHeader("Report Name", GStr_Items)
                If Not String.IsNullOrEmpty(ReportGeneratedDate) Then
                    objReport.AddReportHeader("Generated on", ReportGeneratedDate)
                End If
                ' "Nothing" here is the literal string default, not a null reference; a header is
                ' added unless both arguments still hold it, and an empty or default domain falls
                ' back to the server header.
                If Not (strDomainName = "Nothing" And strHostName = "Nothing") Then
                    If Not (strDomainName = "" Or strDomainName = "Nothing") Then
                        objReport.AddReportHeader("Domain ", strDomainName)
                    Else
                        objReport.AddReportHeader("Server ", strHostName)
                    End If
                End If
                If objReport.CreateReportUsingDataTable(Ds.Tables("ResultTable")) = True Then
                    If iReportViewerShowType = NTFSManagerCommon.ReportViewerShowTypeEnum.ShowReportViewWindow Then
                        If objReport.LoadReportViewer = True Then
                            Int_Counter = -1
                        End If
                    Else
                        If objReport.LoadReportViewer = True Then
                            If objReport.ShowExportDialog = True Then
                                Int_Counter = -1
                            End If
                        End If

                    End If
                End If
            End If
            ' CloseOLEDBConnection swallows its own exceptions, so calling it with Nothing, as on
            ' the SQL path, returns quietly.
            Call CloseOLEDBConnection(dbConnect)

            Call LockWindowUpdate(0)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "ShowReportViewerEx")
            LockWindowUpdate(0)
            Call CloseOLEDBConnection(dbConnect)
            CloseSQLConnection(dbConnectsql, True)
            Int_Counter = 0
        Finally
            objReport = Nothing
            ShowReportViewerEX = CBool(Int_Counter)
        End Try
    End Function


#End Region
#Region "FillDGrid"

    ''' <summary>
    ''' Grd is late-bound and used like a DataGridView. Errors jump to L0 instead of raising. When
    ''' blnClearGrid is False, the existing columns and headers are kept and the new rows are
    ''' appended.
    ''' </summary>
    Public Sub FillDGrid(ByRef Grd As Object, ByRef AStr_Query As String, ByRef AStr_DbFullPath As String, Optional ByRef AStr_GrdHeader As String = "", Optional ByRef blnMergeCol2 As Boolean = False, Optional ByRef blnClearGrid As Boolean = True)
        On Error GoTo L0

        Dim Int_Counter As Integer
        Dim aint_Rows As Int16
        Dim a_Obj As Object = New System.Object
        Dim adb_Connection As OleDbConnection = Nothing
        Dim aStr_dbConnection As String
        Dim mystr As String = String.Empty
        Dim adbr_DataAdapter As OleDbDataAdapter = Nothing
        Dim ads_DataSet As DataSet = Nothing
        Dim adr_Row As DataRow
        Dim objUserMsg As Object = Nothing

        Dim pbForm As NTFSMANAGER.VssProgressControl = Nothing
        Dim aarr_Str() As String = Nothing
        Dim aobj_Cell As DataGridView
        Dim loadUser As Boolean = False
        Dim loadSec As Boolean = False
        Dim IsParent As Boolean = False
        'Changes Done for to take effect in Permisson report.
        Grd.Parent.Refresh()

        ' If the connection fails to open, the filling is skipped, but the refresh, header and
        ' progress-bar steps below still run.
        If OpenOLEDBConnection(adb_Connection, AStr_DbFullPath) Then

            adbr_DataAdapter = New OleDbDataAdapter(AStr_Query, adb_Connection)
            ads_DataSet = New DataSet()
            Call LockWindowUpdate(Grd.Handle.ToInt32)
            adbr_DataAdapter.Fill(ads_DataSet, "ResultTable")
            MainForm.ShowPbar()
            ' pbForm is created only when there are rows. The row loop dereferences it, which is
            ' reached only when a row exists.
            If ads_DataSet.Tables("ResultTable").Rows.Count > 0 Then
                MainForm.MessageLabel.Text = "Displaying details"
                pbForm = New NTFSMANAGER.VssProgressControl
                pbForm.Initialize()
                pbForm.Maximum = ads_DataSet.Tables("ResultTable").Rows.Count
            End If
            With Grd
                loadUser = False
                loadSec = False
                If blnClearGrid = True Then
                    .ColumnCount = 0
                End If
                ' With a header string, the count set here is replaced below by the split length
                ' minus one. For example, "<TAB>A<TAB>B" splits into 3 items and gives 2 columns,
                ' A and B, because the leading item is skipped as in ShowReportViewerEX.
                If blnClearGrid = True Then
                    If ISEmpty(AStr_GrdHeader) Then
                        .ColumnCount = ads_DataSet.Tables("ResultTable").Columns.Count
                    Else
                        .ColumnCount = Occurs(AStr_GrdHeader, vbTab) + 1
                    End If
                    If ISEmpty(AStr_GrdHeader) Then
                        For Int_Counter = 0 To .ColumnCount - 1
                            .Columns(Int_Counter).HeaderText = ads_DataSet.Tables("ResultTable").Columns(Int_Counter).Caption
                            'Added since in user and Security all permission property value no need to fill 
                            If StartupHelpers.GObj_DataHandler.GStr_Tab = "Resources-Folders" Or StartupHelpers.GObj_DataHandler.GStr_Tab = "Resources-Files" Then
                                If loadUser = False Then
                                    loadUser = (ads_DataSet.Tables("ResultTable").Columns(Int_Counter).Caption = "User Name")
                                End If
                                If loadSec = False Then
                                    loadSec = (ads_DataSet.Tables("ResultTable").Columns(Int_Counter).Caption = "Security")
                                End If
                            End If
                        Next
                    Else
                        aarr_Str = AStr_GrdHeader.Split(vbTab)
                        .ColumnCount = aarr_Str.GetLength(0) - 1
                        For aint_Rows = 1 To aarr_Str.GetLength(0) - 1
                            .Columns(aint_Rows - 1).HeaderText = aarr_Str(aint_Rows)
                        Next
                    End If
                End If
                .AllowUserToAddRows = False
                ' Each data row adds one grid row and fills the first ColumnCount fields as
                ' strings, with null values shown as "". If the grid has more columns than the
                ' result, the extra index raises an error that the handler resumes past.
                For Each adr_Row In ads_DataSet.Tables("ResultTable").Rows
                    MainForm.MessageLabel.Text = "Displayed " & pbForm.Value & " of " & pbForm.Maximum
                    .RowCount = .RowCount + 1
                    IsParent = False
                    'Changes Done for to take effect in Permisson report.
                    If StartupHelpers.GObj_DataHandler.GStr_Tab = "Resources-Folders" Or StartupHelpers.GObj_DataHandler.GStr_Tab = "Resources-Files" Then
                        If loadUser = True Then
                            IsParent = (adr_Row("User Name") = "Same as parent")
                        End If
                        ' The Security test runs after the User Name test, so when both columns
                        ' exist, the Security value decides IsParent.
                        If loadSec = True Then
                            IsParent = (adr_Row("Security") = "Same as parent")
                        End If
                    End If
                    For Int_Counter = 0 To .ColumnCount - 1

                        .Rows(.RowCount - 1).Cells(Int_Counter).Value = CStr(Nvl(adr_Row(Int_Counter), ""))
                        ' The cell styled is the one after "Sub-Folders": bold when the row is
                        ' "Same as parent", regular otherwise. If "Sub-Folders" is the last
                        ' column, that index fails and the error handler resumes.
                        If .Columns(Int_Counter).HeaderText = "Sub-Folders" Then
                            .CurrentCell = .Rows(.RowCount - 1).Cells(Int_Counter + 1)
                            If IsParent = True Then
                                .CurrentCell.Style.Font = New Font(Control.DefaultFont, FontStyle.Bold)
                            Else
                                .CurrentCell.Style.Font = New Font(Control.DefaultFont, FontStyle.Regular)
                            End If
                        End If
                    Next

                    pbForm.Increment()
                Next
                LockWindowUpdate(0)
            End With
        End If
        Grd.Refresh()
        'Changes Done for to take effect in Permisson report.
        With Grd
            ' Every branch of this block sets ColumnHeadersVisible to True.
            If .RowCount = 2 And Not (StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports") Then
                If .RowCount > 1 Then
                    .ColumnHeadersVisible = True
                End If
            Else
                If (.RowCount >= 1) Then
                    .ColumnHeadersVisible = True
                Else '' to check row count is zero
                    .ColumnHeadersVisible = True
                End If
            End If
        End With
        MainForm.HidePbar()

        Call CloseOLEDBConnection(adb_Connection)

        ' The adapter and DataSet are disposed only after the grid has copied all the values it
        ' needs.
        If adbr_DataAdapter IsNot Nothing Then
            adbr_DataAdapter.Dispose()
            adbr_DataAdapter = Nothing
        End If

        If ads_DataSet IsNot Nothing Then
            ads_DataSet.Dispose()
            ads_DataSet = Nothing
        End If

        If aarr_Str IsNot Nothing Then
            aarr_Str = Nothing
        End If

        If pbForm IsNot Nothing Then
            pbForm = Nothing
        End If
        Exit Sub
' The error is logged and the paint lock released. Error 3265 resumes at the statement after the
' failing one; any other error is logged again and also resumed. The final unlock and close run
' only when Err.Number is 0.
L0:
        WriteToLog(Err.Number, Err.Description, "mGolb", "FillDGrid")
        LockWindowUpdate(CInt(IntPtr.Zero))
        If Err.Number Then

            If Err.Number = 3265 Then

                Resume Next

            End If

            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "FillGrid")
            Resume Next
        End If

        LockWindowUpdate(0)
        Call CloseOLEDBConnection(adb_Connection)
    End Sub

#End Region

#Region "Open Connection"


    ''' <summary>
    ''' An open connection is closed, disposed and cleared through ByRef, so the caller's variable
    ''' becomes Nothing. A connection that exists but is not open is disposed by the second block.
    ''' Any exception, including one from a Nothing argument, is discarded.
    ''' </summary>
    Public Sub CloseOLEDBConnection(ByRef dbConnection As System.Data.OleDb.OleDbConnection)
        Dim ex As Exception


        Try

            If dbConnection.State = ConnectionState.Open Then
                dbConnection.Close()
                dbConnection.Dispose()
                dbConnection = Nothing
            End If

            If dbConnection IsNot Nothing Then
                dbConnection.Close()
                dbConnection.Dispose()
                dbConnection = Nothing
            End If

        Catch ex

        End Try
    End Sub

    ''' <summary>
    ''' The Jet 4.0 provider string is built by appending DataSource. True is returned only after
    ''' Open succeeds; on failure the exception is dropped and dbConnection may still hold the
    ''' unopened object, which CloseOLEDBConnection disposes.
    ''' </summary>
    Public Function OpenOLEDBConnection(ByRef dbConnection As OleDbConnection, ByVal DataSource As String) As Boolean
        OpenOLEDBConnection = False
        Try
            dbConnection = New OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " + DataSource)
            dbConnection.Open()
            OpenOLEDBConnection = True

        Catch ex As Exception
            OpenOLEDBConnection = False
        End Try
    End Function




#End Region

End Module
End Namespace
