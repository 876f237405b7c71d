' Shows the archive export history kept in tblArchiveHistory of Archive.src in a grid, and lets
' the user open an entry's CSV reports, delete one entry with its export folder, or clear every
' entry. Every operation goes through InitialSettings, which stores an operation name in EventId
' and shows a marquee progress dialog whose controller gets this form as its data collector
' object. Prepare then switches on that name to run LoadArchiveHistory, DoCleanUp or Clearall, and
' closes the dialog. The form's Load event, F5 and the refresh button all take the "Start" path,
' and a refresh first empties the grid's data source and columns. The Delete and report-link
' columns are added in code after binding and are found again by their names BT and BTR when a
' cell is clicked.
Option Explicit On
Option Infer On
Imports System.ComponentModel
Imports System.Data.OleDb
Imports NTFSManagerCommon
Imports System.IO
Imports ReportScheduling
Namespace NTFSMANAGER
Public Class frmHistoryWindow
    Public Const MODULE_NAME As String = "frmHistoryWindow"
    ''' <summary>
    ''' Replaced by a fresh controller on each InitialSettings call, so Prepare's SetTitle and
    ''' CloseDialog act on the dialog of the current operation.
    ''' </summary>
    Private WithEvents objProcessingDlg As ReportScheduling.ProgressDialogController = New ReportScheduling.ProgressDialogController
    ''' <summary>
    ''' Holds the operation name that Prepare switches on; the form sets it to "Start",
    ''' "ClearItemHistory" or "ClearEntireHistory".
    ''' </summary>
    Private _EventId As String = String.Empty

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property EventId As String
        Get
            Return _EventId
        End Get
        Set(value As String)
            _EventId = value
        End Set
    End Property

    ''' <summary>
    ''' Entry point for every operation: the name must be stored before the dialog is shown, because
    ''' Prepare reads it. The marquee style and hidden percentage label suit work whose progress is
    ''' not measured, and with the cancel button hidden and disabled an operation cannot be stopped
    ''' once started.
    ''' </summary>
    Private Sub InitialSettings(EventId As String)
        Me.EventId = EventId

        Dim objProgressbar As New ProgressDialogForm()
        objProgressbar.ProgressControl.Style = ProgressBarStyle.Marquee
        objProgressbar.lblPercentage.Visible = False
        objProcessingDlg = New ReportScheduling.ProgressDialogController
        objProcessingDlg.ProgressDialog = objProgressbar
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowCancelButton(False)
        objProcessingDlg.CancelButtonEnabled = False
        objProcessingDlg.ShowProgressBar(False)
        objProcessingDlg.ShowDialog()

    End Sub
#Region "       public function ----------"
    ''' <summary>
    ''' An EventId other than the three cases loads nothing and only closes the dialog. The called
    ''' methods catch and log their own errors, so the dialog is still closed after a failed
    ''' operation.
    ''' </summary>
    Public Sub Prepare()
        Try
            objProcessingDlg.SetTitle("Loading History...")
            Select Case _EventId
                Case "Start"
                    LoadArchiveHistory()
                Case "ClearItemHistory"
                    DoCleanUp()
                Case "ClearEntireHistory"
                    Clearall()
            End Select

            objProcessingDlg.SetTitle("Closing...")
            objProcessingDlg.CloseDialog()

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Prepare")
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Runs after the user confirms in ClearallToolStripButton_Click. Removing the columns lets a
    ''' later load add the link and button columns again without duplicates. Unlike DoCleanUp, it
    ''' leaves the export folders on disk.
    ''' </summary>
    Public Sub Clearall()
        Try
            ClearArchiveHistory()
            Dim dr As New Object
            ' Unbinding empties the grid, and hiding it shows the "no history items" panel behind.
            HistoryGrid.DataSource = Nothing
            HistoryGrid.Visible = False
            HistoryGrid.Columns.Clear()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Clearall")
        End Try
    End Sub
#Region " Add Button and link columns"

    ''' <summary>
    ''' Adds the Delete column. dgHistory_CellClick compares the clicked column against its name BT,
    ''' and UseColumnTextForButtonValue gives every row the same "Delete" caption.
    ''' </summary>
    Private Sub AddButtonColumn()
        Dim btn As New DataGridViewButtonColumn
        Try
            With btn
                .HeaderText = "Delete"
                .Text = "Delete"
                .Tag = "BT"
                .Name = "BT"
                .UseColumnTextForButtonValue = True
                .DisplayIndex = 3
            End With
            HistoryGrid.Columns.Add(btn)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddButtonColumn")
        End Try

    End Sub

    ''' <summary>
    ''' Adds the link column named BTR. Because UseColumnTextForLinkValue is set, every row shows
    ''' the .Text caption instead of a bound value, and clicking it opens that row's reports.
    ''' </summary>
    Private Sub AddLinkColumn()

        Try
            Dim btn As New DataGridViewLinkColumn
            ' Added before it is set up: Mono's link column setters walk the grid's rows.
            HistoryGrid.Columns.Add(btn)
            With btn
                .HeaderText = "List of reports"
                .DataPropertyName = "reportlist"
                .LinkBehavior = LinkBehavior.SystemDefault
                .LinkColor = Color.Blue
                .TrackVisitedState = True
                .VisitedLinkColor = Color.Red
                .Text = "Click here to view reports"
                .DisplayIndex = 3
                .UseColumnTextForLinkValue = True
                .Tag = "BTR"
                .Name = "BTR"
            End With
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddLinkColumn")
        End Try

    End Sub
