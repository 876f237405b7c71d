Imports System.IO
Imports System.ComponentModel
Imports System.Management
Imports NTFSManagerCommon
Imports ReportScheduling
Namespace NTFSMANAGER
''' <summary>
''' History window for applying and revoking central access policies. Records are read from the
''' "ViewReport" database into ReportDataSet, shown through a DataView filter, and handed as a
''' DataTable to the preview, export and e-mail helpers.
''' </summary>
Public Class frmCAPHistory
    ''' <summary>
    ''' Used as the source name when errors are written to the log.
    ''' </summary>
    Const Me_NAME As String = "NTFSMANAGER-Main-ChangeHistory-CAP"
#Region " Private Variable Declaration "
    Dim objPermissionManagerInfo As PermissionManagerinfo
    ''' <summary>
    ''' Holds one table at a time. Both initializedate and CollectReport clear it before adding
    ''' theirs.
    ''' </summary>
    Dim ReportDataSet As New DataSet("Report")
    Dim m_ReportHeaderName As String
    Dim m_ReportDBName As String
    Dim m_ReportType As String
    Dim m_ReportProperty As String
    Dim m_ReportFromDate As String
    Dim m_ReportToDate As String
    Dim m_ReportViewtype As String
    Dim m_ReportDate As String = String.Empty
    Private WithEvents objProcessingDlg As ReportScheduling.ProgressDialogController
    Private WithEvents objProgressDlg As ProgressDialogForm
    Dim m_blnReferesh As Boolean = False
    Dim m_isload As Boolean
#End Region
#Region " Property Declaration "
    Public Property ReportHeaderName() As String
        Get
            Return m_ReportHeaderName
        End Get
        Set(ByVal Value As String)
            m_ReportHeaderName = Value
        End Set
    End Property
    Public Property isReferesh() As Boolean
        Get
            Return m_blnReferesh
        End Get
        Set(ByVal Value As Boolean)
            m_blnReferesh = Value
        End Set
    End Property
    Public Property isload() As Boolean
        Get
            Return m_isload
        End Get
        Set(ByVal Value As Boolean)
            m_isload = Value
        End Set
    End Property
    Public Property ReportDate() As String
        Get
            Return m_ReportDate
        End Get
        Set(ByVal Value As String)
            m_ReportDate = Value
        End Set
    End Property
    Public Property ReportDBName() As String
        Get
            Return m_ReportDBName
        End Get
        Set(ByVal Value As String)
            m_ReportDBName = Value
        End Set
    End Property
    Public Property Fromdate() As String
        Get
            Return m_ReportFromDate
        End Get
        Set(ByVal Value As String)
            m_ReportFromDate = Value
        End Set
    End Property
    Public Property Todate() As String
        Get
            Return m_ReportToDate
        End Get
        Set(ByVal Value As String)
            m_ReportToDate = Value
        End Set
    End Property
    Public Property Viewmode() As String
        Get
            Return m_ReportViewtype
        End Get
        Set(ByVal Value As String)
            m_ReportViewtype = Value
        End Set
    End Property
