' Shows the permission-change history stored in the ViewReport table, read from either an Access
' database through ADODB or a SQL backend. Load checks the storage, then initializedate seeds the
' date pickers from the stored dates. Show History and the refresh button call Collect, which
' opens a progress dialog controller with this form as its data collector. Prepare then runs
' CollectReport, which fills objData, binds its DefaultView to the grid and filters it by the date
' range and the task type chosen in ReportSelector. Cancellation is polled through the dialog's
' hidden text ("C"), and export, preview and email copy the visible grid into a DataTable for the
' report viewer.
Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
Public Class frmPermissionsChangeHistory

#Region "Variables"
    ''' <summary>
    ''' Also used as the source name when Show History logs an exception.
    ''' </summary>
    Const mmHelpFileKeyWord As String = "NTFSMANAGER-Main-ChangeHistory"            'Helpfile keyword
    Dim objPermissionManager As PermissionManagerinfo
    ''' <summary>
    ''' Holds one table named "Report" that initializedate (dates only) and CollectReport (full
    ''' rows) both rebuild. Each clears Tables first, so Tables(0) is whichever table the last of
    ''' them added.
    ''' </summary>
    Dim objData As DataSet = New DataSet("Report")
    Private ReportTitle As String
    Private Todat As String
    Private ReportDBname_ As String
    Private ReportHeadername_ As String
    Private Fromdate_ As String
    Private Todate_ As String
    Private Viewmode_ As String
    ''' <summary>
    ''' Set to the generation time in CollectReport and passed to the viewer and email calls; it
    ''' stays empty until a report has been collected.
    ''' </summary>
    Private ReportDate_ As String = String.Empty


#End Region

#Region " Dialog Objects "
    'progress dialog object used when collecting the data
    Private WithEvents objProcessingDlg As ReportScheduling.ProgressDialogController

    Private WithEvents objProgressDlg As ProgressDialogForm

    ''' <summary>
    ''' Written by Collect and read by Prepare, which carries the refresh argument across the
    ''' progress dialog's ShowDialog call.
    ''' </summary>
    Private isReferesh_ As Boolean = False         'Flag for Refresh
    ''' <summary>
    ''' Stays False until Load has finished its setup, so Show History clicks before that point do
    ''' nothing.
    ''' </summary>
    Private isload_ As Boolean
#End Region

