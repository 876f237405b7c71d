' Windows Forms screen that lists scheduled report tasks and lets the user inspect, edit or delete
' them. The tree has a root node plus one child per task that exists both in tblScheduleMain and
' in the job scheduler COM object. Selecting the root fills the grid with one row per task (run-as
' account, schedule, type, exported-files link), and selecting a task fills it with one row per
' report from tblScheduledReports. Every database read branches on
' ADConnectionManager.BackEndDatabase, using the ADODB helpers against the MDB file or the Ex
' helpers plus a table-name prefix for SQL. The report category and the two permission-selection
' flags loaded for the current task are kept in form fields, so the column layout, the link
' cursor, the cell-click handler and the edit dialog agree on which columns hold what. The form
' fills itself once, on its first Activated event, not in Load.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6.Support
Namespace ReportScheduling
Partial Friend Class ScheduledTasksForm
	Inherits System.Windows.Forms.Form
	
    Private Const BACK_COLOR As Short = 6
    Private Const FORE_COLOR As Short = 5
    Private Const INDENT_WIDTH As Short = 250
    Private Const EOL_MARKER As String = vbCrLf

    Dim strDefaultFullHostName As String
    Dim strDefaultReportTitle As String
    ''' <summary>
    ''' Cleared in Load and set by the first Activated event, so the tree and grid are built only
    ''' once and not every time the form regains focus.
    ''' </summary>
    Dim formLoaded As Boolean
    Dim cDelete As Boolean
    ''' <summary>
    ''' Settings object shared with the edit dialogs: cmdEditServ_Click fills it, hands it to the
    ''' dialog, and reads IsDirty afterwards to decide whether the grid must be reloaded.
    ''' </summary>
    Private gTaskSettings As New ScheduledTask
    ''' <summary>
    ''' True when at least one report of the current task needs criteria collected.
    ''' FillFormWithTaskDetails resets it to False and sets it from its report loop, and
    ''' cmdEditServ_Click sets it through TaskContainsCustomData for domain user resource reports.
    ''' </summary>
    Private gblnCriteriaRequired As Boolean
    ''' <summary>
    ''' Category of the last built-in task loaded. It is reset to Unknown for standard tasks and in
    ''' Load, and it picks the grid column layout, the link cells and the dialog settings.
    ''' </summary>
    Private gScheduledReportCategory As PowerExportForm.ReportCategory
    ''' <summary>
    ''' For permission reports, True when the task also needs a users-and-groups selection; this
    ''' adds a column and shifts the export, print and e-mail columns right by one.
    ''' </summary>
    Private mblnPermissionReportsRequireUsersAndGroupsSelection As Boolean
    ''' <summary>
    ''' For permission reports, True when the task needs a shared-folder selection; the click
    ''' handler then opens the host form in shared-folder mode.
    ''' </summary>
    Private mblnPermissionReportsRequireSharedFolderSelection As Boolean
    Public mb_RefreshGrid As Boolean
    Public mb_RefreshTree As Boolean
	
    ''' <summary>
    ''' Deletes the task named by the selected tree node, or by the first cell of the selected grid
    ''' row when the root is selected, then rebuilds the tree and shows the root's task list again.
    ''' </summary>
    Private Sub cmdDelServ_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelServ.Click
        Dim strTaskName As String
        strTaskName = ""
        ' The root node is added with an empty key, so an empty Name means the root is selected;
        ' task nodes use the trimmed task name as their key.
        If tvwEnterprise.SelectedNode.Name <> "" Then
            strTaskName = tvwEnterprise.SelectedNode.Text
        Else
            If flxSchDetails.SelectedRows(0).Cells(0).Value <> "" Then
                strTaskName = flxSchDetails.SelectedRows(0).Cells(0).Value
            End If
        End If
        ' With nothing resolved, such as an empty first cell under the root, the handler does
        ' nothing.
        If mGlob.ISEmpty(strTaskName) = False Then
            ' DefaultButton2 makes No the default answer, so pressing Enter does not delete.
            If MsgBox("Are you sure you want to delete the task '" & strTaskName & "'?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "NTFS Security Manager") = MsgBoxResult.No Then Exit Sub
            DeleteScheduledTask(strTaskName)
            ' The tree is rebuilt after the deletion so the removed task's node disappears; the
            ' root is then selected and a click is simulated so the grid shows the remaining
            ' tasks.
            FillTreeWithTasks()
            tvwEnterprise.SelectedNode = tvwEnterprise.Nodes(0)
            tvwEnterprise_NodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
            ' GetNodeCount(True) counts every node including the root, so a count of 1 or less
            ' means no tasks remain and Edit/Delete are disabled.
            SetButtonState(tvwEnterprise.GetNodeCount(True) <= 1)
            DomainTreeHelpers.RemoveFromTaskXML(NTFSManagerCommon.mGlob.CurrentPath("Schedules.XML", True), strTaskName)
        End If
    End Sub
	
    ''' <summary>
    ''' Collects everything the edit dialog needs for the chosen task into gTaskSettings, opens
    ''' either the archive or the power export dialog by the task's export format, and reloads the
    ''' view if the dialog reports changes.
    ''' </summary>
    Private Sub cmdEditServ_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditServ.Click
        On Error GoTo Err_cmdeditserv
        Dim strTaskName As String
        Dim strDatabaseName As String

        ' The name resolution matches cmdDelServ_Click: the task node's text, or the first grid
        ' cell when the root is selected.
        If tvwEnterprise.SelectedNode.Name <> "" Then
            strTaskName = tvwEnterprise.SelectedNode.Text
        Else
            strTaskName = flxSchDetails.SelectedRows(0).Cells(0).Value
        End If
        My.Forms.MainForm.MessageLabel.Text = "Loading details of " & Quotes(strTaskName) & "..."
        ' Nodes.Find looks up the task node by its key, which is the trimmed task name. A name
        ' with no node raises an error that ends in Err_cmdeditserv. Tag "S" marks a standard
        ' task; other tasks are built-in and need their category read first.
        If tvwEnterprise.Nodes.Find(strTaskName, True)(0).Tag <> "S" Then
            ' The same choice recurs throughout: the MDB backend uses the schedule database file
            ' name, and the SQL backend uses the single SQL database name.
            strDatabaseName = IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Schedule"), GObj_DataHandler.SingleSQLDbName("Schedule"))
            Dim strTableName As String
            strTableName = GObj_DataHandler.GetTableResName("Schedule")
            ' This first lookup supplies only the category variable; the two permission-selection
            ' arguments are passed as Nothing.
            DomainTreeHelpers.GetScheduledReportUserAndShareListSelectionProperties(strTaskName, strDatabaseName, strTableName, gScheduledReportCategory, Nothing, Nothing)
            ' Domain user resource reports need to know whether any report needs criteria.
            ' TaskContainsCustomData returns True at the first such report.
            If gScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then
                strDatabaseName = IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Schedule"), GObj_DataHandler.SingleSQLDbName("Schedule"))
                gblnCriteriaRequired = TaskContainsCustomData(strTaskName, strDatabaseName, GObj_DataHandler.GetTableResName("Schedule"))
            Else
                ' Permission reports need a second lookup that fills the users-and-groups and
                ' shared-folder flags read later by the grid and the dialog.
                If gScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
                    strDatabaseName = IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Schedule"), GObj_DataHandler.SingleSQLDbName("Schedule"))
                    Dim strReportTableName As String
                    strReportTableName = GObj_DataHandler.GetTableResName("Schedule")
                    DomainTreeHelpers.GetScheduledReportUserAndShareListSelectionProperties(strTaskName, strDatabaseName, strReportTableName, Nothing, mblnPermissionReportsRequireUsersAndGroupsSelection, mblnPermissionReportsRequireSharedFolderSelection)
                End If
            End If
        End If
        strDatabaseName = IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Schedule"), GObj_DataHandler.SingleSQLDbName("Schedule"))
        ' The export format is written back ByRef into gTaskSettings.TaskExportFormat and later
        ' chooses which dialog opens.
        GetExportFormatForTask(strTaskName, strDatabaseName, gTaskSettings.TaskExportFormat, GObj_DataHandler.GetTableResName("Schedule"))
        gTaskSettings.Initialize()
        With gTaskSettings
            .Mode = "Edit"
            .TaskName = strTaskName
            ' Tag "S" gives the standard task type; any other tag counts as built-in.
            .TaskType = IIf(tvwEnterprise.Nodes.Find(strTaskName, True)(0).Tag = "S", DomainTreeHelpers.TaskType2.TaskTypeStandard, DomainTreeHelpers.TaskType2.TaskTypeBuiltin)
            .HasCustomData = gblnCriteriaRequired
            .HasReportRequiringSharesListSelection = mblnPermissionReportsRequireSharedFolderSelection
            .HasReportRequiringUsersListSelection = mblnPermissionReportsRequireUsersAndGroupsSelection
            .ScheduledReportCategory = gScheduledReportCategory
        End With
        MoveDataForTaskEx("Temp", gTaskSettings)
        ' "Archive" tasks open ArchiveExportForm and all other formats open PowerExportForm; both
        ' receive the same settings object.
        If gTaskSettings.TaskExportFormat = "Archive" Then
            My.Forms.ArchiveExportForm.gTaskSettings = gTaskSettings
            My.Forms.ArchiveExportForm.ShowDialog()
            ' Assigning Nothing to a My.Forms default instance disposes it, so the next edit
            ' builds a fresh dialog rather than reusing the closed one.
            My.Forms.ArchiveExportForm = Nothing
            Me.Refresh()
        Else
            My.Forms.PowerExportForm.gTaskSettings = gTaskSettings
            My.Forms.PowerExportForm.ShowDialog()
            My.Forms.PowerExportForm = Nothing
            Me.Refresh()
        End If
        ' Only a dialog that changed something triggers a reload. The reload matches the current
        ' selection: per-task details for a task node, the task list for the root.
        If gTaskSettings.IsDirty Then
            If tvwEnterprise.SelectedNode.Name <> "" Then
                FillFormWithTaskDetails()
            Else
                LoadTaskDetails()
            End If
        End If
        Exit Sub