#End Region
#Region "     Form Events"
    Private Sub frmHistoryWindow_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Try
            ' F5 runs the same rebuild as the refresh button.
            If e.KeyCode = Keys.F5 Then
                RefreshToolStripButton_Click(sender, New EventArgs)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmHistoryWindow_KeyDown")
        End Try
    End Sub
    Private Sub HistoryWinow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The first load and every refresh go through the progress dialog with the "Start"
            ' operation.
            InitialSettings("Start")
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "HistoryWinow_Load")
        End Try
    End Sub

#End Region
#Region "       DataGrid Events"
    Private Sub dgHistory_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles HistoryGrid.CellContentClick
        Dim path As String
        Try
            ' Clicks on the row header arrive with ColumnIndex -1 and are ignored.
            If e.ColumnIndex >= 0 Then
                If e.ColumnIndex = Me.HistoryGrid.Columns.Item("BTR").Index Then
                    ' Reads the clicked row's export folder, archive name and export date from the
                    ' bound columns by name, and passes them to LoadReports, which lists that
                    ' folder's CSV files.
                    LoadReports(HistoryGrid.Rows(e.RowIndex).Cells("ExportPath").Value, HistoryGrid.Rows(e.RowIndex).Cells("Archive Name").Value, HistoryGrid.Rows(e.RowIndex).Cells("Exported date").Value)
                ElseIf e.ColumnIndex = Me.HistoryGrid.Columns.Item("BT").Index Then
                    path = String.Empty
                    If HistoryGrid.RowCount > 0 Then
                        path = HistoryGrid.Rows(e.RowIndex).Cells("ExportPath").Value
                        ' DoCleanUp removes the clicked (selected) row with its files and record.
                        InitialSettings("ClearItemHistory")

                    End If

                End If

            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "dgHistory_CellClick")
        End Try
    End Sub
    ''' <summary>
    ''' Removes one history entry in order: the selected row from the bound table, the files in its
    ''' export folder, the folder itself, and then the tblArchiveHistory records whose ExportPath
    ''' matches. With no rows or no selection it does nothing.
    ''' </summary>
    Public Sub DoCleanUp()
        Dim filePath As String
        Dim path = String.Empty
        Try

            If HistoryGrid.RowCount > 0 Then

                If HistoryGrid.SelectedRows.Count > 0 Then
                    ' The path is read before the row goes because removing it changes
                    ' SelectedRows. The grid is bound to the history table, so the row is
                    ' deleted from that table (Mono's Rows.RemoveAt on a bound grid leaves it).
                    path = HistoryGrid.Rows(HistoryGrid.SelectedRows(0).Index).Cells("ExportPath").Value
                    ' Only marks the row deleted in the DataTable. No adapter update follows, so
                    ' the Zap call below removes the database record.
                    CType(HistoryGrid.SelectedRows(0).DataBoundItem, DataRowView).Delete()
                    If Directory.Exists(path) Then
                        ' Only top-level files are deleted, so a subfolder makes Directory.Delete
                        ' throw. The error is then logged and the Zap below is skipped, although
                        ' the grid row is already gone.
                        For Each filePath In Directory.GetFiles(path, "*")
                            File.Delete(filePath)
                        Next
                        Directory.Delete(path)
                    End If
                    ' The path is wrapped with mGlob.Quotes to form the filter, so every record
                    ' sharing this export path is removed, not just one.
                    mGlob.Zap("tblArchiveHistory", mGlob.CurrentPath("Archive.src", True), "ExportPath =" & mGlob.Quotes(path))
                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "DoCleanUp")
        End Try

    End Sub
    ''' <summary>
    ''' Builds a modal report window that lists the CSV base names found in path and shows the
    ''' archive name and export date as labels. HistoryWindow links the window back to this form.
    ''' </summary>
    Public Sub LoadReports(ByVal path As String, rootname As String, exporteddetails As String)
        Dim filenames As New List(Of String)
        Try
            Dim obj As New frmReportForm
            obj.ReportTreeView.Nodes.Clear()
            LoadCommonfiles(path, filenames)
            For Each files As String In filenames
                obj.ReportTreeView.Nodes.Add(files)
            Next
            obj.HistoryWindow = Me
            obj.NameValueLabel.Text = rootname
            obj.DateValueLabel.Text = exporteddetails
            obj.ShowDialog()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadReports")
        End Try
    End Sub
    ''' <summary>
    ''' Appends to the caller's list the extensionless name of each .csv file directly in path,
    ''' skipping names already present. A missing folder leaves the list unchanged. For example, if
    ''' grp holds "Users" and the folder has Users.csv and Groups.csv, only "Groups" is added.
    ''' </summary>
    Public Sub LoadCommonfiles(path As String, ByRef grp As List(Of String))
        Try
            If System.IO.Directory.Exists(path) Then
                For Each files As String In System.IO.Directory.GetFiles(path, "*.csv")

                    If Not grp.Contains(IO.Path.GetFileNameWithoutExtension(files)) Then
                        grp.Add(IO.Path.GetFileNameWithoutExtension(files))
                    End If
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadCommonfiles")
        End Try
    End Sub
    ''' <summary>
    ''' Runs for every cell paint of the grid and hands column index 0 and the paint arguments to
    ''' MergeSelectedRow.
    ''' </summary>
    Private Sub MergeDuplicateRows(sender As Object, e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles HistoryGrid.CellPainting
        'Merge duplicate row
        DomainTreeHelpers.MergeSelectedRow(HistoryGrid, 0, e)
    End Sub

#End Region
    Private Sub ClearallToolStripButton_Click(sender As Object, e As EventArgs) Handles ClearAllButton.Click
        Dim result As New DialogResult
        Try
            ' Only a Yes answer starts the clear; No leaves everything as it is.
            result = MessageBox.Show("Do you want to clear all the history items?", "Clear all", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
            If result = Windows.Forms.DialogResult.Yes Then
                InitialSettings("ClearEntireHistory")
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ClearallToolStripButton_Click")
        End Try
    End Sub

    Private Sub RefreshToolStripButton_Click(sender As Object, e As EventArgs) Handles RefreshButton.Click
        Try
            HistoryGrid.DataSource = Nothing
            ' Rows (by unbinding) and columns are emptied so LoadArchiveHistory rebuilds the grid
            ' from scratch.
            HistoryGrid.Columns.Clear()
            ' Reuses the Load handler, so the rebuild runs through the progress dialog like the
            ' first load.
            HistoryWinow_Load(sender, New EventArgs)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RefreshToolStripButton")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the distinct Archive Name, Exported Date and ExportPath combinations from
    ''' tblArchiveHistory in Archive.src, skips rows without an archive name, and binds the result
    ''' to the grid. Two records with the same three values show as one row.
    ''' </summary>
    Public Sub LoadArchiveHistory()
        Dim da As OleDbDataAdapter
        Dim objConn As New OleDbConnection
        Dim ds As New DataSet
        Dim sql As String = String.Empty
        Try

            If DomainTreeHelpers.OpenOLEDBConnection(objConn, mGlob.CurrentPath("Archive.src", True)) Then
                sql = "Select Distinct [Archive Name],[Exported Date],[ExportPath] from [tblArchiveHistory] where [Archive Name] Is Not Null"
                da = New OleDbDataAdapter(sql, objConn)
                da.Fill(ds, "ExportDetails")
                'Populating data
                HistoryGrid.DataSource = Nothing
                HistoryGrid.DataSource = ds.Tables("ExportDetails")
                ' Added after binding, these columns follow the three bound ones. A grid that
                ' already had them would get a second pair, which is why refresh clears the
                ' columns first.
                AddLinkColumn()
                AddButtonColumn()
                ' In the query's order, index 2 is the third bound column, ExportPath. It stays in
                ' each row for the click handlers to read but is not shown.
                Me.HistoryGrid.Columns.Item(2).Visible = False
            End If
            ' Runs whether or not the connection opened. If it did not open, the grid keeps its
            ' previous rows and its visibility depends on them.
            DomainTreeHelpers.CloseOLEDBConnection(objConn)
            ' With no history the grid gives way to the "no history items" panel behind it.
            HistoryGrid.Visible = HistoryGrid.RowCount > 0

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadArchiveHistory")
        End Try


    End Sub
    ''' <summary>
    ''' Called only from Clearall, which unbinds the grid afterwards. The table is passed to
    ''' mGlob.Zap without the ExportPath condition that DoCleanUp uses.
    ''' </summary>
    Public Sub ClearArchiveHistory()
        Try
            mGlob.Zap("tblArchiveHistory", mGlob.CurrentPath("Archive.src", True), "")
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadArchiveHistory")
        End Try


    End Sub

    Private Sub RemoveHistory_Click(sender As Object, e As EventArgs) Handles RemoveButton.Click
        Try
            ' Acts on the selected grid row, taking the same path as the Delete column.
            InitialSettings("ClearItemHistory")

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveHistory_Click")
        End Try
    End Sub

    Private Sub dgHistory_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles HistoryGrid.CellPainting

    End Sub
End Class
End Namespace