#Region " Properites "
    Public Property ReportHeaderName() As String
        Get
            Return ReportHeadername_
        End Get
        Set(ByVal value As String)
            ReportHeadername_ = value
        End Set
    End Property

    Public Property isReferesh() As Boolean
        Get
            Return isReferesh_
        End Get
        Set(ByVal value As Boolean)
            isReferesh_ = value
        End Set
    End Property

    Public Property isload() As Boolean
        Get
            Return isload_
        End Get
        Set(ByVal value As Boolean)
            isload_ = value
        End Set
    End Property

    Public Property ReportDate() As String
        Get
            Return ReportDate_
        End Get
        Set(ByVal value As String)
            ReportDate_ = value
        End Set
    End Property

    Public Property ReportDBName() As String
        Get
            Return ReportDBname_
        End Get
        Set(ByVal value As String)
            ReportDBname_ = value
        End Set
    End Property
    ''' <summary>
    ''' Fromdate and Todate hold the picker dates as display strings, refreshed at the start of each
    ''' CollectReport run.
    ''' </summary>
    Public Property Fromdate() As String
        Get
            Return Fromdate_
        End Get
        Set(ByVal value As String)
            Fromdate_ = value
        End Set
    End Property

    Public Property Todate() As String
        Get
            Return Todate_
        End Get
        Set(ByVal value As String)
            Todate_ = value
        End Set
    End Property
    ''' <summary>
    ''' Mirrors the selector text captured by CollectReport on each run.
    ''' </summary>
    Public Property Viewmode() As String
        Get
            Return Viewmode_
        End Get
        Set(ByVal value As String)
            Viewmode_ = value
        End Set
    End Property
#End Region

#Region " Methods "
    ''' <summary>
    ''' Runs every time the window gains focus: it registers this form again as the "ViewReport"
    ''' data handler and unchecks and disables the main window's tree menu item while this window is
    ''' active.
    ''' </summary>
    Private Sub frmPermissionsChangeHistory_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        SetDataHandlerforViewReport(Me, "ViewReport")
        MainForm.SetDataAvailableforReportViewer(False)
        MainForm.MnuViewTree.Checked = False
        MainForm.MnuViewTree.Enabled = False
    End Sub

    Private Sub frmPermissionsChangeHistory_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        FormUnLoadforViewReport()
        StopMerge = False
    End Sub

    Private Sub frmPermissionsChangeHistory_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        ' Enter in the find box runs the same search as the Find button; Enter elsewhere and all
        ' other keys are ignored.
        If KeyCode = System.Windows.Forms.Keys.Enter And txtFind.Focused Then SearchData(txtFind.Text.Trim, dgvReportViewer)
    End Sub

    Private Sub frmPermissionsChangeHistory_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Leave

    End Sub

    Private Sub frmPermissionsChangeHistory_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        ' Makes sure the ViewReport storage exists for the configured backend before any query
        ' runs; other backend values skip the check.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            GObj_DataHandler.CheckDb("ViewReport")
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            GObj_DataHandler.CheckSQLDBTables("ViewReport")
        End If
        ' Default task filter; CollectReport compares the selector text against exact strings.
        ReportSelector.SelectedItem = "Show All"

        InitializeDataGridView(dgvReportViewer, True)

        ' Today is only a fallback: initializedate below replaces both values with the range found
        ' in stored history when it can read any.
        FromDatePicker.Value = Date.Now.ToShortDateString
        ToDatePicker.Value = Date.Now.ToShortDateString

        initializedate()

        SetToolBarButtonsImage(tbrTools, MainForm.img16by16)

        ' Enables Show History clicks now that the pickers hold their initial range.
        isload = True
        txtStatus.Text = "Loading data..."
        StatusPanel.Visible = False
        dgvReportViewer.Columns.Clear()
        ' Counts this window among the open report windows.
        GI_ActiveWindows = GI_ActiveWindows + 1
        ' Worked example: with a main display 1200 px wide and 900 px high, the form becomes 1200
        ' - 200 = 1000 px wide and 900 - 300 = 600 px high. When the action timer runs, the action
        ' pane width is added back, minus the splitter width and 3 px.
        If MainForm.tmrAction.Enabled = True Then
            Me.Width = CInt(MainForm.DisplayRectangle.Width - (MainForm.DisplayRectangle.Width / 6) + MainForm.fraActionPane.Width - MainForm.Splitter1.Width - 3)
        Else
            Me.Width = CInt(MainForm.DisplayRectangle.Width - (MainForm.DisplayRectangle.Width / 6))
        End If
        Me.Height = CInt(MainForm.DisplayRectangle.Height - (MainForm.DisplayRectangle.Height / 3))

        dgvReportViewer.Focus()
    End Sub
    ''' <summary>
    ''' One handler serves every toolbar item and dispatches on the item's Name. Any runtime error
    ''' is logged, and control then leaves through ExitHandler.
    ''' </summary>
    Private Sub tbrTools_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles refreshex.Click, preview.Click, print.Click, export.Click, filter.Click, customize.Click, exportplus.Click, printplus.Click, favorites.Click, email.Click



        Dim Item As System.Windows.Forms.ToolStripItem
        Dim Cancel As Boolean
        Item = CType(eventSender, System.Windows.Forms.ToolStripItem)

        On Error GoTo ErrHandler


        Cancel = False
        Dim dimFromDate As String = String.Empty
        Dim dimToDate As String = String.Empty
        Dim dimValue As Date = Nothing
        Dim objValue As Object
        Dim dgvReportViewerRowCount As Integer = dgvReportViewer.RowCount

        ' The pickers are read at click time, while the exported rows are whatever the grid
        ' currently holds.
        dimFromDate = FromDatePicker.Value.ToShortDateString
        dimToDate = ToDatePicker.Value.ToShortDateString


        Select Case Item.Name
            Case "refreshex"
                ' Columns are cleared so the rebinding in CollectReport rebuilds them from the new
                ' table.
                dgvReportViewer.Columns.Clear()
                Collect(True)
            Case "export"
                ReportHeaderName = "Change History"
                ' Export, preview and email each copy the visible grid into a fresh DataTable and
                ' pass it on with the picker dates and the selector text. Only the show-type
                ' argument, or the email routine, differs between them.
                Dim ReportDBName As New DataTable
                SavePermissionDataInTableForReportViwer(Me.dgvReportViewer, ReportDBName)
                ShowReportViewerForPermissionChangeReports(Me, ReportDBName, CDate(dimFromDate), CDate(dimToDate), ReportSelector.Text, NTFSManagerCommon.ReportViewerShowTypeEnum.ShowExportDialog, ReportTitle, "Nothing", "Nothing", ReportDate)
            Case "preview"

                ' Preview shows the evaluation notice before the viewer opens.
                ShowEvalMessageForPrint()

                Dim ReportDBName As New DataTable
                SavePermissionDataInTableForReportViwer(Me.dgvReportViewer, ReportDBName)
                ReportHeaderName = "Change History"
                ShowReportViewerForPermissionChangeReports(Me, ReportDBName, CDate(dimFromDate), CDate(dimToDate), ReportSelector.Text, NTFSManagerCommon.ReportViewerShowTypeEnum.ShowReportViewWindow, ReportTitle, "Nothing", "Nothing", ReportDate)
            ' Print, filter and customize do nothing in this handler.
            Case "print"
            Case "filter"

            Case "customize"
            Case "email"
                ReportHeaderName = "Change History"
                Dim ReportDBName As New DataTable
                SavePermissionDataInTableForReportViwer(Me.dgvReportViewer, ReportDBName)
                EmailReportViewerDataEXForPermissionChangeData(Me, ReportDBName, CDate(dimFromDate), CDate(dimToDate), ReportSelector.Text, ReportTitle, "Nothing", "Nothing", False, True, ReportDate)

        End Select