' Any failure while gathering settings or showing the dialog clears the status label and is logged
' rather than shown to the user.
Err_cmdeditserv:
        My.Forms.MainForm.MessageLabel.Text = vbNullString
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmSchedule", "cmdEditServ_Click")
    End Sub
	
    Private Sub cmdExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdExit.Click
        Me.Close()
    End Sub
	
	''' <summary>
	''' Refresh runs on every activation, but the tree and grid are filled only on the first one,
	''' guarded by formLoaded.
	''' </summary>
	Private Sub frmSchedule_Activate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        On Error GoTo Err_activate
        Me.Refresh()

        If formLoaded Then Exit Sub
        formLoaded = True

		' Dropping all columns first leaves an empty grid if the tree cannot be filled.
		flxSchDetails.ColumnCount = 0
		
        ' FillTreeWithTasks returns False only when the scheduler COM object cannot be created.
        ' The grid is then hidden and the user is told the tasks could not be loaded for this
        ' computer.
        If Not FillTreeWithTasks() Then
            flxSchDetails.Visible = False
            SetDefaultNodeParams()
            MsgBox("Unable to load Scheduled Tasks for '" & Environ("COMPUTERNAME") & "'", MsgBoxStyle.Information, "NTFS Security Manager")
            Exit Sub
        End If
        
        EnableTreeviewTooltips(tvwEnterprise)
		
        ' The root is selected so later handlers that read SelectedNode have a node; the grid then
        ' shows the task list, which belongs to the root.
        If tvwEnterprise.Nodes.Count > 0 Then
            tvwEnterprise.SelectedNode = tvwEnterprise.Nodes(0)
        End If
		
        LoadTaskDetails()
        ' Edit and Delete stay disabled while the task list has no rows.
        SetButtonState(flxSchDetails.RowCount = 0)

        SetDefaultNodeParams()
        Exit Sub

