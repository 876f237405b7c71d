' Runs one permission or search report and shows it in a grid on a child form of the main window.
' Collect creates a progress dialog controller, gives it this form as its data collector and shows
' it; Prepare, which needs that controller, runs CollectReport and then closes the dialog.
' CollectReport either scans the chosen shared folders or collects by domain and server, fills
' Grd1 from an Access file or from SQL Server, and records the query, database and headers that
' the toolbar later passes to the viewer, export and email calls. The cancel state is read from a
' status table keyed by this form's window handle.
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.ErrObject
Imports Microsoft.VisualBasic.PowerPacks
Imports System.IO
Imports System.Management
Imports NTFSManagerAnalyser
Imports System.Threading.Thread
Imports Pelvera.Win32
Imports Pelvera.Common.Win32
Imports Pelvera.Win32.DiskManagement
Imports Pelvera.Win32.FileManagement
Imports Pelvera.Win32.LocalUserAndGroups
Imports Pelvera.Win32.ServerManagement
Imports Pelvera.Win32.SystemInformation
Imports System.ComponentModel
Imports Pelvera.Common.Utilities
Imports Microsoft.VisualBasic.FileIO
Imports NTFSManagerCommon
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports Pelvera.Win32.Sharing
Imports System.ComponentModel.Design
Imports Pelvera.Windows.Application.Forms
Imports System.Management.Instrumentation
Imports System.Text.RegularExpressions
Imports ReportScheduling