ExitHandler:
        objValue = Nothing
        Exit Sub
' Logs the error number and description, then resumes at the exit label so the click does not
' throw out of the handler.
ErrHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "frmEvents", "tbrTools_ButtonClick")
        Resume ExitHandler
    End Sub

    ''' <summary>
    ''' The Find button and the Enter key both search the grid with the trimmed find text.
    ''' </summary>
    Private Sub FindData(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FindButton.Click
        SearchData(txtFind.Text.Trim, dgvReportViewer)
    End Sub

    ''' <summary>
    ''' Runs for every cell paint. It merges column 0, merges column 1 only when gblnSortColumn2 is
    ''' set, then walks the column indexes from 1 upward. It also sets the last column on every
    ''' paint to fill the remaining width, with a 200 px minimum.
    ''' </summary>
    Private Sub dgvReportViewer_CellPainting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles dgvReportViewer.CellPainting
        MergeSelectedRow(CType(sender, DataGridView), 0, e)
        If gblnSortColumn2 Then
            MergeSelectedRow(CType(sender, DataGridView), 1, e)
        End If
        For i As Integer = 1 To dgvReportViewer.ColumnCount
            MergeSelectedRow(CType(sender, DataGridView), i, e)
        Next
        dgvReportViewer.Columns(dgvReportViewer.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dgvReportViewer.Columns(dgvReportViewer.Columns.Count - 1).MinimumWidth = 200
    End Sub
    Private Sub dgvReportViewer_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgvReportViewer.KeyDown

    End Sub
    Private Sub dgvReportViewer_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvReportViewer.MouseDown
        ' On a right click the grid takes focus first, and SetMenuFor sets up the main window's
        ' shared context menu for a grid. The menu is then attached to the grid and shown at the
        ' click point in grid coordinates.
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            dgvReportViewer.Focus()
            SetMenuFor("Grid", 0, 0)
            dgvReportViewer.ContextMenuStrip = MainForm.mnuContectMenu
            dgvReportViewer.ContextMenuStrip.Show(dgvReportViewer, New Point(e.X, e.Y))
            dgvReportViewer.ContextMenuStrip.Close()
        End If
    End Sub
    ''' <summary>
    ''' Entry point for each collection. It creates a new progress form and controller on every
    ''' call, registers this form as the data collector and shows the dialog modally. Prepare and
    ''' CollectReport use objProcessingDlg, so they depend on this having run first.
    ''' </summary>
    Public Sub Collect(Optional ByVal blnRefresh As Boolean = False)
        'Collect the processing
        isReferesh = blnRefresh
        Dim objProgress As Object = New ProgressDialogForm
        objProcessingDlg = New ReportScheduling.ProgressDialogController
        objProcessingDlg.ProgressDialog = objProgress
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowDialog()
    End Sub

    ''' <summary>
    ''' Shows or hides the in-form status panel at the grid's position. Showing it also turns off
    ''' grid virtual mode, hides the description frame, clears the status texts and repaints the
    ''' form, so the panel is visible before the long work starts.
    ''' </summary>
    Private Sub ShowProcessDialog(ByVal bShow As Boolean)

        If bShow = True Then
            StatusPanel.Visible = True
            txtStatusTitle.Text = "  Generating Permissions change history.. " & Chr(13) & Chr(10) & "This may take several minutes to complete. Please wait..."
            StatusPanel.BringToFront()
            StatusPanel.Location = dgvReportViewer.Location
            txtStatus.Text = ""
            txtCurrentlyProcessedFolderName.Text = ""
            FraDescription.Visible = False
            dgvReportViewer.VirtualMode = False
            Me.Refresh()
            StatusPanel.BringToFront()
            ' When the main window's warning label is visible, its cancelled state is reset before
            ' a new run.
            If MainForm.WarnLabel.Visible = True Then
                MainForm.SetCancelled(False)
            End If
        Else
            StatusPanel.Visible = False
            StatusPanel.SendToBack()
        End If


    End Sub

    ''' <summary>
    ''' Reads ViewReport rows for the chosen range and task type into objData and binds the grid.
    ''' Under On Error Resume Next a failing statement is skipped and the next one runs. The cancel
    ''' flag is checked before connecting, after connecting, on each row and after loading.
    ''' </summary>
    Public Sub CollectReport(Optional ByVal blnRefresh As Boolean = False)
        'Collect data from database 
        On Error Resume Next
        ShowProcessDialog(True)
        Dim column As DataColumn
        Dim objAccessConnection, objRsAccess As System.Object
        Dim blnConnected, blnSuccess As Boolean
        Dim mFromDate, mTomorrowDate As String

        ' InvariantCulture keeps "/" as a literal separator, so the #MM/dd/yyyy# literals parse
        ' the same whatever the regional settings. Without it, "/" in a custom format becomes the
        ' current culture's date separator.
        mFromDate = FromDatePicker.Value.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Dim tmpDate As Date
        ' The upper bound is midnight of the day after the To date. For a To date of day D, rows
        ' stamped at any time on D pass "<= #D+1#", and so do rows stamped exactly at midnight of
        ' D+1.
        tmpDate = ToDatePicker.Value.AddDays(1)
        mTomorrowDate = tmpDate.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' No culture argument is passed here, so these display copies use the current culture's
        ' separator.
        Fromdate = FromDatePicker.Value.ToString("MM/dd/yyyy")
        Todate = ToDatePicker.Value.ToString("MM/dd/yyyy")
        Viewmode = ReportSelector.Text
        On Error Resume Next
        Dim strUIText As String = String.Empty
        objAccessConnection = Nothing
        objRsAccess = Nothing
        blnConnected = False
        blnSuccess = False
        Dim tablename As String = String.Empty
        Dim strSql As String

        InitializeDataGridView(dgvReportViewer, True)

        objData.Tables.Clear()

        'Check for the process is cancelled

        strUIText = objProcessingDlg.GetHiddenTextBoxText()

        ' The first cancel check comes before any connection: it shows the empty-result panel and
        ' returns without touching the database.
        If strUIText = "C" Then
            StatusLabel.Text = "Status: Canceled"
            txtStatus.Text = "Canceling..."
            CollectAccess()
            Exit Sub
        End If

        ' Display columns for the grid. Date and Time is typed DateTime so the RowFilter
        ' comparisons below work on dates rather than text.
        Dim objDatatable As New DataTable("Report")

        column = New DataColumn
        column.ColumnName = "Task Name"
        column.DataType = Type.GetType("System.String ")
        objDatatable.Columns.Add(column)

        column = New DataColumn
        column.ColumnName = "Date and Time"
        column.DataType = Type.GetType("System.DateTime")
        objDatatable.Columns.Add(column)


        column = New DataColumn
        column.ColumnName = "Account Name"
        column.DataType = Type.GetType("System.String ")
        objDatatable.Columns.Add(column)

        column = New DataColumn
        column.ColumnName = "Share Path"
        column.DataType = Type.GetType("System.String ")
        objDatatable.Columns.Add(column)

        column = New DataColumn
        column.ColumnName = "Permissions"
        column.DataType = Type.GetType("System.String ")
        objDatatable.Columns.Add(column)

        column = New DataColumn
        column.ColumnName = "Access Type"
        column.DataType = Type.GetType("System.String ")
        objDatatable.Columns.Add(column)

        column = New DataColumn
        column.ColumnName = "Apply To"
        column.DataType = Type.GetType("System.String ")
        objDatatable.Columns.Add(column)

        column = New DataColumn
        column.ColumnName = "Selected Options"
        column.DataType = Type.GetType("System.String ")
        objDatatable.Columns.Add(column)

        column = New DataColumn
        column.ColumnName = "Task Status"
        column.DataType = Type.GetType("System.String ")
        objDatatable.Columns.Add(column)

        ' The MDB path opens an ADODB connection to the file named by DbName. The SQL path uses
        ' OpenDBConnectionEx and also fetches the prefix that goes before the table name.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objAccessConnection = CreateObject("ADODB.Connection")
            blnConnected = OpenConnection(objAccessConnection, GObj_DataHandler.DbName("ViewReport"))

        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnConnected = OpenDBConnectionEx(objAccessConnection, GObj_DataHandler.SingleSQLDbName("ViewReport"))
            tablename = GObj_DataHandler.GetTableResName("ViewReport")

        End If
        'Check for the process is cancelled
        strUIText = objProcessingDlg.GetHiddenTextBoxText()


        If strUIText = "C" Then
            StatusLabel.Text = "Status: Canceled"
            txtStatus.Text = "Canceling..."
            ' The connection is closed only when it was actually opened.
            If blnConnected Then
                CloseReportDbObjects(objAccessConnection, Nothing, True, False)
            End If
            CollectAccess()
            Exit Sub

        End If

        If blnConnected Then

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                objRsAccess = CreateObject("ADODB.Recordset")


                ' On MDB the date range and task type are filtered in the query itself. Task names
                ' match on their leading bracketed tag, so '<Grant Permissions>%' selects every
                ' TaskName starting with that tag. Unrecognised selector text falls back to all
                ' task types.
                If ReportSelector.Text = "Show All" Then
                    strSql = "Select * from [tblViewReport] Where Date >=#" & mFromDate & "# And Date <=#" & mTomorrowDate & "# ORDER BY Date DESC"
                    blnSuccess = OpenRecordSet(objRsAccess, strSql, objAccessConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
                ElseIf ReportSelector.Text = "Grant Permissions" Then
                    strSql = "Select * from [tblViewReport] Where Date >=#" & mFromDate & "# And Date <=#" & mTomorrowDate & "# And TaskName like '<Grant Permissions>%' ORDER BY Date DESC"
                    blnSuccess = OpenRecordSet(objRsAccess, strSql, objAccessConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
                ElseIf ReportSelector.Text = "Revoke Permissions" Then
                    strSql = "Select * from [tblViewReport] Where Date >=#" & mFromDate & "# And Date <=#" & mTomorrowDate & "# And TaskName like '<Revoke Permissions>%' ORDER BY Date DESC"
                    blnSuccess = OpenRecordSet(objRsAccess, strSql, objAccessConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)

                ElseIf ReportSelector.Text = "Copy Permissions " Then
                    strSql = "Select * from [tblViewReport] Where Date >=#" & mFromDate & "# And Date <=#" & mTomorrowDate & "# And TaskName like '<Copy Permissions>%' ORDER BY Date DESC"
                    blnSuccess = OpenRecordSet(objRsAccess, strSql, objAccessConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)


                ElseIf ReportSelector.Text = "Modify Permissions" Then
                    strSql = "Select * from [tblViewReport] Where Date >=#" & mFromDate & "# And Date <=#" & mTomorrowDate & "# And TaskName like '<Modify Permissions>%' ORDER BY Date DESC"
                    blnSuccess = OpenRecordSet(objRsAccess, strSql, objAccessConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)


                Else
                    strSql = "Select * from [tblViewReport] Where Date >=#" & mFromDate & "# And Date <=#" & mTomorrowDate & "# ORDER BY Date DESC"
                    blnSuccess = OpenRecordSet(objRsAccess, strSql, objAccessConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
                End If

            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' The SQL path reads the whole table, newest first. The date and task filters are
                ' applied afterwards through DefaultView.RowFilter.
                strSql = "Select * from [" & tablename & "tblViewReport] ORDER BY Date DESC"
                blnSuccess = OpenRecordsetEx(objAccessConnection, objRsAccess, strSql)
            End If

            If blnSuccess Then


                Dim dr As DataRow

                ' Forward-only loop. Each record is copied into the display column names, mapping
                ' ApplyOnTo to Apply To and Action Performed to Selected Options, and its date is
                ' reported to the dialog. A cancel ends the loop, but the rows read so far are
                ' still added and bound.
                While Not objRsAccess.EOF

                    'Check for the process is cancelled
                    strUIText = objProcessingDlg.GetHiddenTextBoxText()

                    If strUIText = "C" Then
                        StatusLabel.Text = "Status: Canceled"
                        txtStatus.Text = "Canceling..."
                        Exit While
                    End If

                    dr = objDatatable.NewRow()
                    dr("Task Name") = objRsAccess("TaskName").Value
                    dr("Date and Time") = objRsAccess("Date").Value
                    objProcessingDlg.CurrentlyProcessingForChangeReport(objRsAccess("Date").Value.ToString)
                    dr("Account Name") = objRsAccess("Account Name").Value
                    dr("Share Path") = objRsAccess("Share Path").Value
                    dr("Permissions") = objRsAccess("Permissions").Value
                    dr("Access Type") = objRsAccess("AccessType").Value
                    dr("Apply To") = objRsAccess("ApplyOnTo").value
                    dr("Selected Options") = objRsAccess("Action Performed").Value
                    dr("Task Status") = objRsAccess("Task Status").Value
                    objDatatable.Rows.Add(dr)
                    objRsAccess.MoveNext()
                End While
                objData.Tables.Add(objDatatable)

                ' After the loop the dialog moves to its loading stage, and its cancel button is
                ' hidden for the remaining steps.
                objProcessingDlg.LoadChangeHistory()
                txtStatus.Text = "Loading Data..."
                objProcessingDlg.ShowCancelButton(False)

                ' The DefaultView is bound first and then filtered, so the grid shows only
                ' matching rows. On MDB this repeats the query's own filter; on SQL it is the only
                ' filter. For example, "Revoke Permissions" adds [Task Name] like '<Revoke
                ' Permissions>%' to the date bounds.
                If ReportSelector.Text = "Show All" Then

                    dgvReportViewer.DataSource = objData.Tables(0).DefaultView
                    objData.Tables(0).DefaultView.RowFilter = "[Date and Time] >=#" & mFromDate & "# And [Date and Time] <=#" & mTomorrowDate & "#"

                ElseIf ReportSelector.Text = "Grant Permissions" Then
                    dgvReportViewer.DataSource = objData.Tables(0).DefaultView
                    objData.Tables(0).DefaultView.RowFilter = "[Date and Time] >=#" & mFromDate & "# And [Date and Time] <=#" & mTomorrowDate & "# And [Task Name] like '<Grant Permissions>%'"
                ElseIf ReportSelector.Text = "Revoke Permissions" Then
                    dgvReportViewer.DataSource = objData.Tables(0).DefaultView

                    objData.Tables(0).DefaultView.RowFilter = "[Date and Time] >=#" & mFromDate & "# And [Date and Time] <=#" & mTomorrowDate & "# And [Task Name] like '<Revoke Permissions>%'"

                ElseIf ReportSelector.Text = "Copy Permissions " Then
                    dgvReportViewer.DataSource = objData.Tables(0).DefaultView

                    objData.Tables(0).DefaultView.RowFilter = "[Date and Time] >=#" & mFromDate & "# And [Date and Time] <=#" & mTomorrowDate & "# And [Task Name] like '<Copy Permissions>%'"

                ElseIf ReportSelector.Text = "Modify Permissions" Then
                    dgvReportViewer.DataSource = objData.Tables(0).DefaultView
                    objData.Tables(0).DefaultView.RowFilter = "[Date and Time] >=#" & mFromDate & "# And [Date and Time] <=#" & mTomorrowDate & "# And [Task Name] like '<Modify Permissions>%'"

                End If

                ' Now is converted to a string in the current culture. The same text appears in
                ' the label and goes to export and email.
                ReportDate = System.DateTime.Now

                'Check for the process is cancelled
                strUIText = objProcessingDlg.GetHiddenTextBoxText()
                If strUIText = "C" Then

                    StatusLabel.Text = "Status: Canceled"
                Else
                    StatusLabel.Text = "Status: Success"

                End If
                GeneratedLabel.Text = "Generated on: " & ReportDate

                If dgvReportViewer.RowCount >= 1 Then
                    MainForm.SetDataAvailableforReportViewer(False)
                End If


                ' When there are rows, the grid is shown and export, preview and email are
                ' enabled. With no rows, the description frame takes the grid's place and those
                ' buttons are disabled.
                If dgvReportViewer.RowCount >= 1 Then
                    dgvReportViewer.Visible = True
                    FraDescription.Visible = False
                    StatusPanel.Visible = False
                    ShowReporTBCButton(True)

                Else
                    dgvReportViewer.Visible = False
                    FraDescription.Visible = True
                    StatusPanel.Visible = False
                    FraDescription.Location = dgvReportViewer.Location
                    ShowReporTBCButton(False)

                End If

                If dgvReportViewer.Rows.Count = 0 Then
                    txtStatusTitle.Text = " "
                    dgvReportViewer.Columns.Clear()
                    txtCurrentlyProcessedFolderName.Text = ""
                    txtStatus.Text = "No Data Found"
                End If

                ' The recordset is closed with the helper that matches its backend, and the
                ' connection is closed the same way below.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(objRsAccess, True)
                Else
                    CloseRecordsetEx(objRsAccess)
                End If


            End If
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objAccessConnection)
            Else
                CloseDBConnectionEx(objAccessConnection)
            End If

        End If
        ' Also covers a failed connection or query: an empty grid ends with the No Data Found
        ' panel.
        If dgvReportViewer.Rows.Count = 0 Then
            CollectAccess()
        End If
        dgvReportViewer.Focus()


    End Sub

    ''' <summary>
    ''' Shared empty-result display used after a cancel and when no data is found. It hides the
    ''' grid, puts the description frame in its place, disables the report buttons and clears the
    ''' columns.
    ''' </summary>
    Private Sub CollectAccess()
        dgvReportViewer.Visible = False
        FraDescription.Visible = True
        StatusPanel.Visible = False
        FraDescription.Location = dgvReportViewer.Location
        ShowReporTBCButton(False)
        txtStatusTitle.Text = " "
        dgvReportViewer.Columns.Clear()
        txtCurrentlyProcessedFolderName.Text = ""
        txtStatus.Text = "No Data Found"
    End Sub
    ''' <summary>
    ''' Runs while the dialog created by Collect exists. It configures the dialog for an
    ''' indeterminate, cancellable run, performs the whole collection synchronously, then closes the
    ''' dialog and repaints the grid.
    ''' </summary>
    Public Sub Prepare()

        objProcessingDlg.ShowProgressBar(False)
        objProcessingDlg.ShowCancelButton(True)

        objProcessingDlg.SetTitle("Generating permissions change history...")
        objProcessingDlg.StatusForPermissionChangeReport()
        CollectReport(isReferesh)

        objProcessingDlg.CloseDialog()
        dgvReportViewer.Refresh()

    End Sub

    ''' <summary>
    ''' Preview, export and email are the buttons that depend on collected data, so they are toggled
    ''' together.
    ''' </summary>
    Private Sub ShowReporTBCButton(ByVal blnEnable As Boolean)
        'Enable/Disable buttons according to Report generation
        If blnEnable = True Then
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
    ''' Refresh plus DoEvents lets status changes repaint while CollectReport runs on the UI thread.
    ''' Without them, the texts would appear only when the run ends. DoEvents also lets queued input
    ''' run in the middle of a collection.
    ''' </summary>
    Private Sub txtStatus_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtStatus.TextChanged
        txtStatus.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub txtStatus_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtStatus.Enter
        txtStatus.Refresh()
    End Sub

    ''' <summary>
    ''' Same repaint-and-pump pattern for the name of the item currently being processed.
    ''' </summary>
    Private Sub txtCurrentlyProcessedFolderName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCurrentlyProcessedFolderName.TextChanged
        txtCurrentlyProcessedFolderName.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Private Sub txtCurrentlyProcessedFolderName_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCurrentlyProcessedFolderName.Enter
        txtCurrentlyProcessedFolderName.Refresh()
    End Sub

    ''' <summary>
    ''' Joins the grid's header texts with commas. With columns "Task Name" and "Date and Time" it
    ''' returns "[Task Name],[Date and Time]", or "Task Name,Date and Time" when blnOutfile is True.
    ''' A grid with no columns returns Nothing.
    ''' </summary>
    Private Function dgvheader(ByRef dgv As System.Windows.Forms.DataGridView, Optional ByVal blnOutfile As Boolean = False) As String
        Dim i As Short

        Dim strheader As String = Nothing
        Dim strheadercsv As String = Nothing

        If dgv.ColumnCount > 0 Then
            If blnOutfile = False Then
                strheadercsv = strheadercsv & "[" & dgv.Columns.Item(0).HeaderText & "]"

                For i = 1 To dgv.ColumnCount - 1
                    strheadercsv = strheadercsv & ",[" & dgv.Columns.Item(i).HeaderText & "]"
                Next
            Else
                strheadercsv = strheadercsv & dgv.Columns.Item(0).HeaderText

                For i = 1 To dgv.ColumnCount - 1
                    strheadercsv = strheadercsv & "," & dgv.Columns.Item(i).HeaderText
                Next
            End If
        End If
        strheader = strheadercsv
        Return strheader
    End Function
    ''' <summary>
    ''' Reads only the Date column, in ascending order, to choose the initial picker range. To
    ''' becomes the newest entry, and From becomes 30 days before it, or the oldest entry when the
    ''' history spans 30 days or less. On Error Resume Next skips any statement that fails.
    ''' </summary>
    Public Sub initializedate()
        On Error Resume Next
        Dim column As DataColumn
        Dim objAccessConnection, objRsAccess As System.Object
        Dim blnSuccess As Boolean
        Dim blnConnected As Boolean
        Dim strUIText As String = String.Empty
        Dim strSql As String

        objAccessConnection = Nothing
        objRsAccess = Nothing

        blnConnected = False
        blnSuccess = False
        Dim objRowTmp As DataRow
        Dim tablename As String = String.Empty

        objData.Tables.Clear()
        Dim objDatatable As New DataTable("Report")
        column = New DataColumn
        column.ColumnName = "Date and Time"
        column.DataType = Type.GetType("System.Date ")
        objDatatable.Columns.Add(column)


        ' Same backend split and table prefix as in CollectReport.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objAccessConnection = CreateObject("ADODB.Connection")
            blnConnected = OpenConnection(objAccessConnection, GObj_DataHandler.DbName("ViewReport"))

        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnConnected = OpenDBConnectionEx(objAccessConnection, GObj_DataHandler.SingleSQLDbName("ViewReport"))
            tablename = GObj_DataHandler.GetTableResName("ViewReport")

        End If


        If blnConnected Then
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objRsAccess = CreateObject("ADODB.Recordset")

                strSql = "Select Date from [tblViewReport] ORDER BY Date"
                blnSuccess = OpenRecordSet(objRsAccess, strSql, objAccessConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strSql = "Select Date from [" & tablename & "tblViewReport] ORDER BY Date"
                blnSuccess = OpenRecordsetEx(objAccessConnection, objRsAccess, strSql)
            End If


            ' Because of the ascending order, the first row holds the oldest date and the last row
            ' the newest.
            If blnSuccess Then
                While Not objRsAccess.EOF
                    objRowTmp = objDatatable.NewRow()
                    objRowTmp("Date and Time") = objRsAccess("Date").Value
                    objDatatable.Rows.Add(objRowTmp)
                    objRsAccess.MoveNext()
                End While
                objData.Tables.Add(objDatatable)
                objData.Tables(0).DefaultView.RowFilter = "ORDER BY Date and Time"

                Dim iTotal As Int32 = objData.Tables(0).Rows.Count
                Dim dtMax As Date = objData.Tables(0).Rows(iTotal - 1)(0).ToString
                Dim dtMin As Date = objData.Tables(0).Rows(0)(0).ToString

                If ISEmpty(dtMin) = False Then
                    ' Worked example: with the newest entry on day 100 and the oldest on day 90,
                    ' day 70 falls before the oldest, so From becomes day 90. With the oldest on
                    ' day 10, From becomes day 70.
                    Dim dtTmp As Date = dtMax.AddDays(-30)
                    If dtTmp > dtMin Then
                        dtTmp = dtMax.AddDays(-30)
                    ElseIf dtTmp = dtMin Then
                        dtTmp = objData.Tables(0).Rows(0)(0).ToString
                    ElseIf dtTmp < dtMin Then
                        dtTmp = objData.Tables(0).Rows(0)(0).ToString
                    End If
                    FromDatePicker.Value = dtTmp.ToShortDateString
                Else
                    FromDatePicker.Value = Date.Now.ToShortDateString

                End If
                If ISEmpty(dtMax) = False Then
                    ToDatePicker.Value = dtMax.ToShortDateString
                Else
                    ToDatePicker.Value = Date.Now.ToShortDateString

                End If

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(objRsAccess, True)
                Else
                    CloseRecordsetEx(objRsAccess)
                End If
            Else
                ' When the query fails, both pickers fall back to today.
                FromDatePicker.Value = Date.Now.ToShortDateString
                ToDatePicker.Value = Date.Now.ToShortDateString
            End If

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objAccessConnection)
            Else
                CloseDBConnectionEx(objAccessConnection)
            End If


        End If

    End Sub

    ''' <summary>
    ''' Ignored until Load has finished. A From date later than the To date gets a warning and the
    ''' empty-result panel, with no query; equal dates are allowed. Otherwise the columns are
    ''' cleared and a refresh collection starts.
    ''' </summary>
    Private Sub btnShowHistory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowHistoryButton.Click
        Try
            If isload Then
                If FromDatePicker.Value > ToDatePicker.Value Then
                    MsgBox("From date should be lesser than To date.", MsgBoxStyle.Exclamation + vbOKOnly, "NTFS Security Manager")
                    dgvReportViewer.Visible = False
                    FraDescription.Visible = True
                    StatusPanel.Visible = False
                    FraDescription.Location = dgvReportViewer.Location
                    ShowReporTBCButton(False)
                    txtStatusTitle.Text = " "
                    dgvReportViewer.Columns.Clear()
                    txtCurrentlyProcessedFolderName.Text = ""
                    txtStatus.Text = "No Data Found"
                Else
                    dgvReportViewer.Columns.Clear()
                    Collect(True)
                End If
            End If
        Catch ex As Exception
            ' Err.Number and Err.Description are read inside the Catch block and logged under the
            ' help keyword.
            mGlob.WriteToLog(Err.Number, Err.Description, mmHelpFileKeyWord, "Show History")
        End Try

    End Sub
#End Region

End Class
End Namespace