' Activation errors are shown in a message box, not logged.
Err_activate:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Form Activate")
    End Sub

    ''' <summary>
    ''' Resets the one-time fill flag and the category and flags, and assigns the image list, so the
    ''' first Activated event starts with no task assumed.
    ''' </summary>
    Private Sub frmSchedule_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        lblExportedFiles.ForeColor = System.Drawing.Color.Blue
        formLoaded = False
        tvwEnterprise.ImageList = test
        tvwEnterprise.ImageKey = "tasks"
        tvwEnterprise.SelectedImageKey = "tasks"
        gScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_Unknown
        mblnPermissionReportsRequireUsersAndGroupsSelection = False
        mblnPermissionReportsRequireSharedFolderSelection = False
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Selects the root when no node is selected. Several handlers read SelectedNode without
    ''' checking for Nothing.
    ''' </summary>
    Private Sub SetDefaultNodeParams()
        If tvwEnterprise.Nodes.Count > 0 Then
            If tvwEnterprise.SelectedNode Is Nothing Then tvwEnterprise.SelectedNode = tvwEnterprise.Nodes(0)
        End If
    End Sub
	
    ''' <summary>
    ''' Builds the six-column layout of the root view. Setting ColumnCount to 0 first drops all
    ''' previous columns and rows.
    ''' </summary>
    Private Sub FillGridProperties()
        Dim grd As System.Windows.Forms.DataGridView
        grd = flxSchDetails
        grd.ColumnCount = 0
        grd.AllowUserToResizeColumns = True
        grd.AllowUserToResizeRows = True
        grd.ColumnCount = 6
        ' With the new-row placeholder turned off, RowCount counts only data rows, so RowCount - 1
        ' is always the last added row in the fill loops.
        grd.AllowUserToAddRows = False
        grd.Columns(0).HeaderText = "Task Name"
        grd.Columns(1).HeaderText = "Run as"
        grd.Columns(2).HeaderText = "Schedule"
        grd.Columns(3).HeaderText = "Report Type"
        grd.Columns(4).HeaderText = "Exported Files"
        grd.Columns(5).HeaderText = "E-mail"
        grd = Nothing
    End Sub
	
    ''' <summary>
    ''' Rebuilds the grid columns from a tab-separated heading string, one heading per column. For
    ''' example, the six tab-separated standard-task headings produce six columns named in order.
    ''' The headings must not outnumber intNoOfColumns, or Columns(intCount) runs past the end. With
    ''' no selected node, the grid is left with zero columns.
    ''' </summary>
    Private Sub SetWidthOfGridElement(ByRef strHeadings As String, ByRef intNoOfColumns As Short)
        Dim intCount As Short
        Dim arrColHeadings() As String = Nothing
        Dim grd As System.Windows.Forms.DataGridView
        grd = flxSchDetails
        grd.ColumnCount = 0
        If Not tvwEnterprise.SelectedNode Is Nothing Then
            grd.ColumnCount = intNoOfColumns
            ' Only tabs split headings, so the vbNewLine inside the "Export Folder" heading stays
            ' in that one header as a second text line.
            arrColHeadings = strHeadings.Split(ControlChars.Tab)
            For intCount = 0 To arrColHeadings.GetLength(0) - 1
                grd.Columns(intCount).HeaderText = arrColHeadings(intCount)
            Next
            arrColHeadings = Nothing
            Dim sglRemainderForLast As Short
            sglRemainderForLast = 300
        End If
        grd = Nothing
    End Sub
	
    ''' <summary>
    ''' Shows one task: it fills the header labels, picks the column layout from the task type and
    ''' permission flags, then adds one grid row per report of the task from tblScheduledReports. It
    ''' also sets gblnCriteriaRequired and the category fields that other handlers read later.
    ''' </summary>
    Private Sub FillFormWithTaskDetails()
        Dim intReportNumber As Integer
        Dim intExtra As Short
        Dim Task As Object = Nothing
        Dim RptObj As Object
        Dim rs As Object = Nothing
        RptObj = Nothing
        Dim strDefaultFullHostName As String
        Dim strName As String
        Dim strText As String
        Dim strtaskType As String
        Dim strHeight As Single
        Dim strResName As String = String.Empty
        Me.Cursor = Cursors.WaitCursor
        ' True shows the task description frame and moves the grid below it.
        SetMDIChildWindowState(True)
        With gTaskSettings
            ' Repainting is frozen until the rows are filled and released again by
            ' LockWindowUpdate(0) near the end.
            LockWindowUpdate(Me.Handle.ToInt32)
            .Initialize()
            strtaskType = IIf(tvwEnterprise.SelectedNode.Tag = "S", "Standard", "Built-in")
            If strtaskType <> "Standard" Then 'if we are dealing with an edit to an advanced schedule, get the advanced settings
                With tvwEnterprise.SelectedNode
                    Dim curTreeviewText As String
                    curTreeviewText = .Text
                    ' For built-in tasks, one lookup fills the category and both permission flags
                    ' together. The node's text is saved before the lookup and written back after
                    ' it, so the caption is unchanged.
                    DomainTreeHelpers.GetScheduledReportUserAndShareListSelectionProperties(curTreeviewText, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Schedule"), GObj_DataHandler.SingleSQLDbName("Schedule")), GObj_DataHandler.GetTableResName("Schedule"), gScheduledReportCategory, mblnPermissionReportsRequireUsersAndGroupsSelection, mblnPermissionReportsRequireSharedFolderSelection)
                    .Text = curTreeviewText
                End With
            Else 'if dealing with standard schedule, make sure we have no assumed value for each of these properties determined during a previous edit of a different schedule type
                gScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_Unknown
                mblnPermissionReportsRequireSharedFolderSelection = False
                mblnPermissionReportsRequireUsersAndGroupsSelection = False
            End If
            ' Layout choice: standard tasks and domain user resource reports get six columns.
            ' Permission reports get seven columns when they need both accounts and shared
            ' folders, or six when they need only shared folders. Any other case leaves the
            ' columns as they were.
            If gScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Or strtaskType = "Standard" Then
                SetWidthOfGridElement("Report Name" & vbTab & "Servers/Domains" & vbTab & "Export As" & vbTab & "Export Folder" & vbNewLine & "(Export Path\Task Name)" & vbTab & "Printer" & vbTab & "E-mail", 6)
            Else
                If gScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
                    If mblnPermissionReportsRequireUsersAndGroupsSelection And mblnPermissionReportsRequireSharedFolderSelection Then
                        SetWidthOfGridElement("Report Name" & vbTab & "User/Group Accounts" & vbTab & "Shared Folders" & vbTab & "Export As" & vbTab & "Export Folder" & vbNewLine & "(Export Path\Task Name)" & vbTab & "Printer" & vbTab & "E-mail", 7)
                    ElseIf mblnPermissionReportsRequireSharedFolderSelection Then
                        SetWidthOfGridElement("Report Name" & vbTab & "Shared Folders" & vbTab & "Export As" & vbTab & "Export Folder" & vbNewLine & "(Export Path\Task Name)" & vbTab & "Printer" & vbTab & "E-mail", 6)
                    End If
                End If
            End If
            Dim currentNodeText As String
            currentNodeText = tvwEnterprise.SelectedNode.Text
            ' LoadTaskProperties fills the task name, report type, schedule and run-as labels; the
            ' node text is again saved and restored around the call.
            LoadTaskProperties(currentNodeText)
            tvwEnterprise.SelectedNode.Text = currentNodeText
            ' Reset before the loop, which turns it on once any report needs criteria.
            Me.gblnCriteriaRequired = False

            ' The Reports object exists only for built-in tasks, where it turns stored report IDs
            ' into display names and answers the criteria question.
            If Not strtaskType = "Standard" Then
                RptObj = New NTFSManagerAnalyser.Reports
            End If

            ' intExtra shifts the export, print and e-mail cells right when an accounts column is
            ' present. With the seven-column layout and intExtra = 1, Export As lands in column 3
            ' and E-mail in column 6. With six columns they land in 2 and 5.
            intExtra = 0
            ' Both queries return the task's reports ordered by report name. On SQL the table name
            ' is prefixed with the resource name from GetTableResName.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Task = CreateObject("ADODB.Connection")
                rs = CreateObject("ADODB.Recordset")
                OpenConnection(Task, GObj_DataHandler.DbName("Schedule"))
                OpenRecordSet(rs, "Select [TaskName], [Report Name], [Export], [Export Path], [Export Format], [Print], [Printer],[Email],[To Address] from [tblScheduledReports] where taskname=" & Quotes(tvwEnterprise.SelectedNode.Text) & " order by [Report Name]", Task, DomainTreeHelpers.CursorType.adOpenDynamic, DomainTreeHelpers.LockType.adLockPessimistic)
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If OpenDBConnectionEx(Task, GObj_DataHandler.SingleSQLDbName("Schedule")) Then
                    strResName = GObj_DataHandler.GetTableResName("Schedule")
                    OpenRecordsetEx(Task, rs, "Select [TaskName], [Report Name], [Export], [Export Path], [Export Format], [Print], [Printer],[Email],[To Address] from [" & strResName & "tblScheduledReports] where taskname=" & Quotes(tvwEnterprise.SelectedNode.Text) & " order by [Report Name]")
                End If
            End If
            Do While Not rs.EOF
                With flxSchDetails
                    strHeight = 0
                    .RowCount = .RowCount + 1
                    lblCaption.Text = ""
                    lblCaption.Height = VB6.TwipsToPixelsY(15)
                    lblCaption.Width = VB6.TwipsToPixelsX(15)
                    If strtaskType = "Standard" Then
                        ' A standard task stores an internal tab name; it is turned into its
                        ' display name just before the cell is written.
                        strText = Nvl(rs("Report Name").value)
                        strName = strText
                    Else
                        ' A built-in task stores an ID such as "Report12". Removing "Report"
                        ' leaves "12", which is kept as an Integer in the row Tag. The cell-click
                        ' handler rebuilds "Report12" from that Tag.
                        strName = rs("Report Name").Value
                        strText = RptObj.GetReportName(strName)
                        ' Once one report needs criteria, the flag stays True for the rest of the
                        ' loop.
                        If Not Me.gblnCriteriaRequired Then
                            Me.gblnCriteriaRequired = RptObj.IsCriteriaRequiredToCollect(strName)
                        End If
                        intReportNumber = Replace(rs("Report Name").value, "Report", "", 1, -1)
                        .Rows(.RowCount - 1).Tag = intReportNumber
                    End If
                    lblCaption.Width = .Columns(0).Width
                    lblCaption.Height = VB6.TwipsToPixelsY(15)
                    lblCaption.Text = strText
                    strHeight = VB6.PixelsToTwipsY(lblCaption.Height)
                    If strtaskType = "Standard" Then
                        strText = GetDisplayTabNameFromInternalTabName(strText)
                    End If
                    .Rows(.RowCount - 1).Cells(0).Value = strText
                    ' Column 1 is always a link-styled cell. CellMouseMove gives it the hand
                    ' cursor, and CellContentClick opens the host or account selection for it.
                    .Rows(.RowCount - 1).Cells(1).Value = "Click here to view"
                    .Rows(.RowCount - 1).Cells(1).Style.ForeColor = Color.Blue
                    .Rows(.RowCount - 1).Cells(1).Style.Font = New System.Drawing.Font(Control.DefaultFont, FontStyle.Underline)
                    ' A permission report with a users-and-groups selection also gets a
                    ' shared-folders link in column 2, which pushes the remaining columns right by
                    ' one.
                    If gScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
                        If mblnPermissionReportsRequireUsersAndGroupsSelection Then
                            .Rows(.RowCount - 1).Cells(2).Value = "Click here to view"
                            .CurrentCell = .Rows(.RowCount - 1).Cells(2)
                            .CurrentCell.Style.ForeColor = Color.Blue
                            .Rows(.RowCount - 1).Cells(2).Style.Font = New System.Drawing.Font(Control.DefaultFont, FontStyle.Underline)
                            intExtra = 1
                        Else
                            If mblnPermissionReportsRequireSharedFolderSelection = True Then
                                intExtra = 0
                            End If
                        End If
                    End If
                    ' Export details are shown only when the Export flag is "Y", compared without
                    ' regard to case, and the same rule holds for Print and Email below.
                    If UCase(rs("export").value) = "Y" Then
                        .Rows(.RowCount - 1).Cells(2 + intExtra).Value = rs("export format").value
                        ' The task's folder is the export path plus the task name, with a
                        ' backslash inserted only when missing. Both "D:\Exports" and
                        ' "D:\Exports\" with task "Weekly" give "D:\Exports\Weekly".
                        If Not VB.Right(rs("Export Path").value, 1) = "\" Then
                            strDefaultFullHostName = rs("Export Path").value & "\" & tvwEnterprise.SelectedNode.Text
                        Else
                            strDefaultFullHostName = rs("Export Path").value & tvwEnterprise.SelectedNode.Text
                        End If
                        .Rows(.RowCount - 1).Cells(3 + intExtra).Value = strDefaultFullHostName
                    End If
                    If UCase(rs("print").value) = "Y" Then
                        .Rows(.RowCount - 1).Cells(4 + intExtra).Value = Nvl(rs("printer").value)
                    End If
                    If UCase(rs("Email").value) = "Y" Then
                        .Rows(.RowCount - 1).Cells(5 + intExtra).Value = Nvl(rs("To Address").value)
                    End If
                End With
                rs.MoveNext()
            Loop
            LockWindowUpdate(0)
            Me.Cursor = Cursors.Default
            RptObj = Nothing
            ' Recordset and connection are closed with the helper pair matching the backend that
            ' opened them.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseRecordset(rs, True)
                CloseConnection(Task)

            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                CloseRecordsetEx(rs)
                CloseDBConnectionEx(Task)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Shows the task list for the root. Each row of tblScheduleMain that the job scheduler also
    ''' knows becomes a grid row with name, run-as account, first schedule string, task type and an
    ''' exported-files link. With On Error Resume Next, a failing step does not stop the loop.
    ''' </summary>
    Private Sub LoadTaskDetails()
        On Error Resume Next
        Dim blnFirstTime As Boolean
        Dim i As Short
        Dim Schedule As Object
        Dim Task As Object = Nothing
        Schedule = Nothing
        Dim Conn As Object = Nothing
        Dim Rs As Object = Nothing
        Dim strFromToString As String
        Dim strResName As String
        Dim strRunAs As String
        Dim strSchedule As String
        Dim strName As String
        Dim Schedules As Object
        Dim arrParam As Object = Nothing
        Schedules = Nothing
        strResName = String.Empty
        ' FillGridProperties rebuilds the six root-view columns, and hiding the description frame
        ' gives the grid the full height.
        flxSchDetails.ColumnCount = 0
        FillGridProperties()
        Me.Cursor = Cursors.WaitCursor
        SetMDIChildWindowState(False)
        LockWindowUpdate(Me.Handle.ToInt32)
        Err.Clear()
        Task = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
        Task.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"
        ' If the scheduler object could not be created, the window is unfrozen and the cursor
        ' restored before leaving, so the form is not left locked.
        If Err.Number Then 'can't talk to the scheduled task service...nothing to do...
            LockWindowUpdate(0)
            Me.Cursor = Cursors.Default
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmSchedule", "FillTreeWithTasks - retrieve RunAs")
            Exit Sub
        End If
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Conn = CreateObject("ADODB.Connection")
            Rs = CreateObject("ADODB.Recordset")
            OpenConnection(Conn, GObj_DataHandler.DbName("Schedule"))
            OpenRecordSet(Rs, "Select * From tblScheduleMain", Conn, DomainTreeHelpers.CursorType.adOpenDynamic, DomainTreeHelpers.LockType.adLockPessimistic)
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If OpenDBConnectionEx(Conn, GObj_DataHandler.SingleSQLDbName("Schedule")) Then
                strResName = GObj_DataHandler.GetTableResName("Schedule")
                OpenRecordsetEx(Conn, Rs, "Select * From [" & strResName & "tblScheduleMain]")
            End If
        End If

        My.Forms.MainForm.MessageLabel.Text = "Searcing for scheduled Jobs..."
        ' Unlike FillTreeWithTasks, tasks the scheduler no longer knows are only skipped here, not
        ' deleted from the tables.
        Do While Not Rs.EOF
            Err.Clear()
            blnFirstTime = False
            ' Cleared on each pass so a failed Account read leaves the run-as cell empty instead
            ' of repeating the previous task's account.
            strRunAs = Nothing
            Schedule = Task.Job(Rs("TaskName").value)
            If Err.Number Then
                Err.Clear()
            Else
                strName = Rs("TaskName").Value
                strRunAs = Schedule.Account
                If Err.Number Then
                    NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmSchedule", "LoadTaskDetails")
                End If
                ' GetSchedules returns an array, and only its first entry is shown as the schedule
                ' text.
                Schedules = Schedule.GetSchedules(arrParam)
                strSchedule = Schedules(0)
                With flxSchDetails
                    .RowCount = .RowCount + 1
                    .Rows(.RowCount - 1).Cells(0).Value = strName
                    .Rows(.RowCount - 1).Cells(1).Value = strRunAs
                    lblCaption.Text = ""
                    lblCaption.Height = 15
                    lblCaption.Width = .Columns(3).Width
                    lblCaption.Text = strSchedule
                    .Rows(.RowCount - 1).Cells(2).Value = strSchedule
                    ' The stored type is shown with " Report" appended, for example "Standard
                    ' Report".
                    .Rows(.RowCount - 1).Cells(3).Value = Rs("TaskType").Value & " Report"
                    ' Column 4 is the exported-files link. With the root selected, CellMouseMove
                    ' gives it the hand cursor and CellContentClick opens the task's export
                    ' folder.
                    .Rows(.RowCount - 1).Cells(4).Value = "Click here to view"
                    .CurrentCell = .Rows(.RowCount - 1).Cells(4)
                    .CurrentCell.Style.ForeColor = Color.Blue
                    .CurrentCell.Style.Font = New System.Drawing.Font(Control.DefaultFont, FontStyle.Underline)
                End With
                strFromToString = ""
                strSchedule = ""
                i = 0
            End If
            Rs.MoveNext()
        Loop

        My.Forms.MainForm.MessageLabel.Text = ""
        ' Selecting the first row gives Edit and Delete a row to read through SelectedRows(0) when
        ' the root is selected.
        If flxSchDetails.RowCount >= 1 Then
            flxSchDetails.Rows(0).Selected = True
        End If
        LockWindowUpdate(0)
        Me.Cursor = Cursors.Default
        SetButtonState(flxSchDetails.RowCount = 0)

        Task = Nothing : Schedule = Nothing
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(Rs, True)
            CloseConnection(Conn)

        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            CloseRecordsetEx(Rs)
            CloseDBConnectionEx(Conn)
        End If
    End Sub
	
    ''' <summary>
    ''' Rebuilds the tree from tblScheduleMain: a root "Scheduled Tasks" node with an empty key, and
    ''' under it one node per task the job scheduler can find. Tasks the scheduler does not know
    ''' have their rows deleted from the main, reports and schedules tables. It returns False only
    ''' when the scheduler object cannot be created.
    ''' </summary>
    Private Function FillTreeWithTasks() As Boolean
        On Error Resume Next
        Dim Schedule As Object
        Dim Task As Object
        Dim Conn As Object = Nothing
        Dim NewNode As Object
        Dim Rs As Object = Nothing
        Dim RootNode As Object
        Dim strResName As String = String.Empty

        LockWindowUpdate(Me.Handle.ToInt32)
        FillTreeWithTasks = True
        Err.Clear()
        Task = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
        Task.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"
		' This check follows both the object creation and the ScheduleHandle assignment, so a
		' failure in either makes the function return False with the window unlocked.
		If Err.Number Then 'can't talk to the scheduled task service...nothing to do...
            LockWindowUpdate(0)
            FillTreeWithTasks = False
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmSchedule", "FillTreeWithTasks1")
            Exit Function
        End If

        tvwEnterprise.Nodes.Clear()
        ' The empty key gives the root an empty Name, which the other handlers use to tell the
        ' root from a task node.
        RootNode = tvwEnterprise.Nodes.Add("", "Scheduled Tasks", "tasks")
		If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
			Conn = CreateObject("ADODB.Connection")
			Rs = CreateObject("ADODB.Recordset")
			OpenConnection(Conn, GObj_DataHandler.DbName("Schedule"))
			OpenRecordSet(Rs, "Select * From tblScheduleMain", Conn, DomainTreeHelpers.CursorType.adOpenDynamic, DomainTreeHelpers.LockType.adLockPessimistic)
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If OpenDBConnectionEx(Conn, GObj_DataHandler.SingleSQLDbName("Schedule")) Then
                strResName = GObj_DataHandler.GetTableResName("Schedule")
                OpenRecordsetEx(Conn, Rs, "Select * From [" & strResName & "tblScheduleMain]")
            End If
        End If

        My.Forms.MainForm.MessageLabel.Text = "Searcing for scheduled Jobs..."
        Do While Not Rs.EOF
            Err.Clear()
            Schedule = Task.Job(Rs("TaskName").value)
            ' A stored task with no matching scheduler job is removed from the tables. MDB
            ' deletions go to the file found through CurrentPath, and SQL deletions go to the
            ' database named after this computer.
            If Err.Number Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Zap("tblScheduleMain", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & Quotes(Rs("TaskName")))
                    Zap("tblScheduledReports", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & Quotes(Rs("TaskName")))
                    Zap("tblSchedules", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & Quotes(Rs("TaskName").Value))
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    ZapSQLTable("[InfotblScheduleMain]", "NTFSSecurityManager-" & My.Computer.Name, "[TaskName]=" & Quotes(Rs("TaskName")))
                    ZapSQLTable("[InfotblScheduledReports]", "NTFSSecurityManager-" & My.Computer.Name, "[TaskName]=" & Quotes(Rs("TaskName")))
                    ZapSQLTable("[InfotblSchedules]", "NTFSSecurityManager-" & My.Computer.Name, "[TaskName]=" & Quotes(Rs("TaskName").Value))
                End If
            Else
                Err.Clear()
                ' Key and text are both the trimmed task name, so Nodes.Find by task name in
                ' cmdEditServ_Click finds this node.
                NewNode = RootNode.Nodes.Add(Trim(Rs("TaskName").Value), Trim(Rs("TaskName").Value), "task", "task")
                If Err.Number Then
                    NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmSchedule", "FillTreeWithTasks-2")
                End If
                ' The tag is the first letter of TaskType: "S" marks a standard task, and the
                ' click handler treats "B" as built-in.
                NewNode.Tag = VB.Left(Rs("TaskType").Value, 1)
            End If
            Rs.MoveNext()
        Loop

        ' The root is expanded so every task node is visible after a rebuild.
        If tvwEnterprise.Nodes.Count > 0 Then tvwEnterprise.Nodes(0).Expand()
        Schedule = Nothing
        Task = Nothing
        CloseReportDbObjects(Conn, Rs)

        LockWindowUpdate(0)
        My.Forms.MainForm.MessageLabel.Text = ""
	End Function
    
    ''' <summary>
    ''' Removes a task: deletes the job from the scheduler, ignoring any error so the table rows are
    ''' still cleaned up when the job is already gone. It then deletes the task's rows from each
    ''' listed schedule, criteria, scan-option, host-list, folder-list and account-list table of the
    ''' active backend.
    ''' </summary>
    Private Sub DeleteScheduledTask(ByRef strTaskName As String)
        On Error Resume Next
        Dim Task As Object

        With flxSchDetails
            Task = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
            Task.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"
            Task.DeleteTask(strTaskName)

            If Err.Number Then
                Err.Clear()
            End If
            Task = Nothing

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Zap("tblScheduleMain", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & Quotes(strTaskName))
                Zap("tblSchedules", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & Quotes(strTaskName))
                Zap("tblScheduledReports", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName] = " & Quotes(strTaskName))
                Zap("tblCriteria1", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & Quotes(strTaskName))
                Zap("tblCriteria2", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & Quotes(strTaskName))
                Zap("tblDomScanOption", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & Quotes(strTaskName))
                Zap("tblDomSummaryHostsList", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & Quotes(strTaskName))
                Zap("tblHostsListForObjectEnum", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & Quotes(strTaskName))
                Zap("tblSharedFoldersList", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & Quotes(strTaskName))
                Zap("tblAccountsList", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & Quotes(strTaskName))

                Zap("tblDomainScanOption", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & Quotes(strTaskName))
                Zap("tblDomainSummaryHostsList", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & Quotes(strTaskName))
                Zap("tblFolderPermReportLevelOptions", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & Quotes(strTaskName))

            Else
                ZapSQLTable("[InfotblScheduleMain]", "NTFSSecurityManager-" & My.Computer.Name, "[TaskName]=" & Quotes(strTaskName))
                ZapSQLTable("[InfotblSchedules]", "NTFSSecurityManager-" & My.Computer.Name, "[TaskName]=" & Quotes(strTaskName))
                ZapSQLTable("[InfotblScheduledReports]", "NTFSSecurityManager-" & My.Computer.Name, "[TaskName] = " & Quotes(strTaskName))
                ZapSQLTable("[InfotblCriteria1]", "NTFSSecurityManager-" & My.Computer.Name, "[TaskName]=" & Quotes(strTaskName))
                ZapSQLTable("[InfotblCriteria2]", "NTFSSecurityManager-" & My.Computer.Name, "[TaskName]=" & Quotes(strTaskName))
                ZapSQLTable("[InfotblDomScanOption]", "NTFSSecurityManager-" & My.Computer.Name, "[TaskName]=" & Quotes(strTaskName))
                ZapSQLTable("[InfotblDomSummaryHostsList]", "NTFSSecurityManager-" & My.Computer.Name, "[TaskName]=" & Quotes(strTaskName))
                ZapSQLTable("[InfotblHostsListForObjectEnum]", "NTFSSecurityManager-" & My.Computer.Name, "[TaskName]=" & Quotes(strTaskName))
                ZapSQLTable("[InfotblSharedFoldersList]", "NTFSSecurityManager-" & My.Computer.Name, "[TaskName]=" & Quotes(strTaskName))
                ZapSQLTable("[InfotblAccountsList]", "NTFSSecurityManager-" & My.Computer.Name, "[TaskName]=" & Quotes(strTaskName))

                ZapSQLTable("[InfotblDomainScanOption]", "NTFSSecurityManager-" & My.Computer.Name, "[TaskName]=" & Quotes(strTaskName))
                ZapSQLTable("[InfotblDomainSummaryHostsList]", "NTFSSecurityManager-" & My.Computer.Name, "[TaskName]=" & Quotes(strTaskName))

            End If
            ' The row count is read before the grid is reloaded. When the deleted task was the
            ' only row (count 1), Edit and Delete are disabled.
            SetButtonState((flxSchDetails.RowCount <= 1))
        End With
        Task = Nothing

    End Sub

    ''' <summary>
    ''' Passing True (the default) disables Edit and Delete; passing False enables both.
    ''' </summary>
    Private Sub SetButtonState(Optional ByVal bvBlank As Boolean = True)
        'Updates the buttons
        cmdEditServ.Enabled = Not bvBlank
        cmdDelServ.Enabled = Not bvBlank
    End Sub

    ''' <summary>
    ''' Opens the selected task's export folder, built from its stored export path plus the task
    ''' name with the same backslash rule used for the grid cells.
    ''' </summary>
    Private Sub lblExportedFiles_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles lblExportedFiles.Click
        Dim curDefaultExportedFilesFolders As String
        curDefaultExportedFilesFolders = GetDefaultExportedFilesFolderForTask(tvwEnterprise.SelectedNode.Text)
        If VB.Right(curDefaultExportedFilesFolders, 1) <> "\" Then
            curDefaultExportedFilesFolders = curDefaultExportedFilesFolders & "\" & tvwEnterprise.SelectedNode.Text
        Else
            curDefaultExportedFilesFolders = curDefaultExportedFilesFolders & tvwEnterprise.SelectedNode.Text
        End If
		OpenExportFolder(curDefaultExportedFilesFolders)
		
	End Sub

    ''' <summary>
    ''' Opens the folder through the Windows shell when Dir finds it as a directory, hidden ones
    ''' included. When it is missing, it tells the user the task may not have run yet. Any error
    ''' from Dir or Process.Start is logged and reported as an unavailable location.
    ''' </summary>
    Private Sub OpenExportFolder(ByRef strDefaultFullHostName As String)
        On Error GoTo ErrHandler
        If Len(Dir(strDefaultFullHostName, FileAttribute.Directory Or FileAttribute.Hidden)) = 0 Then
            Dim tmpErrorMessage As String
            tmpErrorMessage = "Unable to locate the export directory:" & vbNewLine & strDefaultFullHostName & vbNewLine & "The task may not have run yet."
            lblExportedFiles.Cursor = Cursors.Default
            MsgBox(tmpErrorMessage, MsgBoxStyle.Exclamation, "NTFS Security Manager")

            lblExportedFiles.Cursor = Cursors.Default
            Exit Sub
        Else
            System.Diagnostics.Process.Start(strDefaultFullHostName)
        End If
        Exit Sub