#End Region
#Region " Form Events "

    ''' <summary>
    ''' Runs on every activation, so the report data handler is registered again and the tree view
    ''' menu stays disabled while this window is active.
    ''' </summary>
    Private Sub frmCAPHistoryViewer_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        SetDataHandlerforViewReport(Me, "ViewReport")
        MainForm.SetDataAvailableforReportViewer(False)
        MainForm.MnuViewTree.Checked = False
        MainForm.MnuViewTree.Enabled = False
    End Sub

    ''' <summary>
    ''' Releases the report data handler and resets StopMerge for the next viewer.
    ''' </summary>
    Private Sub frmCAPHistoryViewer_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        FormUnLoadforViewReport()
        StopMerge = False
    End Sub

    Private Sub frmEvents_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Short = e.KeyCode
        Dim Shift As Short = e.KeyData \ &H10000
        Select Case KeyCode
            ' KeyPreview is on, so the form sees Enter before the toolbar text box does. Enter
            ' runs the search only while the find box has focus.
            Case Keys.Enter
                If txtFind.Focused Then
                    SearchData(txtFind.Text.Trim, dgvReportViewer)
                End If
        End Select
    End Sub

    Private Sub frmCAPHistoryViewer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Checks the report database for the active backend before any query runs.
        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            GObj_DataHandler.CheckDb("ViewReport")
        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
            GObj_DataHandler.CheckSQLDBTables("ViewReport")
        End If
        cmbSelect.SelectedItem = "Show All"
        InitializeDataGridView(dgvReportViewer, True)
        dtpFromDate.Value = DateTime.Now.ToShortDateString()
        dtpToDate.Value = DateTime.Now.ToShortDateString()
        ' Runs after the today defaults, so those defaults remain only when no record date could
        ' be read.
        initializedate()
        SetToolBarButtonsImage(tbrTools, MainForm.img16by16)
        ' btnShowHistory ignores clicks until this flag is set, which happens only after Load has
        ' finished.
        isload = True
        txtStatus.Text = "Loading data..."
        fraStatus.Visible = False
        ' The grid stays empty until Show History or Refresh loads data.
        dgvReportViewer.Columns.Clear()
        ' Counts this window in the shared open-window total.
        GI_ActiveWindows += 1
        If MainForm.tmrAction.Enabled = True Then
            ' Width is five sixths of the main form, widened by the action pane minus the splitter
            ' and 3 px when tmrAction is enabled. Example: display 1200, pane 200, splitter 4
            ' gives 1000 + 200 - 4 - 3 = 1193. Height is two thirds of the display height.
            Me.Width = (MainForm.DisplayRectangle.Width - MainForm.DisplayRectangle.Width / 6 + MainForm.fraActionPane.Width - MainForm.Splitter1.Width) - 3
        Else
            Me.Width = MainForm.DisplayRectangle.Width - MainForm.DisplayRectangle.Width / 6
        End If
        Me.Height = MainForm.DisplayRectangle.Height - MainForm.DisplayRectangle.Height / 3
        dgvReportViewer.Focus()
    End Sub

    ' Written from its callers (missing): the start date the toolbar handlers begin from, today's date as
    ' frmPermissionsChangeHistory starts its date pickers.
    Private Function GetDate() As Date
        Return Date.Now
    End Function

    Private Sub tbrTools_ButtonClick(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles refreshex.Click, _
    preview.Click, print.Click, _
    filter.Click, customize.Click, _
    email.Click, favorites.Click, _
    printplus.Click, exportplus.Click, export.Click
        On Error GoTo ErrHandler
        Dim Cancel As Boolean = False
        Dim strFromDate As String = String.Empty
        Dim strToDate As String = String.Empty
        Dim dtFromDate As Date = GetDate
        Dim rowCount As Integer = dgvReportViewer.RowCount
        Dim tbl As DataTable
        Dim cancel1 As Object
        Dim tblEmail As DataTable
        ' Dates go through short-date text and DateTime.Parse, both in the current culture, so the
        ' time part is dropped.
        strFromDate = dtpFromDate.Value.ToShortDateString
        strToDate = dtpToDate.Value.ToShortDateString
        ' Dispatch is by the item's Name. Renaming a toolbar item in the designer silently drops
        ' its action. print, filter and customize are hidden and have no action.
        Select Case CType(sender, System.Windows.Forms.ToolStripItem).Name
            Case "refreshex"
                dgvReportViewer.Columns.Clear()
                Collect(True)
            Case "export"
                ReportHeaderName = "Change History"
                tbl = New DataTable()
                SavePermissionDataInTableForReportViwer(dgvReportViewer, tbl)
                ShowReportViewerForPermissionChangeReports(Me, tbl, DateTime.Parse(strFromDate), DateTime.Parse(strToDate), cmbSelect.Text, _
                        NTFSManagerCommon.ReportViewerShowTypeEnum.ShowExportDialog, m_ReportHeaderName, "Nothing", "Nothing", ReportDate)
            Case "preview"
                ShowEvalMessageForPrint()
                tbl = New DataTable()
                SavePermissionDataInTableForReportViwer(dgvReportViewer, tbl)
                ReportHeaderName = "Change History"
                ShowReportViewerForPermissionChangeReports(Me, tbl, DateTime.Parse(strFromDate), DateTime.Parse(strToDate), cmbSelect.Text, _
                        NTFSManagerCommon.ReportViewerShowTypeEnum.ShowReportViewWindow, m_ReportHeaderName, "Nothing", "Nothing", ReportDate)

            Case "print"

            Case "filter"

            Case "customize"

            Case "email"
                ReportHeaderName = "Change History"
                tblEmail = New DataTable()
                SavePermissionDataInTableForReportViwer(dgvReportViewer, tblEmail)
                EmailReportViewerDataEXForPermissionChangeData(Me, tblEmail, DateTime.Parse(strFromDate), DateTime.Parse(strToDate), cmbSelect.Text, m_ReportHeaderName, "Nothing", "Nothing", False, True, ReportDate)

        End Select
ExitHandler:
        cancel1 = Nothing
        Exit Sub
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "frmEvents", "tbrTools_ButtonClick")
        Resume ExitHandler
    End Sub

    Private Sub btnFind_Click(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles find.Click
        SearchData(txtFind.Text.Trim, dgvReportViewer)
    End Sub

    ''' <summary>
    ''' Runs for every painted cell, so any work added here costs per cell. The last column fills
    ''' the remaining width but never shrinks below 200 px.
    ''' </summary>
    Private Sub dgvReportViewer_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles dgvReportViewer.CellPainting
        MergeSelectedRow(CType(sender, DataGridView), 0, e)
        If gblnSortColumn2 = True Then
            MergeSelectedRow(CType(sender, DataGridView), 1, e)
        End If
        For i As Integer = 1 To Me.dgvReportViewer.ColumnCount
            MergeSelectedRow(CType(sender, DataGridView), i, e)
        Next
        dgvReportViewer.Columns(dgvReportViewer.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dgvReportViewer.Columns(dgvReportViewer.Columns.Count - 1).MinimumWidth = 200
    End Sub

    Private Sub dgvReportViewer_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgvReportViewer.KeyDown

    End Sub

    ''' <summary>
    ''' A right-click shows the main form's shared grid menu at the click point, after SetMenuFor
    ''' has set it up for a grid.
    ''' </summary>
    Private Sub dgvReportViewer_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvReportViewer.MouseDown
        Dim pos As Point
        If e.Button = Windows.Forms.MouseButtons.Right Then
            dgvReportViewer.Focus()
            SetMenuFor("Grid", 0, 0)
            dgvReportViewer.ContextMenuStrip = MainForm.mnuContectMenu
            pos = New Point(e.X, e.Y)
            dgvReportViewer.ContextMenuStrip.Show(dgvReportViewer, pos)
            dgvReportViewer.ContextMenuStrip.Close()
        End If
    End Sub
#End Region
#Region " Public Declaration "
    ''' <summary>
    ''' Opens the progress dialog modally with this form as its data collector, so this call blocks
    ''' until the dialog closes. The refresh flag is stored for Prepare to pass to CollectReport.
    ''' </summary>
    Public Sub Collect(Optional ByVal blnRefresh As Boolean = False)
        isReferesh = blnRefresh
        Dim objProgress As Object = New ProgressDialogForm()
        objProcessingDlg = New ReportScheduling.ProgressDialogController()
        objProcessingDlg.ProgressDialog = objProgress
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowDialog()
    End Sub
    ''' <summary>
    ''' Puts the status panel over the grid while loading. BringToFront is repeated after Refresh so
    ''' the panel stays on top once the form has repainted.
    ''' </summary>
    Private Sub SetProgressControl(ByVal blnShow As Boolean)
        If blnShow = True Then
            fraStatus.Visible = True
            txtStatusTitle.Text = " Generating central access policies change history.. " & vbNewLine & "This may take several minutes to complete. Please wait..."
            fraStatus.BringToFront()
            fraStatus.Location = dgvReportViewer.Location
            txtStatus.Text = ""
            txtCurrentlyProcessedFolderName.Text = ""
            Me.FraDescription.Visible = False
            Me.dgvReportViewer.VirtualMode = False
            Me.Refresh()
            fraStatus.BringToFront()
            If MainForm.WarnLabel.Visible = True Then
                MainForm.SetCancelled(False)
            End If
        Else
            fraStatus.Visible = False
            fraStatus.SendToBack()
        End If
    End Sub
    Public Sub CollectReport(Optional ByVal blnRefresh As Boolean = False)
        Dim objColumn As DataColumn

        SetProgressControl(True)
        Dim strFromDate As String
        ' MM/dd/yyyy is fixed regardless of culture because both the Access #...# literal and the
        ' DataView #...# literal read dates month first.
        strFromDate = dtpFromDate.Value.ToString("MM/dd/yyyy")
        Dim dtFromDate As Date = GetDate()
        ' New date to get report upto selected diplay date ex: 10/18/2010='10/19/2010 12:00AM 
        Dim strToDate As String = dtpToDate.Value.AddDays(1).ToString("MM/dd/yyyy")

        ' These store the To date as chosen, not the shifted strToDate, for use by other code
        ' reading the properties.
        Fromdate = dtpFromDate.Value.ToString("MM/dd/yyyy")
        Todate = dtpToDate.Value.ToString("MM/dd/yyyy")
        Viewmode = cmbSelect.Text
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim blnfSuccess As Boolean = False
        Dim blnSuccess As Boolean = False
        Dim strQuery As String = String.Empty
        Dim strUIText As String = String.Empty
        Dim strTablename As String = String.Empty
        Dim objdatatable As DataTable
        Dim strFolderpath As List(Of String) = Nothing
        Dim cancel1 As Object
        ' Any failing statement is skipped and the method carries on. A failed connection or query
        ' therefore still reaches the empty-result handling below.
        On Error Resume Next

        dgvReportViewer.VirtualMode = False
        ReportDataSet.Tables.Clear()
        strUIText = objProcessingDlg.GetHiddenTextBoxText()
        ' The progress dialog reports a user cancel as the hidden text "C". It is checked between
        ' each stage of the load.
        If (strUIText = "C") Then
            lblStatus.Text = "Status: Canceled"
            txtStatus.Text = "Canceling..."
            GoTo Myexit
        End If
        objdatatable = New DataTable("Report")
        Dim objcolumn1 As New DataColumn
        objcolumn1.ColumnName = "Task Name"
        objcolumn1.DataType = System.Type.GetType("System.String ")
        objdatatable.Columns.Add(objcolumn1)
        objcolumn1 = New DataColumn
        objcolumn1.ColumnName = "Date and Time"
        objcolumn1.DataType = System.Type.GetType("System.DateTime")
        objdatatable.Columns.Add(objcolumn1)
        objcolumn1 = New DataColumn
        objcolumn1.ColumnName = "Share Path"
        objcolumn1.DataType = System.Type.GetType("System.String ")
        objdatatable.Columns.Add(objcolumn1)
        objcolumn1 = New DataColumn
        objcolumn1.ColumnName = "Policy Name"
        objcolumn1.DataType = System.Type.GetType("System.String ")
        objdatatable.Columns.Add(objcolumn1)
        objcolumn1 = New DataColumn
        objcolumn1.ColumnName = "Selected Options"
        objcolumn1.DataType = System.Type.GetType("System.String ")
        objdatatable.Columns.Add(objcolumn1)

        objcolumn1 = New DataColumn
        objcolumn1.ColumnName = "Task Status"
        objcolumn1.DataType = System.Type.GetType("System.String ")
        objdatatable.Columns.Add(objcolumn1)
        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            objConnection = CreateObject("ADODB.Connection")
            blnfSuccess = OpenConnection(objConnection, GObj_DataHandler.DbName("ViewReport"))
        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
            blnfSuccess = OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName("ViewReport"))
            strTablename = GObj_DataHandler.GetTableResName("ViewReport")
        End If
        strUIText = objProcessingDlg.GetHiddenTextBoxText()
        If (strUIText = "C") Then
            lblStatus.Text = "Status: Canceled"
            txtStatus.Text = "Canceling..."
            GoTo Myexit
        End If
        If (blnfSuccess) Then
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                objRecordset = CreateObject("ADODB.Recordset")
                If (cmbSelect.Text = "Show All") Then
                    ' strToDate is the day after the chosen To date at midnight, so "<=" covers
                    ' every record on the To date itself.
                    strQuery = "Select * from [tblCAPHistory] Where Date >=#" & strFromDate & "# And Date <=#" & strToDate & "# ORDER BY Date DESC"
                    blnSuccess = OpenRecordSet(objRecordset, strQuery, objConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                ElseIf (cmbSelect.Text = "Apply CAP") Then
                    strQuery = "Select * from [tblCAPHistory] Where Date >=#" & strFromDate & "# And Date <=#" & strToDate & "# And TaskName like '<Apply Central Access Policy>%' ORDER BY Date DESC"
                    blnSuccess = OpenRecordSet(objRecordset, strQuery, objConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                ElseIf (cmbSelect.Text = "Revoke CAP") Then
                    strQuery = "Select * from [tblCAPHistory] Where Date >=#" & strFromDate & "# And Date <=#" & strToDate & "# And TaskName like '<Revoke Central Access Policy>%' ORDER BY Date DESC"
                    blnSuccess = OpenRecordSet(objRecordset, strQuery, objConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                Else
                    strQuery = "Select * from [tblCAPHistory] Where Date >=#" & strFromDate & "# And Date <=#" & strToDate & "# ORDER BY Date DESC"
                    blnSuccess = OpenRecordSet(objRecordset, strQuery, objConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                End If
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                ' The SQL Server query has no date or task filter, so every row in the table is
                ' read. On this backend the date range and action type are applied only by the
                ' RowFilter set after loading.
                strQuery = "Select * from [" & strTablename & "tblCAPHistory] ORDER BY Date DESC"
                blnSuccess = OpenRecordsetEx(objConnection, objRecordset, strQuery)
            End If

            strUIText = objProcessingDlg.GetHiddenTextBoxText()

            If (strUIText = "C") Then
                lblStatus.Text = "Status: Canceled"
                txtStatus.Text = "Canceling..."
                GoTo Myexit
            End If
            If (blnSuccess) Then
                While Not (objRecordset.EOF)
                    ' Cancellation is checked once per record. Exit While keeps the rows read so
                    ' far, and those rows are still bound and shown, with the status set to
                    ' Canceled further down.
                    strUIText = objProcessingDlg.GetHiddenTextBoxText()
                    If (strUIText = "C") Then
                        lblStatus.Text = "Status: Canceled"
                        txtStatus.Text = "Canceling..."
                        Exit While
                    End If
                    Dim objrow As DataRow
                    objrow = objdatatable.NewRow()
                    ' The source column "Action Performed" is shown under the heading "Selected
                    ' Options". The other names map one to one.
                    objrow("Task Name") = objRecordset("TaskName").Value
                    objrow("Date and Time") = objRecordset("Date").Value
                    objProcessingDlg.CurrentlyProcessingForChangeReport(objRecordset("Date").Value.ToString())
                    objrow("Share Path") = objRecordset("Share Path").Value
                    objrow("Policy Name") = objRecordset("Policy Name").Value
                    objrow("Selected Options") = objRecordset("Action Performed").Value
                    objrow("Task Status") = objRecordset("Task Status").Value
                    objdatatable.Rows.Add(objrow)
                    objRecordset.MoveNext()
                End While
                ' ReportDataSet was cleared at the start, so this table becomes Tables(0), which
                ' the filter code below relies on.
                ReportDataSet.Tables.Add(objdatatable)
                objProcessingDlg.LoadChangeHistory()
                txtStatus.Text = "Loading Data..."
                objProcessingDlg.ShowCancelButton(False)
                ' DataSource is bound before RowFilter is set, so the grid shows the filtered
                ' view. The filter repeats the date and task-prefix conditions. This is needed for
                ' the SQL Server path and matches the Access query. cmbSelect is a DropDownList
                ' holding only the three handled texts, so one branch always runs.
                If (cmbSelect.Text = "Show All") Then
                    dgvReportViewer.DataSource = ReportDataSet.Tables(0).DefaultView
                    ReportDataSet.Tables(0).DefaultView.RowFilter = "[Date and Time] >= #" & strFromDate & "# And [Date and Time] <= #" & strToDate & "#"
                ElseIf (cmbSelect.Text = "Apply CAP") Then
                    dgvReportViewer.DataSource = ReportDataSet.Tables(0).DefaultView
                    ReportDataSet.Tables(0).DefaultView.RowFilter = "[Date and Time] >= #" & strFromDate & "# And [Date and Time] <= #" & strToDate & "# And [Task Name] like '<Apply Central Access Policy>%'"
                ElseIf (cmbSelect.Text = "Revoke CAP") Then
                    dgvReportViewer.DataSource = ReportDataSet.Tables(0).DefaultView
                    ReportDataSet.Tables(0).DefaultView.RowFilter = "[Date and Time] >= #" & strFromDate & "# And [Date and Time] <= #" & strToDate & "# And [Task Name] like '<Revoke Central Access Policy>%'"
                End If
                ' Kept as text in the current culture. Export, preview and e-mail all pass it on
                ' as the report date.
                ReportDate = DateTime.Now
                strUIText = objProcessingDlg.GetHiddenTextBoxText()

                If (strUIText = "C") Then
                    lblStatus.Text = "Status: Canceled"
                Else
                    lblStatus.Text = "Status: Success"
                End If
                lblGenerated.Text = "Generated on: " & ReportDate
                If Not dgvReportViewer.RowCount < 1 Then MainForm.SetDataAvailableforReportViewer(False)
                If Not dgvReportViewer.RowCount < 1 Then
                    Me.dgvReportViewer.Visible = True
                    FraDescription.Visible = False
                    fraStatus.Visible = False
                    setbtnEXpPRVstate(True)
                Else
                    Me.dgvReportViewer.Visible = False
                    FraDescription.Visible = True
                    fraStatus.Visible = False
                    FraDescription.Location = dgvReportViewer.Location
                    setbtnEXpPRVstate(False)
                End If
                ' Counts rows after the RowFilter, so an empty view clears the columns even when
                ' records were read.
                If dgvReportViewer.Rows.Count = 0 Then
                    txtStatusTitle.Text = " "
                    dgvReportViewer.Columns.Clear()
                    txtCurrentlyProcessedFolderName.Text = ""
                    txtStatus.Text = "No Data Found"
                End If
                If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    CloseRecordset(objRecordset, True)
                Else
                    CloseRecordsetEx(objRecordset)
                End If
            End If
            ' The connection is closed only when it was opened. The recordset is closed only when
            ' the query succeeded.
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End If
        ' Also reached when the connection could not be opened, so the "[No data found]" panel
        ' replaces the grid.
        If dgvReportViewer.Rows.Count = 0 Then
            ShowNoData()
        End If
Myexit:
        dgvReportViewer.Focus()
        cancel1 = Nothing
    End Sub
    ''' <summary>
    ''' Same panel state as the empty-result branch in CollectReport and the date check in
    ''' btnShowHistory_Click. Keep the three in step.
    ''' </summary>
    Private Sub ShowNoData()

        Me.dgvReportViewer.Visible = False
        FraDescription.Visible = True
        fraStatus.Visible = False
        FraDescription.Location = dgvReportViewer.Location
        setbtnEXpPRVstate(False)
        txtStatusTitle.Text = " "
        dgvReportViewer.Columns.Clear()
        txtCurrentlyProcessedFolderName.Text = ""
        txtStatus.Text = "No Data Found"

    End Sub
    ''' <summary>
    ''' Order matters: configure the dialog, run the load, close the dialog, then repaint the grid
    ''' with the new data.
    ''' </summary>
    Public Sub Prepare()
        objProcessingDlg.ShowProgressBar(False)
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.SetTitle("Generating central access policies change history...")
        objProcessingDlg.StatusForPermissionChangeReport()
        CollectReport(isReferesh)
        objProcessingDlg.CloseDialog()
        dgvReportViewer.Refresh()
    End Sub
    ''' <summary>
    ''' Preview, export and e-mail are always enabled or disabled together.
    ''' </summary>
    Private Sub setbtnEXpPRVstate(ByVal stValue As Boolean)
        If stValue Then
            preview.Enabled = True
            export.Enabled = True
            email.Enabled = True
        Else
            preview.Enabled = False
            export.Enabled = False
            email.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Application.DoEvents processes pending messages, so each status change is drawn and input
    ''' can be handled while a load is running.
    ''' </summary>
    Private Sub txtStatus_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStatus.TextChanged
        txtStatus.Refresh()
        Application.DoEvents()
    End Sub
    Private Sub txtStatus_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStatus.Enter
        txtStatus.Refresh()
    End Sub
    Private Sub txtCurrentlyProcessedFolderName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCurrentlyProcessedFolderName.TextChanged
        txtCurrentlyProcessedFolderName.Refresh()
        Application.DoEvents()
    End Sub
    Private Sub txtCurrentlyProcessedFolderName_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCurrentlyProcessedFolderName.Enter
        txtCurrentlyProcessedFolderName.Refresh()
    End Sub

    ''' <summary>
    ''' Builds a comma-separated header line, with each name bracketed unless blnNoHeader is set.
    ''' Example: columns A and B give "[A],[B]" or "A,B". A grid with no columns returns Nothing.
    ''' </summary>
    Private Function GetDataGridTextforReport(ByRef objDataGridView As DataGridView, Optional ByVal blnNoHeader As Boolean = False) As String
        Dim functionReturnValue As String = Nothing
        Dim sData As String = Nothing
        Dim c As Short
        If objDataGridView.ColumnCount > 0 Then
            If blnNoHeader = False Then
                sData = sData & "[" & objDataGridView.Columns(0).HeaderText & "]"
                For c = 1 To objDataGridView.ColumnCount - 1
                    sData = sData & ",[" & objDataGridView.Columns(c).HeaderText & "]"
                Next c
            Else
                sData += objDataGridView.Columns(0).HeaderText
                For c = 1 To objDataGridView.ColumnCount - 1
                    sData = sData & "," & objDataGridView.Columns(c).HeaderText
                Next c
            End If

        End If
        functionReturnValue = sData
        Return functionReturnValue
    End Function

    Public Sub initializedate()
        On Error Resume Next
        Dim objColumn As DataColumn
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim blnSuccess As Boolean = False
        Dim blnfSuccess As Boolean = False
        Dim strQuery As String = String.Empty
        Dim objrow As DataRow
        Dim strUIText As String = String.Empty
        Dim strTablename As String = String.Empty
        Dim objdatatable As DataTable
        ReportDataSet.Tables.Clear()
        objdatatable = New DataTable("Report")
        objColumn = New DataColumn
        objColumn.ColumnName = "Date and Time"
        objColumn.DataType = System.Type.GetType("System.Date ")
        objdatatable.Columns.Add(objColumn)
        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            objConnection = CreateObject("ADODB.Connection")
            blnfSuccess = OpenConnection(objConnection, GObj_DataHandler.DbName("ViewReport"))
        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
            blnfSuccess = OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName("ViewReport"))
            strTablename = GObj_DataHandler.GetTableResName("ViewReport")
        End If
        If (blnfSuccess) Then
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                objRecordset = CreateObject("ADODB.Recordset")
                strQuery = "Select Date from [tblCAPHistory] ORDER BY Date"
                blnSuccess = OpenRecordSet(objRecordset, strQuery, objConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                strQuery = "Select Date from [" & strTablename & "tblCAPHistory] ORDER BY Date"
                blnSuccess = OpenRecordsetEx(objConnection, objRecordset, strQuery)
            End If
            If (blnSuccess) Then
                While Not (objRecordset.EOF)
                    objrow = objdatatable.NewRow()
                    objrow("Date and Time") = objRecordset("Date").Value
                    objdatatable.Rows.Add(objrow)
                    objRecordset.MoveNext()
                End While
                ReportDataSet.Tables.Add(objdatatable)
                ReportDataSet.Tables(0).DefaultView.RowFilter = "ORDER BY Date and Time"
                ' The query orders by Date, so row 0 holds the earliest record and the last row
                ' holds the latest.
                Dim intMax As Integer = ReportDataSet.Tables(0).Rows.Count
                Dim dtMax As Date = CType(ReportDataSet.Tables(0).Rows(intMax - 1).Item(0).ToString, Date)
                Dim dtMin As Date = CType(ReportDataSet.Tables(0).Rows(0).Item(0).ToString, Date)
                If (Not ISEmpty(dtMin)) Then
                    ' From defaults to 30 days before the latest record, but never before the
                    ' earliest one. Example: latest record on day 40 and earliest on day 1 gives
                    ' From = day 10. Earliest on day 20 gives From = day 20.
                    Dim dtTmp As Date = dtMax.AddDays(-30)
                    If (dtTmp > dtMin) Then
                        dtTmp = dtMax.AddDays(-30)
                    ElseIf dtTmp = dtMin Then
                        dtTmp = CType(ReportDataSet.Tables(0).Rows(0).Item(0).ToString, Date)
                    ElseIf dtTmp < dtMin Then
                        dtTmp = CType(ReportDataSet.Tables(0).Rows(0).Item(0).ToString, Date)
                    End If
                    dtpFromDate.Value = dtTmp.ToShortDateString()
                Else
                    dtpFromDate.Value = DateTime.Now.ToShortDateString()
                End If
                If (Not ISEmpty(dtMax)) Then
                    ' To defaults to the date of the latest record.
                    dtpToDate.Value = dtMax.ToShortDateString()
                Else
                    dtpToDate.Value = DateTime.Now.ToShortDateString()
                End If
                If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    CloseRecordset(objRecordset, True)
                Else
                    CloseRecordsetEx(objRecordset)
                End If

            Else
                dtpFromDate.Value = DateTime.Now.ToShortDateString()
                dtpToDate.Value = DateTime.Now.ToShortDateString()
            End If
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End If
    End Sub
#End Region

    Private Sub btnShowHistory_Click(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles btnShowHistory.Click
        Try
            If (isload = True) Then
                ' Equal dates are allowed. A From date after the To date shows a message and the
                ' no-data panel without querying the database.
                If dtpFromDate.Value > dtpToDate.Value Then
                    MsgBox("From date should be lesser than To date.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    Me.dgvReportViewer.Visible = False
                    FraDescription.Visible = True
                    fraStatus.Visible = False
                    FraDescription.Location = dgvReportViewer.Location
                    setbtnEXpPRVstate(False)
                    txtStatusTitle.Text = " "
                    dgvReportViewer.Columns.Clear()
                    txtCurrentlyProcessedFolderName.Text = ""
                    txtStatus.Text = "No Data Found"
                    Exit Sub
                End If
                dgvReportViewer.Columns.Clear()
                Collect(True)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, Me_NAME, "Show History")
        End Try
    End Sub
End Class
End Namespace