Namespace NTFSMANAGER
Public Class frmPermissionReports

    ''' <summary>
    ''' Only cmdShowSummary_Click logs under this name; the other log calls here pass their own
    ''' literal module names.
    ''' </summary>
    Private Const ModuleName As String = "NTFSMANAGER-Main-frmPowerSearchReports"
    ''' <summary>
    ''' Collect creates a new controller on each run. Prepare and CollectReport both call through
    ''' this field, so they must not run before Collect has assigned it.
    ''' </summary>
    Private WithEvents objProcessingDlg As ReportScheduling.ProgressDialogController
    ''' <summary>
    ''' GetBuiltinReportStatus receives this at the end of CollectReport, and every viewer, export
    ''' and email call in tbrTools_ButtonClick passes it along.
    ''' </summary>
    Public Property ReportDate As String = String.Empty
    ''' <summary>
    ''' Collect sets this flag and Prepare reads it, so a refresh request reaches CollectReport
    ''' through the progress dialog.
    ''' </summary>
    Public Property isReferesh As Boolean = False
    ''' <summary>
    ''' This must be set before the form loads, because the Load handler and CollectReport read
    ''' SearchReportName, ReportKey and SharedFolderList from it without checking for Nothing.
    ''' </summary>
    Public Property BRSelectionInfoObject As BuiltinReportSelectionInfo
        Get
            Return mBuiltinReportSelectionInfo
        End Get
        Set(ByVal value As BuiltinReportSelectionInfo)
            mBuiltinReportSelectionInfo = value
        End Set
    End Property
    ''' <summary>
    ''' The next four values are set by CollectReport and read by the toolbar handler, so preview,
    ''' export and email use whatever the last collection produced.
    ''' </summary>
    Public Property ReportHeaderName As String
    Public Property ReportViewerSQLQuery As String
    Public Property ReportDBName As String
    Public Property FieldDisplayName As String
    Dim mBuiltinReportSelectionInfo As BuiltinReportSelectionInfo

    ''' <summary>
    ''' Search reports keep their data in the Power Search file; the built-in wizard keeps its folders,
    ''' and the collection its rows and status, in the Reports file.
    ''' </summary>
    Private ReadOnly Property ResourceName() As String
        Get
            Return If(mBuiltinReportSelectionInfo Is Nothing OrElse mBuiltinReportSelectionInfo.IsSearchReport, "Power Search", "Reports")
        End Get
    End Property

    ''' <summary>
    ''' Each activation registers this form as the data handler and disables the main tree view.
    ''' </summary>
    Private Sub frmPermissionReports_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        SetDataHandler(Me, ResourceName)
        Dim blnDataAvailable As Boolean = False
        MainForm.SetDataAvailable(blnDataAvailable)
        MainForm.MnuViewTree.Checked = False
        MainForm.MnuViewTree.Enabled = False
    End Sub

    Private Sub Form_Unload(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        FormUnLoad()
        StopMerge = False
    End Sub

    Private Sub frmBuiltinReport_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Only KeyCode takes part in the test below.
        Dim KeyCode As Short = e.KeyCode.GetHashCode
        Dim Shift As Short = CType(e.KeyData \ &H10000, Short)
        ' Enter starts the same grid search as the find button, but only while the find box has
        ' focus.
        If KeyCode = System.Windows.Forms.Keys.Enter And txtFind.Focused = True Then SearchData(txtFind.Text.Trim, Grd1)
    End Sub

    Private Sub frmBuiltinReport_Leave(sender As Object, e As System.EventArgs) Handles Me.Leave

    End Sub

    Private Sub frmPowerSearchReports_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The data handler is registered here as well as on each activation, so it is already in
        ' place before the first collection runs.
        InitializeDataGridView(Grd1, True)
        SetDataHandler(Me, ResourceName)
        ' The caption comes from SearchReportName even for reports that are not search reports.
        Me.Text = "Power Search Reports - " & mBuiltinReportSelectionInfo.SearchReportName
        SetToolBarButtonsImage(tbrTools, MainForm.img16by16)
        fraStatus.Visible = False
        Grd1.ColumnCount = 0
        ' The count of open report windows goes up here. Nothing in this form lowers it.
        GI_ActiveWindows += 1
        ' The resize logic is called by hand so that the description frame and the cancel state
        ' match the grid before the form is first shown.
        frmPowerSearchReports_Resize(Me, New System.EventArgs)

        ' When the action timer is on, the form is widened by the action pane less the splitter
        ' and 3 pixels. For example, a parent width of 1200 gives 1200 - 200 = 1000, plus that
        ' difference. This code expects the form to already have a parent container.
        If MainForm.tmrAction.Enabled = True Then
            Me.Width = Me.Parent.DisplayRectangle.Width - (Me.Parent.DisplayRectangle.Width / 6) + MainForm.fraActionPane.Width - MainForm.Splitter1.Width - 3
        Else
            Me.Width = Me.Parent.DisplayRectangle.Width - (Me.Parent.DisplayRectangle.Width / 6)
        End If
        ' The height is two thirds of the parent's. For example, 900 gives 900 - 300 = 600.
        Me.Height = Me.Parent.DisplayRectangle.Height - (Me.Parent.DisplayRectangle.Height / 3)
    End Sub


    Private Sub frmPowerSearchReports_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        ' The description frame is kept the same size as the grid, so that CollectReport can put
        ' it in the grid's place when there are no rows.
        Me.FraDescription.Width = Me.Grd1.Width
        Me.FraDescription.Height = Me.Grd1.Height

        ' Only a visible, non-minimized window reads its cancel status. It looks up the status row
        ' whose CurrentWindowHandle equals this form's handle, which is the value CollectReport
        ' gives objReports in the permission branch.
        If (Me.WindowState = FormWindowState.Maximized Or Me.WindowState = FormWindowState.Normal) Then

            Dim CancelProcess As String = String.Empty
            GetPowerSearchDataCollectionStatus(Me.Handle.ToString, CancelProcess)
            ' A stored status of "C" shows the main form as cancelled. Any other value, including
            ' no matching row, clears that state.
            If CancelProcess = "C" Then
                MainForm.SetCancelled(True)
            Else
                MainForm.SetCancelled(False)
            End If
        Else
            MainForm.SetCancelled(False)
        End If
    End Sub

    ''' <summary>
    ''' True shows the status frame over the grid and clears its text. False hides the frame.
    ''' </summary>
    Private Sub PermissionProcessStatusDisplay(ByVal Val As Boolean)
        If Val = True Then
            fraStatus.Visible = True
            txtStatusTitle.Text = "Generating search report '" & mBuiltinReportSelectionInfo.SearchReportName & "'." & vbNewLine & "This may take several minutes to complete. Please wait..."
            fraStatus.BringToFront()
            fraStatus.Location = Grd1.Location
            txtStatus.Text = ""
            txtCurrentlyProcessedFolderName.Text = ""

            Me.FraDescription.Visible = False


            ' Virtual mode is switched off before the grid is refilled.
            Me.Grd1.VirtualMode = False
            Me.Refresh()
            Me.fraStatus.BringToFront()
            ' If the main form's warning label is showing, it is cleared when a new run starts.
            If MainForm.WarnLabel.Visible = True Then MainForm.SetCancelled(False)
        Else
            fraStatus.Visible = False
            fraStatus.SendToBack()
        End If
    End Sub

    ''' <summary>
    ''' The dialog gets a cancel button but no progress bar, because collection reports progress
    ''' through text controls. The dialog closes only after CollectReport returns. If CollectReport
    ''' throws, the dialog is not closed here.
    ''' </summary>
    Public Sub Prepare()
        objProcessingDlg.ShowProgressBar(False)
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.SetTitle("Collecting data...")
        Dim ObjectKey As String = String.Empty
        ObjectKey = mBuiltinReportSelectionInfo.ReportKey
        Call CollectReport(isReferesh)

        objProcessingDlg.CloseDialog()
        Me.Grd1.Refresh()

    End Sub

    ''' <summary>
    ''' Stores the refresh flag for Prepare, then builds a fresh dialog and controller. The
    ''' controller is given this form as its data collector before its dialog is shown.
    ''' </summary>
    Public Sub Collect(Optional ByVal blnRefresh As Boolean = False)
        isReferesh = blnRefresh

        Dim objProgressDialog As Object = New ProgressDialogForm
        objProcessingDlg = New ReportScheduling.ProgressDialogController

        objProcessingDlg.ProgressDialog = objProgressDialog
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowDialog()
    End Sub

    Public Sub CollectReport(Optional ByVal blnRefresh As Boolean = False)
        Dim ServerName As String = String.Empty
        Dim reportName As String
        Dim ResName As String = String.Empty
        Dim objReports As New Reports
        Dim i As Integer
        ' Under SQL Server the data handler's table timestamp name is set to "PowerSearch" before
        ' collection.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            GObj_DataHandler.Gstr_TableTimeStamp = "PowerSearch"
        End If
        objReports.GObj_DataHandler = GObj_DataHandler
        ' The handler's tab key combines "Reports" with the report key. For example, Report214
        ' gives "Reports-Report214".
        GObj_DataHandler.GStr_Tab = "Reports" & "-" & mBuiltinReportSelectionInfo.ReportKey
        PermissionProcessStatusDisplay(True)
        ' Search reports and the built-in wizard's reports both collect by the shared folders chosen.
        If mBuiltinReportSelectionInfo.IspermissionReport = True Then
            objReports.PermissionsReportStatusWindowHandle = objProcessingDlg.GetReportNameIndicatorHWND()
            objReports.PermissionsReportFolderNameWindowHandle = objProcessingDlg.GetReportItemIndicatorHWND()
            objReports.PermissionsReportCancelWindowHandle = objProcessingDlg.GetHiddenTextBoxHWND()
            objReports.CurrentWindowHandle = Me.Handle.ToString
            txtStatus.Visible = True
            txtStatus.Refresh()
            txtCurrentlyProcessedFolderName.Visible = True
            txtCurrentlyProcessedFolderName.Refresh()
            objProcessingDlg.GetReportNameIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl().Refresh()

            If txtStatus.Visible = True Then
                objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
            End If
            Dim strobjtype As String = String.Empty
            strobjtype = mBuiltinReportSelectionInfo.ReportKey

            ' Report214, and Report215 or Report225, share the same wiring. Only Report255, which
            ' is a search report, also copies the search's permission filters (ACE types, basic,
            ' advanced and common permissions, exact match, inheritance mode and whether files are
            ' included) onto objReports.
            If mBuiltinReportSelectionInfo.IsSearchReport = False And String.Equals(strobjtype, "Report214") Then
                objReports.ConnectionMGRObject = gobjConnectionMGR
                If txtStatus.Visible = True Then
                    objReports.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
                    objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
                End If
                If txtCurrentlyProcessedFolderName.Visible = True Then
                    objReports.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
                End If

            ElseIf mBuiltinReportSelectionInfo.IsSearchReport = False And String.Equals(strobjtype, "Report215") Or String.Equals(strobjtype, "Report225") Then

                objReports.ConnectionMGRObject = gobjConnectionMGR
                If txtStatus.Visible = True Then
                    objReports.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
                    objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
                End If
                If txtCurrentlyProcessedFolderName.Visible = True Then
                    objReports.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
                End If

            ElseIf mBuiltinReportSelectionInfo.IsSearchReport = True And String.Equals(strobjtype, "Report255") Then
                objReports.ConnectionMGRObject = gobjConnectionMGR

                objReports.SelectedAceTypes = mBuiltinReportSelectionInfo.SelectedAceTypes
                objReports.BasicPermissions = mBuiltinReportSelectionInfo.BasicPermissions
                objReports.AdvancedPermissions = mBuiltinReportSelectionInfo.AdvancedPermissions
                objReports.CommonPermissions = mBuiltinReportSelectionInfo.CommonPermissions
                objReports.ReportName = mBuiltinReportSelectionInfo.SearchReportName
                objReports.IncludeFiles = mBuiltinReportSelectionInfo.IncludeFiles
                objReports.ExactPermissions = mBuiltinReportSelectionInfo.ExactPermissions
                objReports.InheritanceMode = mBuiltinReportSelectionInfo.InheritanceMode
                If txtStatus.Visible = True Then
                    objReports.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
                    objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
                End If
                If txtCurrentlyProcessedFolderName.Visible = True Then
                    objReports.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
                End If
            End If

            ' Collection gets the cancel dialog's handle, the refresh flag and the shared folder
            ' list. The domain, server and group arguments are left empty for this branch.
            objReports.Collect(mBuiltinReportSelectionInfo.ReportKey, objProcessingDlg.GetCancelDialogHWND, blnRefresh, Nothing, Nothing, Nothing, mBuiltinReportSelectionInfo.SharedFolderList, ResName, Nothing, mBuiltinReportSelectionInfo.IsSearchReport)
            Me.txtCurrentlyProcessedFolderName.Visible = False
            Me.txtStatus.Text = "Loading data..."
            ' Window painting is locked while the grid fills. LockWindowUpdate(0) near the end of
            ' this method releases it on both paths.
            LockWindowUpdate(Me.Handle.ToInt32)
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                ' These file and database names must match the ones
                ' GetPowerSearchDataCollectionStatus opens; the built-in reports' tables are in the Reports file.
                ServerName = IIf(mBuiltinReportSelectionInfo.IsSearchReport, CurrentPath("PowerSearch.dat", True), GObj_DataHandler.DbName("Reports"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                ' This SQL Server database name has the same form as the one
                ' GetPowerSearchDataCollectionStatus and FillDataReportonGrid open.
                ServerName = "NTFSSecurityManager-" & My.Computer.Name
            End If
            Dim FirstEntry As Boolean
            Dim FirstRow As Integer = 0
            ' The grid is filled once per non-blank folder, each time from the query objReports
            ' returns after PutUNCFolderPathName. FirstEntry is True only at index 0. If the first
            ' entry is blank, no fill call is made with FirstEntry set to True.
            For i = FirstRow To UBound(mBuiltinReportSelectionInfo.SharedFolderList)
                FirstEntry = i = FirstRow
                If Not ISEmpty(Trim(mBuiltinReportSelectionInfo.SharedFolderList(i))) Then
                    objReports.PutUNCFolderPathName(mBuiltinReportSelectionInfo.SharedFolderList(i))

                    reportName = objReports.Query

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        FillDGrid(Grd1, reportName, ServerName, objReports.GetGridHeader, False, FirstEntry)
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        FillDGridSQL(Grd1, reportName, ServerName, objReports.GetGridHeader, False, FirstEntry)
                    End If
                    ' Each folder overwrites these values, so the viewer gets the query and
                    ' database of the last non-blank folder. For example, with folders A and B,
                    ' the values come from B.
                    ReportViewerSQLQuery = reportName
                    ReportDBName = ServerName
                    ReportHeaderName = mBuiltinReportSelectionInfo.ReportName
                End If
            Next i
            txtStatus.Visible = False
            txtCurrentlyProcessedFolderName.Visible = False

        Else
            LockWindowUpdate(Me.Handle.ToInt32)

            ' For domain and server collection the window handle passed is this form's own handle,
            ' not the progress dialog's.
            objReports.EnumMode = ADConnectionManager.EnumerationMode
            ' The counters are converted with CDbl. With both above zero, domain and server lists
            ' are passed; with only one, just that list; with neither, Collect is not called.
            ' GroupsRequired decides whether GroupsList is added in each case.
            If CDbl(mBuiltinReportSelectionInfo.ServerCounter) > 0 And CDbl(mBuiltinReportSelectionInfo.DomainCounter) > 0 Then
                If mBuiltinReportSelectionInfo.GroupsRequired = False Then
                    objReports.Collect(mBuiltinReportSelectionInfo.ReportKey, Me.Handle.ToInt32, blnRefresh, mBuiltinReportSelectionInfo.DomainList, mBuiltinReportSelectionInfo.ServerList, Nothing, Nothing, Nothing, Nothing, False)
                Else
                    objReports.Collect(mBuiltinReportSelectionInfo.ReportKey, Me.Handle.ToInt32, blnRefresh, mBuiltinReportSelectionInfo.DomainList, mBuiltinReportSelectionInfo.ServerList, mBuiltinReportSelectionInfo.GroupsList, Nothing, Nothing, Nothing, False)
                End If
            ElseIf CDbl(mBuiltinReportSelectionInfo.DomainCounter) > 0 Then
                If mBuiltinReportSelectionInfo.GroupsRequired = False Then
                    objReports.Collect(mBuiltinReportSelectionInfo.ReportKey, Me.Handle.ToInt32, blnRefresh, mBuiltinReportSelectionInfo.DomainList, Nothing, Nothing, Nothing, Nothing, Nothing, False)
                Else
                    objReports.Collect(mBuiltinReportSelectionInfo.ReportKey, Me.Handle.ToInt32, blnRefresh, mBuiltinReportSelectionInfo.DomainList, Nothing, mBuiltinReportSelectionInfo.GroupsList, Nothing, Nothing, Nothing, False)
                End If
            ElseIf CDbl(mBuiltinReportSelectionInfo.ServerCounter) > 0 Then
                If mBuiltinReportSelectionInfo.GroupsRequired = False Then
                    objReports.Collect(mBuiltinReportSelectionInfo.ReportKey, Me.Handle.ToInt32, blnRefresh, Nothing, mBuiltinReportSelectionInfo.ServerList, Nothing, Nothing, Nothing, Nothing, False)
                Else
                    objReports.Collect(mBuiltinReportSelectionInfo.ReportKey, Me.Handle.ToInt32, blnRefresh, Nothing, mBuiltinReportSelectionInfo.ServerList, mBuiltinReportSelectionInfo.GroupsList, Nothing, Nothing, Nothing, False)
                End If
            End If
            ' Both back ends fill in one pass, with FirstEntry True. gblnSortColumn2 is also
            ' passed here, and it decides whether Grd1_CellPainting merges the second column.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                FillDGrid(Grd1, objReports.Query, GObj_DataHandler.DbName("Reports"), objReports.GetGridHeader, gblnSortColumn2, True)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                FillDGridSQL(Grd1, objReports.Query, GObj_DataHandler.SingleSQLDbName("Reports"), objReports.GetGridHeader, gblnSortColumn2, True)
            End If

            ReportViewerSQLQuery = objReports.Query
            ' The same database name is chosen again for the viewer, so preview and export reopen
            ' exactly what was shown.
            ReportDBName = IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Reports"), GObj_DataHandler.SingleSQLDbName("Reports"))
            ReportHeaderName = mBuiltinReportSelectionInfo.ReportName
            ' FieldDisplayName is assigned only here in this form. After a permission-branch run
            ' it keeps whatever value it held before.
            FieldDisplayName = objReports.GetGridHeader

        End If

        If Grd1.RowCount >= 1 Then
            MainForm.SetDataAvailable(False)
        End If

        ' With at least one row the grid shows and the preview, export and email buttons are
        ' enabled. With none, the description frame takes the grid's place and those buttons are
        ' disabled.
        If Grd1.RowCount >= 1 Then
            Grd1.Visible = True
            Me.FraDescription.Visible = False
            Me.fraStatus.Visible = False
            EnableButtons(True)
        Else
            Grd1.Visible = False
            Me.FraDescription.Visible = True
            Me.fraStatus.Visible = False
            Me.FraDescription.Location = Grd1.Location
            EnableButtons(False)
        End If
        ' The report status is read only when the first shared folder entry is not blank. It uses
        ' the option tables of ResourceName's database, which is the Power Search file for search
        ' reports and the Reports file otherwise.
        If Not ISEmpty(Trim(mBuiltinReportSelectionInfo.SharedFolderList(0))) Then
            Dim BlSQLDBExist As Boolean = False
            Dim objSQLAuthenticationType As Short = 0
            Dim definedUser As Boolean = False
            Dim objSQLInstanceName As String = ""
            Dim currentdatabasetype As String = String.Empty

            GetFolderPermReportLevelOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName(ResourceName), GObj_DataHandler.SingleSQLDbName(ResourceName)), mBuiltinReportSelectionInfo.ReportKey, definedUser, GObj_DataHandler.GetTableResName(ResourceName))
            GetFolderOptionsForSharedFolder(mBuiltinReportSelectionInfo.SharedFolderList(0), IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName(ResourceName), GObj_DataHandler.SingleSQLDbName(ResourceName)), mBuiltinReportSelectionInfo.ReportKey, BlSQLDBExist, objSQLAuthenticationType, GObj_DataHandler.GetTableResName(ResourceName))

            ' The status lookup key joins the folder with the fetched flags, using VB's text form
            ' of each value. For example, a folder with True, 1 and False gives
            ' "<folder>|True|1|False".
            currentdatabasetype = mBuiltinReportSelectionInfo.SharedFolderList(0) & "|" & BlSQLDBExist & "|" & objSQLAuthenticationType & "|" & definedUser

            ' Search reports are looked up by their saved search name and built-in reports by
            ' their report key. ReportDate is passed as the last argument.
            GetBuiltinReportStatus(currentdatabasetype, If(mBuiltinReportSelectionInfo.IsSearchReport, mBuiltinReportSelectionInfo.SearchReportName, mBuiltinReportSelectionInfo.ReportKey),
                                   IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName(ResourceName), GObj_DataHandler.SingleSQLDbName(ResourceName)), objSQLInstanceName, GObj_DataHandler.GetTableResName(ResourceName), ReportDate)
        End If

        LockWindowUpdate(0)
        objReports = Nothing
        ' Only built-in permission reports reset their scan profile and server settings after a
        ' run. Search reports keep theirs.
        If mBuiltinReportSelectionInfo.IspermissionReport = True And mBuiltinReportSelectionInfo.IsSearchReport = False Then
            ResetPermissionreportScanprofileSettings(mBuiltinReportSelectionInfo.ReportKey)
            ResetPermissionreportServerSettings(mBuiltinReportSelectionInfo.ReportKey)
        End If
    End Sub

    ''' <summary>
    ''' Buttons are told apart by Name. exportplus, printplus and favorites are wired here but match
    ''' no Case, and print, filter and customize do nothing. Any error is logged under "frmEvents".
    ''' </summary>
    Private Sub tbrTools_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles refreshex.Click, preview.Click, print.Click, export.Click, filter.Click, customize.Click, exportplus.Click, printplus.Click, favorites.Click, email.Click
        Dim Button As ToolStripItem = sender
        Try
            Select Case Button.Name
                Case refreshex.Name
                    ' Columns are cleared before a refresh so that the refill rebuilds the grid
                    ' layout, and the whole dialog-driven collection then runs again with refresh
                    ' set.
                    Grd1.ColumnCount = 0
                    Collect(True)
                Case export.Name
                    ' The unsaved search placeholder loses its angle brackets in the header. For
                    ' example, "<New search(unsaved)>" becomes "New search(unsaved)", and this
                    ' check ignores case.
                    If String.Equals(mBuiltinReportSelectionInfo.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase) Then
                        ReportHeaderName = "New search(unsaved)"
                    Else
                        ReportHeaderName = mBuiltinReportSelectionInfo.SearchReportName
                    End If

                    ' Export copies the grid into a DataTable only when the report is both a
                    ' permission report and a search report. Preview and email below do so for any
                    ' permission report. In other cases they reopen the stored query and database.
                    If mBuiltinReportSelectionInfo.IspermissionReport = True And mBuiltinReportSelectionInfo.IsSearchReport = True Then
                        Dim objResultTable As New DataTable

                        SavePermissionDataInTableForReportViwer(Me.Grd1, objResultTable)
                        ShowReportViewerForPermissionReports(Me, objResultTable, ReportViewerShowTypeEnum.ShowExportDialog, FieldDisplayName, "Nothing", "Nothing", ReportDate)

                    Else

                        ShowReportViewerEX(Me, ReportViewerSQLQuery, ReportDBName, ReportViewerShowTypeEnum.ShowExportDialog, FieldDisplayName, "Nothing", "Nothing", False, ReportDate)
                    End If

                Case preview.Name
                    ShowEvalMessageForPrint()
                    If String.Equals(mBuiltinReportSelectionInfo.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase) Then
                        ReportHeaderName = "New search(unsaved)"
                    Else
                        ReportHeaderName = mBuiltinReportSelectionInfo.SearchReportName
                    End If
                    If mBuiltinReportSelectionInfo.IspermissionReport = True Then
                        Dim objResultTable As New DataTable

                        SavePermissionDataInTableForReportViwer(Me.Grd1, objResultTable)
                        ShowReportViewerForPermissionReports(Me, objResultTable, ReportViewerShowTypeEnum.ShowReportViewWindow, FieldDisplayName, "Nothing", "Nothing", ReportDate)

                    Else


                        ShowReportViewerEX(Me, ReportViewerSQLQuery, ReportDBName, ReportViewerShowTypeEnum.ShowReportViewWindow, FieldDisplayName, "Nothing", "Nothing", False, ReportDate)
                    End If
                Case print.Name

                Case filter.Name

                Case customize.Name

                Case email.Name
                    If String.Equals(mBuiltinReportSelectionInfo.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase) Then
                        ReportHeaderName = "New search(unsaved)"
                    Else
                        ReportHeaderName = mBuiltinReportSelectionInfo.SearchReportName
                    End If
                    If mBuiltinReportSelectionInfo.IspermissionReport = True Then
                        Dim objResultTable As New DataTable

                        SavePermissionDataInTableForReportViwer(Me.Grd1, objResultTable)
                        EmailReportViewerDataEXForPermissionData(Me, objResultTable, FieldDisplayName, "Nothing", "Nothing", False, True, ReportDate)
                    Else
                        EmailReportViewerDataEX(Me, ReportViewerSQLQuery, ReportDBName, FieldDisplayName, "Nothing", "Nothing", False, False, ReportDate)
                    End If
            End Select
        Catch
            WriteToLog(Err.Number, Err.Description, "frmEvents", "tbrTools_ButtonClick")
        End Try
    End Sub

    ''' <summary>
    ''' Only preview, export and email follow the row count. The other toolbar items are left as
    ''' they are.
    ''' </summary>
    Private Sub EnableButtons(ByVal Enabled As Boolean)
        If Enabled = True Then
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
    ''' Column 0 is always merged, column 1 when gblnSortColumn2 is set, and for search reports each
    ''' index from 1 to ColumnCount. The last column is set to fill with a minimum of 200 pixels on
    ''' every paint call.
    ''' </summary>
    Private Sub Grd1_CellPainting(sender As Object, e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles Grd1.CellPainting
        MergeSelectedRow(sender, 0, e)
        If gblnSortColumn2 = True Then MergeSelectedRow(sender, 1, e)
        If mBuiltinReportSelectionInfo.IsSearchReport Then
            For i As Integer = 1 To Grd1.ColumnCount
                MergeSelectedRow(sender, i, e)
            Next
        End If
        Grd1.Columns(Grd1.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Grd1.Columns(Grd1.Columns.Count - 1).MinimumWidth = 200
    End Sub

    Private Sub grd1_Resize(sender As Object, e As System.EventArgs) Handles Grd1.Resize
        ' Each grid resize runs the form's resize logic, which also opens the status database to
        ' reread the cancel flag.
        frmPowerSearchReports_Resize(Me, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' Attached to txtStatus. Refresh and DoEvents let new status text paint and let pending window
    ''' messages run when the change happens during a long call on the UI thread.
    ''' </summary>
    Private Sub txtStatusTitle_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtStatus.TextChanged
        txtStatus.Refresh()
        Application.DoEvents()
    End Sub

    Private Sub txtStatus_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtStatus.Enter
        txtStatus.Refresh()
    End Sub

    Private Sub txtCurrentlyProcessedFolderName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCurrentlyProcessedFolderName.TextChanged
        txtCurrentlyProcessedFolderName.Refresh()
        Application.DoEvents()
    End Sub

    Private Sub txtCurrentlyProcessedFolderName_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCurrentlyProcessedFolderName.Enter
        txtCurrentlyProcessedFolderName.Refresh()
    End Sub

    Private Sub Grd1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Grd1.MouseDown
        ' A right click focuses the grid and sets the main form's context menu up for the grid
        ' before showing it at the click point.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Grd1.Focus()
            SetMenuFor("Grid", 0, 0)
            Grd1.ContextMenuStrip = MainForm.mnuContectMenu
            Grd1.ContextMenuStrip.Show(Grd1, New System.Drawing.Point(e.X, e.Y))
            Grd1.ContextMenuStrip.Close()
        End If
    End Sub

    ''' <summary>
    ''' Writes the grid into a fresh Access file for printing. The table layout is chosen by the
    ''' number in the report key, and each grid column is stored in the table column whose name
    ''' matches its header text. The return value is False when the key has no layout or the write
    ''' fails.
    ''' </summary>
    Public Function SavePermissionDataInMDBForReportViwer(ByVal objGrid As DataGridView) As Boolean
        Dim objCn As Object = Nothing

        Dim objRs As Object = Nothing
        Dim StrColumnHeaderName As String
        Dim Sqlstr As String
        Dim strPreviewtemppath As String = CurrentPath("TempPermissionForPrint.ark", True)
        Dim reportTypeKey As Integer

        Dim blnReturn As Boolean = False
        Dim ColHeaders As Object
        Try

            ' Removing the .ark file already exists in the temp folder
            If Not Len(Dir(strPreviewtemppath)) = 0 Then Kill(strPreviewtemppath)


            ' Headers are taken without brackets and split on commas. A header that itself
            ' contains a comma would shift the mapping between grid columns and table columns.
            StrColumnHeaderName = slpitColumnHeader(objGrid, True)
            ColHeaders = StrColumnHeaderName.Split(",")

            If Not mBuiltinReportSelectionInfo.ReportKey = "" Then
                ' The report key is turned into a number by removing "Report". For example,
                ' "Report222" becomes 222, which selects the user-first layout below.
                reportTypeKey = CType(Replace(mBuiltinReportSelectionInfo.ReportKey, "Report", ""), Integer)
            End If
            If reportTypeKey = 222 Then
                Sqlstr = "Create table [tblPermissions] ([User Name] Text(255), [Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf reportTypeKey = 211 Then
                Sqlstr = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User Name] TEXT(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf reportTypeKey = 223 Then
                Sqlstr = "Create table [tblPermissions] ([User name] Text(255), [Folder/File Path] Text(255), [Folder/File Name] Text(255), [Folder/File Type]  Text(35), [Owner] Text(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf reportTypeKey = 212 Then
                Sqlstr = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User Name] Text(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))"

            ElseIf reportTypeKey = 214 Then
                Sqlstr = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User/Group Name] TEXT(255), [Type (Inherited & Explicit)]memo,[Effective Permissions] memo)"
            ElseIf reportTypeKey = 224 Then
                Sqlstr = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User/Group Name] TEXT(255), [Type (Inherited & Explicit)]memo,[Effective Permissions] memo)"

            ElseIf reportTypeKey = 215 Then
                Sqlstr = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User/Group Name] Text(255), [Type (Inherited & Explicit)] memo,[Effective Permissions] memo)"

            ElseIf reportTypeKey = 225 Then
                Sqlstr = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User/Group Name] Text(255), [Type (Inherited & Explicit)] memo,[Effective Permissions] memo)"
            ElseIf reportTypeKey = 213 Then
                Sqlstr = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User Name] TEXT(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255),[Type(Inherited & Explicit)] memo)"

            Else
                ' For any other number the function leaves here. Finally still runs, so the result
                ' is False.
                Exit Function
            End If

            If CreateMDB(strPreviewtemppath) = True Then
                objCn = CreateObject("ADODB.Connection")
                objRs = CreateObject("ADODB.RecordSet")

                If OpenConnection(objCn, strPreviewtemppath) = True Then
                    objCn.execute(Sqlstr, , mGlob.adExecuteNoRecords)


                    ' The WHERE 1=2 filter returns no rows. It opens an empty, updatable recordset
                    ' with the table's columns, ready for AddNew.
                    If OpenRecordSet(objRs, "SELECT * FROM [tblPermissions] WHERE 1=2", objCn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic) = True Then
                        For Row As Integer = 0 To objGrid.RowCount - 1
                            Err.Clear()
                            objRs.AddNew()
                            For Col As Integer = 0 To objGrid.ColumnCount - 1
                                ' Values are matched by trimmed header name, so grid headers must
                                ' match the column names in the CREATE statement above.
                                objRs(Trim(ColHeaders(Col))) = objGrid.Rows(Row).Cells(Col).Value
                            Next
                            objRs.Update()
                            If Err.Number <> 0 Then
                                blnReturn = False
                                WriteToLog(Err.Number, Err.Description, "frmBuiltinReport", "SaveInsightDataInMDBForReportViwer")
                                Exit For
                            End If
                        Next
                        blnReturn = True
                    End If
                End If

            End If
        Catch
            WriteToLog(Err.Number, Err.Description, "frmPowerSearchReport", "SavePermissionDataInMDBForReportViewer")
            blnReturn = False
        Finally
            CloseConnection(objCn)
            CloseRecordset(objRs, True)
            ' Finally closes the connection and recordset on every path and sets the function's
            ' result.
            SavePermissionDataInMDBForReportViwer = blnReturn
        End Try

    End Function

    ''' <summary>
    ''' Joins the grid's header texts with commas, each in brackets unless NoQuotes is set. For
    ''' example, Owner and Security give "[Owner],[Security]" or "Owner,Security". With no columns
    ''' the result is Nothing.
    ''' </summary>
    Private Function slpitColumnHeader(ByRef e As DataGridView, Optional ByVal NoQuotes As Boolean = False) As String
        '-----Objective----To create split column header Name and put into the table.

        Dim colsStart As String
        Dim j As Int16
        slpitColumnHeader = vbNullString
        If e.ColumnCount > 0 Then
            If Not NoQuotes Then
                colsStart = colsStart & "[" & e.Columns(0).HeaderText & "]"
                For j = 1 To e.ColumnCount - 1
                    colsStart = colsStart & ",[" & e.Columns(j).HeaderText & "]"
                Next j
            Else
                colsStart = colsStart & e.Columns(0).HeaderText
                For j = 1 To e.ColumnCount - 1
                    colsStart = colsStart & "," & e.Columns(j).HeaderText
                Next j
            End If
        End If
        slpitColumnHeader = colsStart
    End Function

    ''' <summary>
    ''' Copies the grid into ResultTable, which the caller must supply already created. One text
    ''' column is added per header, and cells are copied by position. Duplicate header names make
    ''' Columns.Add throw; that error is logged in Catch and the function returns False.
    ''' </summary>
    Public Function SavePermissionDataInTableForReportViwer(ByVal objGrid As DataGridView, ByRef ResultTable As DataTable) As Boolean
        Dim row As Integer
        Dim Col As Integer
        row = 0
        Col = 0
        SavePermissionDataInTableForReportViwer = False
        Dim StrColumnHeaderName As String
        Dim blnReturn As Boolean = False
        Dim ColHeaders As Object
        Try
            StrColumnHeaderName = slpitColumnHeader(objGrid, True)
            ColHeaders = StrColumnHeaderName.Split(",")
            For Each colname As String In ColHeaders
                ResultTable.Columns.Add(colname)
            Next
            For row = 0 To objGrid.RowCount - 1
                Err.Clear()
                Dim NewRow As DataRow = ResultTable.NewRow()
                For Col = 0 To objGrid.ColumnCount - 1
                    NewRow(Col) = objGrid.Rows(row).Cells(Col).Value

                Next
                ResultTable.Rows.Add(NewRow)
                If Err.Number <> 0 Then
                    blnReturn = False
                    WriteToLog(Err.Number, Err.Description, "frmPowerSearchReport", "SaveInsightDataInTableForReportViwer")
                    Exit For
                End If
            Next
            blnReturn = True
        Catch
            WriteToLog(Err.Number, Err.Description, "frmPowerSearchReports", "SavePermissionDataInTableForReportViewer")
            blnReturn = False
        Finally
            SavePermissionDataInTableForReportViwer = blnReturn
        End Try


    End Function

    ''' <summary>
    ''' Creates an empty Jet 4.0 Access file at strPath through ADOX. Any error is logged, and the
    ''' function then returns False.
    ''' </summary>
    Public Function CreateMDB(ByVal strPath As String) As Boolean
        On Error GoTo Bye

        CreateMDB = True
        Dim cmd
        cmd = CreateObject("ADOX.Catalog")
        cmd.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strPath)
        cmd = Nothing
        Exit Function

Bye:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchReports", "CreateMDB")
        CreateMDB = False
    End Function


    ''' <summary>
    ''' Same search as pressing Enter in the find box.
    ''' </summary>
    Private Sub find_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles find.Click
        SearchData(txtFind.Text.Trim, Grd1)
    End Sub

    ''' <summary>
    ''' Reads ReportStatus for the given window handle from tblStatus in PowerSearch.dat (the Reports
    ''' file for a built-in report), or from PowerSearchtblStatus under SQL Server Express. It returns
    ''' "" when no row matches. With any other back end, strStatus is left as the caller passed it.
    ''' Errors are logged, and the Access objects are closed at Bye.
    ''' </summary>
    Public Sub GetPowerSearchDataCollectionStatus(ByRef windowhandle As String, ByRef strStatus As String)
        On Error GoTo Bye1
        Dim objCmd As Object = Nothing
        Dim objRs As Object = Nothing
        Dim strSql As String
        Dim strFileName As String

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            strStatus = ""
            ' The handle is quoted as text, because CollectReport stores Me.Handle.ToString as the
            ' key.
            strSql = "Select [ReportStatus] from tblStatus where [CurrentWindowHandle]=" & Quotes(windowhandle)

            objCmd = CreateObject("ADODB.Connection")
            objRs = CreateObject("ADODB.Recordset")

            strFileName = GObj_DataHandler.DbName(ResourceName)

            If OpenConnection(objCmd, strFileName) = True Then
                If OpenRecordSet(objRs, strSql, objCmd, CursorType.adOpenForwardOnly, LockType.adLockBatchOptimistic) = True Then
                    If Not objRs.Eof Then
                        strStatus = objRs("ReportStatus").value
                    End If
                End If
                CloseRecordset(objRs, True)
            End If

            CloseConnection(objCmd)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If OpenDBConnectionEx(objCmd, "NTFSSecurityManager-" & My.Computer.Name) = True Then
                strStatus = String.Empty
                strSql = "Select [ReportStatus] from [PowerSearchtblStatus]" & " where [CurrentWindowHandle]=" & Quotes(windowhandle)
                If OpenRecordsetEx(objCmd, objRs, strSql) = True Then
                    If Not objRs.Eof Then
                        strStatus = objRs("ReportStatus").value
                    End If
                End If
                CloseRecordsetEx(objRs)
            End If
            CloseDBConnectionEx(objCmd)
        End If
' Both the normal path and the error path finish here. For the Access back end, any object still
' assigned is closed.
Bye:
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If Not objCmd Is Nothing Then Call CloseConnection(objCmd)
            If Not objRs Is Nothing Then CloseRecordset(objRs, True)
        End If
        Exit Sub

Bye1:
        WriteToLog(Err.Number, Err.Description, "modglob", "GetPowerSearchReportDataCollectionStatus")
        ' After logging, control goes back to the cleanup at Bye, so the caller gets strStatus as
        ' it was at the moment of the error.
        Resume Bye

    End Sub

    Private Sub cmdShowSummary_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Opens the search settings form modally, filled from this report's selection info. Any
        ' error is logged under ModuleName.
        Dim objNewSearchSummaryforManagerReport As New SearchSettingsForm
        Try
            objNewSearchSummaryforManagerReport.LoadNewSearchSummaryforManagerReport(mBuiltinReportSelectionInfo)
            objNewSearchSummaryforManagerReport.ShowDialog()
            objNewSearchSummaryforManagerReport = Nothing

            Exit Sub
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, ModuleName, "cmdShowSummary_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Picks the Permission Manager Access file or the per-machine SQL Server database, then fills
    ''' the grid. In the Access case it loads tblManagerReports rows whose Path matches a fixed LIKE
    ''' pattern.
    ''' </summary>
    Public Sub FillDataReportonGrid()
        Dim DatabaseName As String = String.Empty
        Dim strSQLCommand As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            DatabaseName = CurrentPath("PermissionManager.dat", True)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            DatabaseName = "NTFSSecurityManager-" & My.Computer.Name
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            strSQLCommand = "Select [Path],[AccountName],[Security],[AccessType],[Inherited],[ApplyTo] from [tblManagerReports] Where [Path] like '%\\fileserver.example\test folder%'"
            FillDGrid(Me.Grd1, strSQLCommand, DatabaseName, "", False, False)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            FillDGridSQL(Me.Grd1, strSQLCommand, DatabaseName, "Permission Report", False, False)

        End If

    End Sub

End Class
End Namespace