ErrHandler:
        Dim tmpErrorNumber As Integer, tmpErrorDescription As String
        tmpErrorNumber = Err.Number
        tmpErrorDescription = Err.Description
        NTFSManagerCommon.mGlob.WriteToLog(tmpErrorNumber, tmpErrorDescription, "frmSchedule", "OpenExportFolder")
        MsgBox("The export folder " & Quotes(strDefaultFullHostName) & " refers to a location that is unavailable.", MsgBoxStyle.Exclamation, "NTFS Security Manager")

    End Sub

    ''' <summary>
    ''' A node click does not select the node before this event runs, so the node is selected here
    ''' first. The root then shows the task list and a task node shows its report details.
    ''' cmdDelServ_Click calls this handler directly with constructed arguments.
    ''' </summary>
    Private Sub tvwEnterprise_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick
        Dim tmpNode As System.Windows.Forms.TreeNode
        tmpNode = e.Node
        Me.tvwEnterprise.SelectedNode = tmpNode
        If tmpNode.Name <> "" Then
            FillFormWithTaskDetails()
        Else
            LoadTaskDetails()
        End If
        SetDefaultNodeParams()
    End Sub

    ''' <summary>
    ''' True shows the description frame and places the grid 3 pixels below it; False puts the grid
    ''' at the tree's top. In both cases the grid ends 3 pixels above LineSep1: with a 100-pixel
    ''' frame and LineSep1.Top at 400, the grid gets Top 103 and Height 294.
    ''' </summary>
    Private Sub SetMDIChildWindowState(ByRef bvstate As Boolean)
        With flxSchDetails
            LockWindowUpdate(Me.Handle.ToInt32)
            fraTaskDesc.Visible = bvstate
            If bvstate Then
                .Top = fraTaskDesc.Height + 3
                .Height = LineSep1.Top - .Top - 3
            Else
                .Top = tvwEnterprise.Top
                .Height = LineSep1.Top - .Top - 3
            End If

            LockWindowUpdate(0)

            Me.Refresh()
        End With
    End Sub

	''' <summary>
	''' Fills the header labels for one task from the job scheduler. Errors are suppressed, so when
	''' the job lookup fails the schedule and run-as labels keep their previous text.
	''' </summary>
	Private Sub LoadTaskProperties(ByRef strTaskName As String)
        On Error Resume Next
        Dim Schedule As Object
        Dim Task As Object
        Dim Schedules As Object
        Dim arrParam As Object = Nothing
        Schedules = Nothing
        Task = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
        Task.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"
        If Err.Number Then
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmSchedule", "LoadTaskProperties")
            Exit Sub
        End If
        lblTaskName.Text = strTaskName
        ' The report type label follows the node's tag, as in the rest of the form: "S" is
        ' standard, anything else built-in.
        lblReportType.Text = IIf(tvwEnterprise.SelectedNode.Tag = "S", "Standard Report", "Built-in Report")
        Schedule = Task.Job(strTaskName)
        If Err.Number = 0 Then
            Schedules = Schedule.GetSchedules(arrParam)
            txtSchedule.Text = CStr(Schedules(0))
            lblRunAs.Text = Schedule.Account
        End If
        Task = Nothing : Schedule = Nothing
	End Sub

    ''' <summary>
    ''' Returns True as soon as any report of the task needs criteria collected, stopping the scan
    ''' at that row. It returns False when the connection or recordset cannot be opened or the task
    ''' has no reports. strDbPathAndName is the MDB file or the SQL database name, and
    ''' OptionTableName prefixes the table name only on SQL.
    ''' </summary>
    Private Function TaskContainsCustomData(ByRef strTaskName As String, ByRef strDbPathAndName As String, ByVal OptionTableName As String) As Boolean
        Dim blnRetVal As Boolean
        Dim blnConnected As Boolean
        Dim objConnection As Object = Nothing
        Dim RptObj As Object
        Dim rsPower As Object = Nothing
        blnConnected = False
        Dim blnOpened As Boolean = False

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConnection = CreateObject("ADODB.Connection")
            blnConnected = OpenConnection(objConnection, strDbPathAndName)
        Else
            blnConnected = OpenDBConnectionEx(objConnection, strDbPathAndName)
        End If

        If blnConnected Then
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                rsPower = CreateObject("ADODB.Recordset")
                ' On MDB a forward-only, read-only recordset is enough, since the rows are read
                ' once in order.
                blnOpened = OpenRecordSet(rsPower, "Select [TaskName], [Report Name], [Export], [Export Path], [Export Format], [Print], [Printer] from [tblScheduledReports] where taskname=" & Quotes(strTaskName) & " order by [Report Name]", objConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
            Else
                blnOpened = OpenRecordsetEx(objConnection, rsPower, "Select [TaskName], [Report Name], [Export], [Export Path], [Export Format], [Print], [Printer] from [" & OptionTableName & "tblScheduledReports] where taskname=" & Quotes(strTaskName) & " order by [Report Name]")
            End If
            If blnOpened Then
                RptObj = New NTFSManagerAnalyser.Reports
                blnRetVal = False
                Do While Not rsPower.EOF
                    blnRetVal = RptObj.IsCriteriaRequiredToCollect(rsPower("Report Name").value)
                    If blnRetVal Then Exit Do
                    rsPower.MoveNext()
                Loop
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(rsPower, True)
                Else
                    CloseRecordsetEx(rsPower)
                End If
            End If
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End If
        RptObj = Nothing
        Return blnRetVal

    End Function

    ''' <summary>
    ''' Reads the Export Format of the first report row of the task into strExportFormat, which the
    ''' caller passes ByRef so the value lands in gTaskSettings. Connection and recordset handling
    ''' follows the same backend branches as TaskContainsCustomData.
    ''' </summary>
    Private Function GetExportFormatForTask(ByRef strReportname As String, ByRef strDbPathAndName As String, ByRef strExportFormat As String, ByVal OptionTableName As String) As Boolean
        Dim blnConnected As Boolean
        Dim blnRetVal As Boolean
        Dim objConnection As Object = Nothing
        Dim rst As Object = Nothing
        blnConnected = False
        Dim blnOpened As Boolean = False

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConnection = CreateObject("ADODB.Connection")
            blnConnected = OpenConnection(objConnection, strDbPathAndName)
        Else
            blnConnected = OpenDBConnectionEx(objConnection, strDbPathAndName)
        End If

        If blnConnected Then
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                rst = CreateObject("ADODB.Recordset")
                blnOpened = OpenRecordSet(rst, "Select [Export Format] from [tblScheduledReports] where taskname=" & Quotes(strReportname), objConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
            Else
                blnOpened = OpenRecordsetEx(objConnection, rst, "Select [Export Format] from [" & OptionTableName & "tblScheduledReports] where taskname=" & Quotes(strReportname))
            End If

            If blnOpened Then
                strExportFormat = rst("Export Format").value
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(rst, True)
                Else
                    CloseRecordsetEx(rst)
                End If
            End If
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End If
        Return blnRetVal

    End Function

    ''' <summary>
    ''' Returns the task's export path from the first distinct Export Path row, or Nothing when the
    ''' connection or query fails or the task has no reports. Callers append the task name to get
    ''' the folder the task writes to.
    ''' </summary>
    Private Function GetDefaultExportedFilesFolderForTask(ByRef strTaskName As String) As String
        Dim blnConnected As Boolean
        Dim strExportPath As String
        Dim Conn As Object = Nothing
        Dim rst As Object = Nothing
        blnConnected = False
        Dim blnOpened As Boolean = False
        strExportPath = Nothing
        Dim strResName As String = String.Empty

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Conn = CreateObject("ADODB.Connection")
            blnConnected = OpenConnection(Conn, GObj_DataHandler.DbName("Schedule"))
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnConnected = OpenDBConnectionEx(Conn, GObj_DataHandler.SingleSQLDbName("Schedule"))
            strResName = GObj_DataHandler.GetTableResName("Schedule")
        End If

        If blnConnected Then
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                rst = CreateObject("ADODB.Recordset")
                blnOpened = OpenRecordSet(rst, "Select distinct [Export Path] from tblScheduledReports Where TaskName = " & Quotes(strTaskName), Conn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnOpened = OpenRecordsetEx(Conn, rst, "Select distinct [Export Path] from [" & strResName & "tblScheduledReports] Where TaskName = " & Quotes(strTaskName))
            End If
            If blnOpened Then
                If Not rst.EOF Then
                    strExportPath = rst("Export Path").value
                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(rst, True)
                Else
                    CloseRecordsetEx(rst)
                End If
            End If
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(Conn)
            Else
                CloseDBConnectionEx(Conn)
            End If
        End If
        Return strExportPath
    End Function

    ''' <summary>
    ''' Handles clicks in two modes. When the root is selected, a click in column 4 opens that row's
    ''' export folder. When a task is selected, only cells with the hand cursor from CellMouseMove
    ''' react, and they open the host, account or shared-folder selection for the clicked report.
    ''' </summary>
    Private Sub flxSchDetails_CellContentClick(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellEventArgs) Handles flxSchDetails.CellContentClick
        Dim strDisplayReportName As String
        Dim tmpString As String
        Dim strSchedulesFullHostName As String
        ' A click on the header row carries RowIndex -1 and is ignored.
        If eventArgs.RowIndex < 0 Then Exit Sub
        ' Only the root node has the image key "tasks"; task nodes are added with "task".
        If tvwEnterprise.SelectedNode.ImageKey = "tasks" Then
            If eventArgs.ColumnIndex = 4 Then
                tmpString = flxSchDetails.Rows(eventArgs.RowIndex).Cells(0).Value
                strSchedulesFullHostName = GetDefaultExportedFilesFolderForTask(tmpString)
                ' With no export path stored, nothing is opened.
                If Len(Trim(strSchedulesFullHostName)) > 0 Then
                    If Not VB.Right(strSchedulesFullHostName, 1) = "\" Then
                        strSchedulesFullHostName = strSchedulesFullHostName & "\" & tmpString
                    Else
                        strSchedulesFullHostName = strSchedulesFullHostName & tmpString
                    End If
                    OpenExportFolder(strSchedulesFullHostName)
                End If
            End If
        Else
            ' The cursor set by CellMouseMove decides which cells count as links, so both handlers
            ' must change together.
            If flxSchDetails.Cursor = System.Windows.Forms.Cursors.Hand Then
                If tvwEnterprise.SelectedNode.Tag = "B" Then
                    ' Built-in reports are identified by "Report" plus the number kept in the row
                    ' Tag, for example Tag 12 gives "Report12".
                    strDisplayReportName = "Report" & flxSchDetails.CurrentRow.Tag
                    If mblnPermissionReportsRequireUsersAndGroupsSelection Then
                        ' With both permission selections the accounts link is column 1 and the
                        ' shared-folders link is column 2; with only shared folders, the link
                        ' opens the shared-folder selection.
                        If eventArgs.ColumnIndex = 1 Then
                            My.Forms.ReportHostsForm.gCurrentAction = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExportActionUserAndGroupSelection
                        ElseIf eventArgs.ColumnIndex = 2 Then
                            My.Forms.ReportHostsForm.gCurrentAction = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
                        End If
                    Else
                        If mblnPermissionReportsRequireSharedFolderSelection Then
                            My.Forms.ReportHostsForm.gCurrentAction = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
                        End If
                    End If
                Else
                    strDisplayReportName = flxSchDetails.CurrentRow.Cells(0).Value
                    ' Standard rows show the display name, so it is turned back into the internal
                    ' tab name before being passed on.
                    strDisplayReportName = GetInternalTabNameFromDisplayTabName(strDisplayReportName)
                    My.Forms.ReportHostsForm.gCurrentAction = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExportActionDefaultHostSelection
                End If
                My.Forms.ReportHostsForm.gstrReportID = strDisplayReportName
                ' The host form gets the report, task type, title and task name, and is then shown
                ' modally. Setting its default instance to Nothing afterwards disposes it, so the
                ' next click starts fresh.
                My.Forms.ReportHostsForm.gblnIsForSchdule = False
                My.Forms.ReportHostsForm.gTaskType = IIf(tvwEnterprise.SelectedNode.Tag = "S", DomainTreeHelpers.TaskType2.TaskTypeStandard, DomainTreeHelpers.TaskType2.TaskTypeBuiltin)
                My.Forms.ReportHostsForm.gstrReportTitle = flxSchDetails.CurrentRow.Cells(0).Value
                My.Forms.ReportHostsForm.gstrTaskName = tvwEnterprise.SelectedNode.Text
                My.Forms.ReportHostsForm.ShowDialog(Me)
                My.Forms.ReportHostsForm = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the hand cursor over the cells that CellContentClick treats as links. In the root view
    ''' that is column 4. In a task view it is column 1, and column 2 only for permission reports
    ''' that need a users-and-groups selection. Header-row positions (RowIndex -1) always get the
    ''' default cursor.
    ''' </summary>
    Private Sub flxSchDetails_CellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles flxSchDetails.CellMouseMove
        On Error Resume Next
        Dim g As Graphics

        g = flxSchDetails.CreateGraphics
        ' The grid's tooltip is cleared on every move.
        ToolTip1.SetToolTip(flxSchDetails, String.Empty)

        With flxSchDetails
            If tvwEnterprise.Nodes(0).IsSelected Then
                If (e.ColumnIndex = 4) And (e.RowIndex <> -1) Then
                    .Cursor = System.Windows.Forms.Cursors.Hand
                Else
                    .Cursor = System.Windows.Forms.Cursors.Default
                End If
            Else
                If (e.ColumnIndex = 1 And e.RowIndex <> -1) Then
                    .Cursor = System.Windows.Forms.Cursors.Hand
                ElseIf (e.ColumnIndex = 2 And e.RowIndex <> -1) Then
                    .Cursor = System.Windows.Forms.Cursors.Default
                    If gScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
                        If Me.mblnPermissionReportsRequireUsersAndGroupsSelection Then
                            .Cursor = System.Windows.Forms.Cursors.Hand
                        End If
                    End If
                Else
                    .Cursor = System.Windows.Forms.Cursors.Default
                End If
            End If
        End With
        g.Dispose()
        Err.Clear()
    End Sub
	

End Class
End Namespace
