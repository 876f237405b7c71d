' Runs a selected report and shows its rows in the grid Grd1, then offers preview, export and
' email of what was collected. Collect creates a ProgressDialogController, registers this form as
' its data collector and shows it; Prepare runs CollectReport and then closes the dialog.
' CollectReport has NTFSManagerAnalyser.Reports gather the data and fills the grid from the MDB
' file or the SQL database, as chosen by BackEndDatabase. It also records the query, database name
' and header that the toolbar actions reuse. BRSelectionInfoObject must be set before Collect,
' because ShowStatus, CollectReport and the toolbar handlers all read it directly.
Imports ReportScheduling

Namespace NTFSMANAGER
Public Class frmManagerReport
    ''' <summary>
    ''' Log source name that CreateMDB passes to WriteToLog when it fails.
    ''' </summary>
    Const NTFSMANAGER_MAIN_frmPowerSearchReports = "NTFSMANAGER-Main-frmPowerSearchReports"
    Private mstrReportHeaderName As String
    Private mstrReportViewerSQLQuery As String
    Private mstrReportDBName As String
    Private mstrFieldDisplayName As String
    ''' <summary>
    ''' The caller's selection decides which branch CollectReport takes (permission search or
    ''' domain/server search), which report key runs and which lists are passed on.
    ''' </summary>
    Private mobjSelectionInfo As BuiltinReportSelectionInfo
    ''' <summary>
    ''' A new one is created on every Collect call. Prepare and the permission branch of
    ''' CollectReport use it for the title, the cancel button and its indicator controls, so neither
    ''' may run before Collect has set it.
    ''' </summary>
    Private WithEvents objProcessingDlg As ReportScheduling.ProgressDialogController
    ''' <summary>
    ''' Carries the refresh flag from Collect to Prepare, because Prepare takes no arguments.
    ''' </summary>
    Private blnIsReferesh As Boolean = False
    ''' <summary>
    ''' Shown in the "Generated on" label and passed to every viewer and email call. CollectReport
    ''' passes it to GetBuiltinReportStatus, which it reaches only when the first shared folder
    ''' entry is non-blank.
    ''' </summary>
    Private mstrReportDate As String = String.Empty
    Public Property ReportDate() As String
        Get
            Return mstrReportDate
        End Get
        Set(ByVal value As String)
            mstrReportDate = value
        End Set
    End Property
    Public Property isReferesh() As Boolean
        Get
            Return blnIsReferesh
        End Get
        Set(ByVal value As Boolean)
            blnIsReferesh = value
        End Set
    End Property
    Public Property BRSelectionInfoObject() As BuiltinReportSelectionInfo
        Get
            Return mobjSelectionInfo
        End Get
        Set(ByVal BRSelectionInfoObject As BuiltinReportSelectionInfo)
            mobjSelectionInfo = BRSelectionInfoObject
        End Set
    End Property
    Public Property ReportHeaderName() As String
        Get
            Return mstrReportHeaderName
        End Get
        Set(ByVal ReportHeaderName As String)
            mstrReportHeaderName = ReportHeaderName
        End Set
    End Property
    ''' <summary>
    ''' CollectReport sets this to the last query it used to fill the grid. For non-permission
    ''' reports, preview and email pass it to the viewer together with ReportDBName.
    ''' </summary>
    Public Property ReportViewerSQLQuery() As String
        Get
            Return mstrReportViewerSQLQuery
        End Get
        Set(ByVal ReportViewerSQLQuery As String)
            mstrReportViewerSQLQuery = ReportViewerSQLQuery
        End Set
    End Property

    Public Property ReportDBName() As String
        Get
            Return mstrReportDBName
        End Get
        Set(ByVal ReportDBName As String)
            mstrReportDBName = ReportDBName
        End Set
    End Property

    ''' <summary>
    ''' Header list from objReports.GetGridHeader. CollectReport assigns it only in its
    ''' domain/server branch; export, preview and email pass it to the viewers as field names.
    ''' </summary>
    Public Property FieldDisplayName() As String
        Get
            Return mstrFieldDisplayName
        End Get
        Set(ByVal FieldDisplayName As String)
            mstrFieldDisplayName = FieldDisplayName
        End Set
    End Property
    ''' <summary>
    ''' Restores the default caption and clears the shared mGlob.StopMerge flag when the form
    ''' closes.
    ''' </summary>
    Private Sub frmManagerReport_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyClass.FormClosed
        Me.Text = "Permissions Manager Report"
        mGlob.StopMerge = False
    End Sub
    ''' <summary>
    ''' Enter in the find box runs the same search as the find button. Integer division of KeyData
    ''' by &amp;H10000 moves the modifier key bits down into the low bits.
    ''' </summary>
    Private Sub frmManagerReport_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim keycode As Short, Shift As Short
        keycode = CShort(e.KeyCode)
        Shift = CShort(e.KeyData \ &H10000)
        If keycode = System.Windows.Forms.Keys.Enter And txtFind.Focused Then
            SearchData(txtFind.Text.Trim, Grd1)
        End If
    End Sub
    Private Sub frmManagerReport_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Leave
    End Sub
    Private Sub frmManagerReport_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Sets up the grid and takes toolbar images from the main form's 16 by 16 image list.
        ' While the grid has no rows, the description panel is brought in front of it.
        InitializeDataGridView(Grd1, True)
        SetToolBarButtonsImage(tbrTools, My.Forms.MainForm.img16by16)
        If Not Grd1.Rows.Count > 0 Then
            FraDescription.Visible = True
            FraDescription.BringToFront()
        End If

    End Sub
    ''' <summary>
    ''' Only a maximized window resizes the description panel, making it 4 pixels wider and 20
    ''' pixels shorter than the grid. For example, an 800 by 500 grid gives an 804 by 480 panel.
    ''' </summary>
    Private Sub frmManagerReports_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        If WindowState = FormWindowState.Maximized Then
            FraDescription.Width = Grd1.Width + 4
            FraDescription.Height = Grd1.Height - 20
        End If
    End Sub
    ''' <summary>
    ''' True places the in-form status panel at the grid's position, names the search report and
    ''' clears both progress texts; False hides the panel. Turning off VirtualMode and calling
    ''' Refresh paints the panel at once rather than on a later message-loop pass.
    ''' </summary>
    Private Sub ShowStatus(ByVal bshow As Boolean)
        Select Case bshow
            Case True
                StatusPanel.Visible = True
                txtStatusTitle.Text = "Generating search report '" & mobjSelectionInfo.SearchReportName & "'." & vbCrLf & "This may take several minutes to complete. Please wait..."
                StatusPanel.BringToFront()
                StatusPanel.Location = Grd1.Location
                txtStatus.Text = ""
                txtCurrentlyProcessedFolderName.Text = ""
                FraDescription.Visible = False
                Me.Grd1.VirtualMode = False
                Me.Refresh()
                StatusPanel.BringToFront()
                ' If the main form's warning label is showing, its canceled state is cleared
                ' before a new run.
                If My.Forms.MainForm.WarnLabel.Visible = True Then My.Forms.MainForm.SetCancelled(False)
            Case False
                StatusPanel.Visible = False
                StatusPanel.SendToBack()
        End Select
    End Sub
    Public Sub Prepare()
        ' Hides the progress bar, shows the cancel button and runs CollectReport with the flag
        ' that Collect stored. The dialog is closed only after CollectReport returns.
        objProcessingDlg.ShowProgressBar(False)
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.SetTitle("Collecting data...")
        Dim strReportKey As String = String.Empty
        strReportKey = mobjSelectionInfo.ReportKey
        CollectReport(isReferesh)
        objProcessingDlg.CloseDialog()
        Grd1.Refresh()
    End Sub
    ''' <summary>
    ''' Entry point for the first run and for reruns. It stores the refresh flag in isReferesh,
    ''' builds a fresh ProgressDialogForm and controller, and registers this form as
    ''' DataCollectorObject before showing the dialog. Prepare depends on both isReferesh and
    ''' objProcessingDlg being set here.
    ''' </summary>
    Public Sub Collect(Optional ByVal blnRefresh As Boolean = False)
        isReferesh = blnRefresh
        Dim gobj_OperationThread As Object = New ProgressDialogForm
        objProcessingDlg = New ReportScheduling.ProgressDialogController
        objProcessingDlg.ProgressDialog = gobj_OperationThread
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowDialog()
    End Sub
    Public Sub FillCAPDataReportonGrid()
        ' Shows the two-column CAP table. The MDB back end reads the local PermissionManager.dat
        ' file, and the SQL back end reads a database named after this computer: a machine named
        ' HOST gives NTFSSecurityManager-HOST. If BackEndDatabase matches neither option, the
        ' query stays empty and the grid is not filled.
        Dim strSql As String = String.Empty
        Dim strDBPath As String = String.Empty
        Dim modStr As String = String.Empty
        Dim blnIsPowerSearch As Boolean = True
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            'to get database path
            modStr = "PermissionManager.dat"
            strDBPath = NTFSManagerCommon.mGlob.CurrentPath(modStr)
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            strDBPath = "NTFSSecurityManager-" & My.Computer.Name
        End If

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            strSql = "Select [Folder/File Path],[CAP Name] from [tblManagerCAPReports]"
            Call FillDGrid(Grd1, strSql, strDBPath, , , blnIsPowerSearch)
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ' On SQL the table name must be qualified with the database name and the dbo schema,
            ' because the connection is opened by database name.
            strSql = "Select [Folder/File Path],[CAP Name] from [" & strDBPath & "].dbo.[tblManagerCAPReports]"
            Call FillDGridSQL(Grd1, strSql, strDBPath, , , blnIsPowerSearch)
        End If
    End Sub
    Public Sub FillDataReportonGrid()
        ' Uses the same back-end choice as FillCAPDataReportonGrid, but reads the six permission
        ' columns of tblManagerReports.
        Dim strSql As String = String.Empty
        Dim strDBPath As String = String.Empty
        Dim modStr As String = String.Empty
        Dim blnIsPowerSearch As Boolean = True
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            'to get database path
            modStr = "PermissionManager.dat"
            strDBPath = NTFSManagerCommon.mGlob.CurrentPath(modStr)
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            strDBPath = "NTFSSecurityManager-" & My.Computer.Name
        End If

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            strSql = "Select [Folder/File Path],[Permissions],[Access control Type],[Inherited],[ApplyTo],[User/Group Name] from [tblManagerReports]"
            Call FillDGrid(Grd1, strSql, strDBPath, , , blnIsPowerSearch)
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            strSql = "Select [Folder/File Path],[Permissions],[Access control Type],[Inherited],[ApplyTo],[User/Group Name] from [" & strDBPath & "].dbo.[tblManagerReports]"
            Call FillDGridSQL(Grd1, strSql, strDBPath, , , blnIsPowerSearch)
        End If
    End Sub
    Public Sub CollectReport(Optional ByVal blnRefresh As Boolean = False)
        ' Collects data for mobjSelectionInfo and fills Grd1. Permission search reports take the
        ' first branch, which connects the progress dialog's controls to objReports and loads one
        ' query per shared folder. Other reports take the domain/server branch. Both branches then
        ' share the grid visibility, status lookup and settings reset steps.
        Dim blnCancelled As Boolean
        Dim intCount As Integer
        Dim objReports As NTFSManagerAnalyser.Reports
        Dim strDBPath As String = String.Empty
        Dim strQuery As String
        Dim strSharedFolderList As String = String.Empty
        Dim modStatus As String = String.Empty
        objReports = New NTFSManagerAnalyser.Reports
        ' Set before the handler is handed to objReports on the next line, and only for the SQL back end.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            StartupHelpers.GObj_DataHandler.Gstr_TableTimeStamp = "PowerSearch"
        End If
        objReports.GObj_DataHandler = StartupHelpers.GObj_DataHandler

        ' The handler's tab tag is built from the report key: key Report255 gives
        ' Reports-Report255.
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & mobjSelectionInfo.ReportKey
        Call ShowStatus(True)
        If mobjSelectionInfo.IspermissionReport = True And mobjSelectionInfo.IsSearchReport = True Then 'To handle permission reports (In power search)
            ' The handles of the dialog's two indicator boxes and its hidden text box, plus this
            ' form's handle as text, are given to objReports before Collect runs.
            objReports.PermissionsReportStatusWindowHandle = objProcessingDlg.GetReportNameIndicatorHWND
            objReports.PermissionsReportFolderNameWindowHandle = objProcessingDlg.GetReportItemIndicatorHWND
            objReports.PermissionsReportCancelWindowHandle = objProcessingDlg.GetHiddenTextBoxHWND
            objReports.CurrentWindowHandle = Me.Handle.ToString()
            ' Shows and repaints the form's own status boxes. The Visible checks below decide
            ' whether the dialog's text controls are attached to objReports.
            txtStatus.Visible = True
            txtStatus.Refresh()
            txtCurrentlyProcessedFolderName.Visible = True
            txtCurrentlyProcessedFolderName.Refresh()
            objProcessingDlg.GetReportNameIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl().Refresh()
            If txtStatus.Visible = True Then
                objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
            End If
            ' The report key decides which extra settings objReports receives. Only Report255
            ' copies the full permission filter from the selection: ACE types, basic, advanced and
            ' common permissions, files, exact match and inheritance.
            Dim strReportKey As String = String.Empty
            strReportKey = mobjSelectionInfo.ReportKey
            If mobjSelectionInfo.IsSearchReport = False And (String.Equals(strReportKey, "Report214")) Then
                objReports.ConnectionMGRObject = gobjConnectionMGR
                If txtStatus.Visible = True Then
                    objReports.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
                    objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
                End If
                If txtCurrentlyProcessedFolderName.Visible = True Then
                    objReports.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
                End If
            ElseIf mobjSelectionInfo.IsSearchReport = False And String.Equals(strReportKey, "Report215") Or String.Equals(strReportKey, "Report225") Then
                objReports.ConnectionMGRObject = gobjConnectionMGR
                If txtStatus.Visible = True Then
                    objReports.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
                    objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
                End If
                If txtCurrentlyProcessedFolderName.Visible = True Then
                    objReports.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
                End If
            ElseIf mobjSelectionInfo.IsSearchReport = True And (String.Equals(strReportKey, "Report255")) Then
                objReports.ConnectionMGRObject = gobjConnectionMGR
                objReports.SelectedAceTypes = mobjSelectionInfo.SelectedAceTypes
                objReports.BasicPermissions = mobjSelectionInfo.BasicPermissions
                objReports.AdvancedPermissions = mobjSelectionInfo.AdvancedPermissions
                objReports.CommonPermissions = mobjSelectionInfo.CommonPermissions
                objReports.ReportName = mobjSelectionInfo.SearchReportName
                objReports.IncludeFiles = mobjSelectionInfo.IncludeFiles
                objReports.ExactPermissions = mobjSelectionInfo.ExactPermissions
                objReports.InheritanceMode = mobjSelectionInfo.InheritanceMode
                If txtStatus.Visible = True Then
                    objReports.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
                    objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
                End If
                If txtCurrentlyProcessedFolderName.Visible = True Then
                    objReports.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
                End If
            End If
            ' Runs the collection with the dialog's cancel handle and the selection's shared
            ' folder list. strSharedFolderList is passed in empty, and the last argument marks
            ' this as a search report.
            objReports.Collect(mobjSelectionInfo.ReportKey, objProcessingDlg.GetCancelDialogHWND(), blnRefresh, , , , mobjSelectionInfo.SharedFolderList, strSharedFolderList, , mobjSelectionInfo.IsSearchReport)
            txtCurrentlyProcessedFolderName.Visible = False
            txtStatus.Text = "Loading data..."
            ' LockWindowUpdate stops the form from redrawing while the grid reloads.
            ' LockWindowUpdate(0), after the status lookup, releases it.
            LockWindowUpdate(Me.Handle.ToInt32)
            ' Permission search data comes from PowerSearch.dat on MDB, not from the Reports
            ' database that the other branch reads.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                strDBPath = NTFSManagerCommon.mGlob.CurrentPath("PowerSearch.dat")
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strDBPath = "NTFSSecurityManager-" & My.Computer.Name
            End If
            ' Loads the grid once for each non-blank shared folder: PutUNCFolderPathName selects
            ' the folder, then Query supplies its SQL. The last flag is True only at index 0, so
            ' three folders give True, False, False; a blank first entry means no load receives
            ' True. The viewer query, database and header are overwritten on each pass, so the
            ' last non-blank folder's values remain.
            For intCount = 0 To UBound(mobjSelectionInfo.SharedFolderList)
                blnCancelled = (intCount = 0)
                If Not ISEmpty(Trim(mobjSelectionInfo.SharedFolderList(intCount))) Then
                    objReports.PutUNCFolderPathName(mobjSelectionInfo.SharedFolderList(intCount))
                    strQuery = objReports.Query
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Call FillDGrid(Grd1, strQuery, strDBPath, objReports.GetGridHeader, False, blnCancelled)
                    ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        Call FillDGridSQL(Grd1, strQuery, strDBPath, objReports.GetGridHeader, False, blnCancelled)
                    End If
                    ReportViewerSQLQuery = strQuery
                    ReportDBName = strDBPath
                    ReportHeaderName = mobjSelectionInfo.ReportName
                End If
            Next
            txtStatus.Visible = False
            txtCurrentlyProcessedFolderName.Visible = False
        Else
            LockWindowUpdate(Me.Handle.ToInt32)
            ' Domain/server branch. The domain and server counters choose which lists Collect
            ' receives: both lists when both counts are positive, otherwise just the one that is
            ' positive. The groups list is added only when GroupsRequired is True. When both
            ' counts are zero, Collect is skipped but the grid fill below still runs.
            objReports.EnumMode = NTFSManagerCommon.ADConnectionManager.EnumerationMode
            'this section is for new AD search 
            If mobjSelectionInfo.ServerCounter > 0 And mobjSelectionInfo.DomainCounter > 0 Then 'To handle Power search based on both domain and servers
                If mobjSelectionInfo.GroupsRequired = False Then
                    objReports.Collect(mobjSelectionInfo.ReportKey, Me.Handle.ToInt32(), blnRefresh, mobjSelectionInfo.DomainList, mobjSelectionInfo.ServerList, , , , , False)
                Else
                    objReports.Collect(mobjSelectionInfo.ReportKey, Me.Handle.ToInt32(), blnRefresh, mobjSelectionInfo.DomainList, mobjSelectionInfo.ServerList, mobjSelectionInfo.GroupsList, , , , False)
                End If
            ElseIf mobjSelectionInfo.DomainCounter > 0 Then 'To handle only domain based search
                If mobjSelectionInfo.GroupsRequired = False Then
                    objReports.Collect(mobjSelectionInfo.ReportKey, Me.Handle.ToInt32(), blnRefresh, mobjSelectionInfo.DomainList, , , , , , False)
                Else
                    objReports.Collect(mobjSelectionInfo.ReportKey, Me.Handle.ToInt32(), blnRefresh, mobjSelectionInfo.DomainList, , mobjSelectionInfo.GroupsList, , , , False)
                End If
            ElseIf mobjSelectionInfo.ServerCounter > 0 Then 'To handle Server based search
                If mobjSelectionInfo.GroupsRequired = False Then
                    objReports.Collect(mobjSelectionInfo.ReportKey, Me.Handle.ToInt32(), blnRefresh, , mobjSelectionInfo.ServerList, , , , , False)
                Else
                    objReports.Collect(mobjSelectionInfo.ReportKey, Me.Handle.ToInt32(), blnRefresh, , mobjSelectionInfo.ServerList, mobjSelectionInfo.GroupsList, , , , False)
                End If
            End If

            ' The MDB back end resolves its file through DbName("Reports"), and the SQL back end
            ' through SingleSQLDbName("Reports"). gblnSortColumn2 is passed on; the same flag
            ' makes the cell painter merge the second column.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call FillDGrid(Grd1, objReports.Query, StartupHelpers.GObj_DataHandler.DbName("Reports"), objReports.GetGridHeader, StartupHelpers.gblnSortColumn2, True)
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                Call FillDGridSQL(Grd1, objReports.Query, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Reports"), objReports.GetGridHeader, StartupHelpers.gblnSortColumn2, True)
            End If
            ReportViewerSQLQuery = objReports.Query
            ' IIf is an ordinary function, so DbName and SingleSQLDbName are both evaluated before
            ' one result is picked, whatever the back end.
            ReportDBName = IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Reports"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Reports"))
            ReportHeaderName = mobjSelectionInfo.ReportName
            FieldDisplayName = objReports.GetGridHeader
        End If
        If Grd1.RowCount >= 1 Then
            My.Forms.MainForm.SetDataAvailable(False)
        End If
        ' With at least one row, the grid and the report buttons are shown. With none, the
        ' description panel takes the grid's place and preview, export and email are disabled.
        If Grd1.RowCount >= 1 Then
            Grd1.Visible = True
            FraDescription.Visible = False
            StatusPanel.Visible = False
            ShowReportsButtons(True)
        Else
            Grd1.Visible = False
            FraDescription.Visible = True
            StatusPanel.Visible = False
            FraDescription.Location = Grd1.Location
            ShowReportsButtons(False)
        End If
        ' The saved run status is read only when the first shared folder entry is non-blank. The
        ' locals given to the two option lookups are joined with pipes as the key for
        ' GetBuiltinReportStatus: folder F, inheritance False, sub-folder option 3 and exact True
        ' give "F|False|3|True".
        If Not ISEmpty(Trim(mobjSelectionInfo.SharedFolderList(0))) Then
            Dim blnInheritanceMode As Boolean = False
            Dim intSubFolderOptions As Short
            Dim blnExactPermissions As Boolean = False
            modStatus = ""
            Dim sFullOptionList As String = String.Empty
            Call GetFolderPermReportLevelOptions(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Power Search"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search")), mobjSelectionInfo.ReportKey, blnExactPermissions, StartupHelpers.GObj_DataHandler.GetTableResName("Power Search"))
            Call GetFolderOptionsForSharedFolder(mobjSelectionInfo.SharedFolderList(0), IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Power Search"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search")), mobjSelectionInfo.ReportKey, blnInheritanceMode, intSubFolderOptions, StartupHelpers.GObj_DataHandler.GetTableResName("Power Search"))
            sFullOptionList = mobjSelectionInfo.SharedFolderList(0) & "|" & blnInheritanceMode & "|" & intSubFolderOptions & "|" & blnExactPermissions
            Call GetBuiltinReportStatus(sFullOptionList, mobjSelectionInfo.SearchReportName, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Power Search"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search")), modStatus, StartupHelpers.GObj_DataHandler.GetTableResName("Power Search"), ReportDate)
        End If
        ' A status of "C" marks the run as canceled. Any other value reports success, including
        ' the empty string left when no lookup ran.
        If modStatus = "C" Then
            My.Forms.MainForm.SetCancelled(True)
            StatusLabel.Text = "Status: Canceled"
        Else
            My.Forms.MainForm.SetCancelled(False)
            StatusLabel.Text = "Status: Success"
        End If
        GeneratedLabel.Text = "Generated on: " & ReportDate
        LockWindowUpdate(0)
        objReports = Nothing
        ' Dependent permission reports (permission report, not search report) have their scan
        ' profile and server settings reset for this report key after each run.
        If mobjSelectionInfo.IspermissionReport = True And mobjSelectionInfo.IsSearchReport = False Then 'to handle permission reports (dependent)
            Call ResetPermissionreportScanprofileSettings(mobjSelectionInfo.ReportKey)
            Call ResetPermissionreportServerSettings(mobjSelectionInfo.ReportKey)
        End If
    End Sub
    Private Sub tbrTools_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles refreshex.Click, export.Click, preview.Click, print.Click, filter.Click, customize.Click, exportplus.Click, printplus.Click, favorites.Click, email.Click

        Dim Btn As ToolStripItem = CType(sender, ToolStripItem)
        ' With On Error, a failure in any action below is logged and ends the handler instead of
        ' propagating.
        On Error GoTo ErrHandler
        Select Case Btn.Name

            Case "refreshex"
                ' Refresh clears the grid's columns and then reruns Collect with the refresh flag
                ' set.
                Grd1.ColumnCount = 0
                Call Collect(True)

            Case "export"
                ' Export always titles the output as an unsaved search. It copies the grid rows
                ' into a DataTable and sends them to the export dialog.
                ReportHeaderName = "New search(unsaved)"
                Dim resultTable As New DataTable
                SavePermissionDataInTableForReportViwer(Grd1, resultTable)
                Call ShowReportViewerForPermissionReports(Me, resultTable, NTFSManagerCommon.ReportViewerShowTypeEnum.ShowExportDialog, Me.mstrFieldDisplayName, "Nothing", "Nothing", ReportDate)

            Case "preview"
                Call ShowEvalMessageForPrint()

                ' The placeholder name "<New search(unsaved)>" is matched without regard to case
                ' and shown without its angle brackets. Any other search name is used as it is.
                If String.Equals(mobjSelectionInfo.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase) Then
                    ReportHeaderName = "New search(unsaved)"
                Else
                    ReportHeaderName = mobjSelectionInfo.SearchReportName
                End If
                ' Permission reports are previewed from a copy of the grid. Other reports use the
                ' query and database name that CollectReport saved.
                If mobjSelectionInfo.IspermissionReport = True Then
                    Dim resultTable As New DataTable
                    SavePermissionDataInTableForReportViwer(Grd1, resultTable)
                    Call ShowReportViewerForPermissionReports(Me, resultTable, NTFSManagerCommon.ReportViewerShowTypeEnum.ShowReportViewWindow, Me.mstrFieldDisplayName, "Nothing", "Nothing", ReportDate)
                Else
                    Call ShowReportViewerEX(Me, mstrReportViewerSQLQuery, mstrReportDBName, NTFSManagerCommon.ReportViewerShowTypeEnum.ShowReportViewWindow, Me.mstrFieldDisplayName, "Nothing", "Nothing", , ReportDate)
                End If

            ' Print, filter and customize have no action here.
            Case "print"

            Case "filter"

            Case "customize"

            Case "email"
                ' Email uses the same title rule and the same data source choice as preview.
                If String.Equals(mobjSelectionInfo.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase) Then
                    ReportHeaderName = "New search(unsaved)"
                Else
                    ReportHeaderName = mobjSelectionInfo.SearchReportName
                End If
                If mobjSelectionInfo.IspermissionReport = True Then
                    Dim resultTable As New DataTable
                    SavePermissionDataInTableForReportViwer(Grd1, resultTable)
                    Call EmailReportViewerDataEXForPermissionData(Me, resultTable, Me.mstrFieldDisplayName, "Nothing", "Nothing", , True, ReportDate)
                Else
                    Call EmailReportViewerDataEX(Me, mstrReportViewerSQLQuery, mstrReportDBName, Me.mstrFieldDisplayName, "Nothing", "Nothing", , , ReportDate)
                End If
        End Select

ExitHandler:
        Exit Sub

ErrHandler:
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmManagerReport", "tbrTools_ButtonClick")
        Resume ExitHandler
    End Sub
    Private Sub ShowReportsButtons(ByVal Visible As Boolean)

        ' Preview, export and email are always enabled or disabled together.
        If Visible = True Then
            preview.Enabled = True
            export.Enabled = True
            email.Enabled = True
        Else
            preview.Enabled = False
            export.Enabled = False
            email.Enabled = False
        End If
    End Sub
    Private Sub Grd1_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles Grd1.CellPainting
        ' For each painted cell, MergeSelectedRow is asked to merge column 0, then column 1 when
        ' gblnSortColumn2 is set, then each index from 1 to ColumnCount. The last column is then
        ' set to fill the remaining width, with a minimum of 200 pixels.
        MergeSelectedRow(sender, 0, e)
        If StartupHelpers.gblnSortColumn2 = True Then MergeSelectedRow(sender, 1, e)
        For intCount As Integer = 1 To Grd1.ColumnCount
            MergeSelectedRow(sender, intCount, e)
        Next
        Grd1.Columns(Grd1.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Grd1.Columns(Grd1.Columns.Count - 1).MinimumWidth = 200
    End Sub
    Private Sub Grd1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grd1.Resize
        ' Passes grid resizes to the form resize handler, so the description panel follows the
        ' grid while the window is maximized.
        frmManagerReports_Resize(Me, New EventArgs)
    End Sub

    Private Sub txtStatus_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtStatus.Enter
        txtStatus.Refresh()
    End Sub

    Private Sub txtStatus_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtStatus.TextChanged
        ' Each change repaints the box and calls DoEvents, which processes pending window messages
        ' so the new text appears even during a long call.
        txtStatus.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub txtCurrentlyProcessedFolderName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCurrentlyProcessedFolderName.TextChanged
        ' Same repaint and message processing as for txtStatus, applied to the folder name box.
        txtCurrentlyProcessedFolderName.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub txtCurrentlyProcessedFolderName_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCurrentlyProcessedFolderName.Enter
        txtCurrentlyProcessedFolderName.Refresh()
    End Sub
    Private Sub Grd1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Grd1.MouseDown
        ' A right click focuses the grid, sets up the main form's context menu for the grid and
        ' shows it at the mouse position.
        If e.Button = MouseButtons.Right Then
            Grd1.Focus()
            Call SetMenuFor("Grid")
            Grd1.ContextMenuStrip = My.Forms.MainForm.mnuContectMenu
            Grd1.ContextMenuStrip.Show(Grd1, New System.Drawing.Point(e.X, e.Y))
            Grd1.ContextMenuStrip.Close()
        End If
    End Sub
    ''' <summary>
    ''' Writes the grid into a new Jet database file, TempPermissionForPrint.ark, with a table
    ''' layout fixed for each report number. It returns False for report numbers not listed, when
    ''' the file or connection cannot be made, or on an exception. Each cell is written to the field
    ''' named by its column's header text, so the headers must match the table's column names.
    ''' </summary>
    Public Function SavePermissionDataInMDBForReportViwer(ByVal objGrid As DataGridView) As Boolean
        Dim intCol As Integer
        Dim strFields As String
        Dim arrFldNames As Object
        Dim objConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim strSQL As String
        Dim strMDBPath As String
        Dim blnReturn As Boolean
        Dim blnSuccess As Boolean = False
        Dim intRpt As Integer
        Dim intCount As Integer

        strMDBPath = NTFSManagerCommon.mGlob.CurrentPath("TempPermissionForPrint.ark")
        blnSuccess = False
        Try
            'Check for already existed one if so delete
            If Len(Dir(strMDBPath)) <> 0 Then
                Kill(strMDBPath)
            End If
            strFields = DataGridHeader(objGrid, True)
            arrFldNames = strFields.Split(",")

            ' Takes the report number from the key: Report214 becomes 214. An empty key leaves 0,
            ' which matches no layout and exits. A key whose remainder is not numeric throws,
            ' which is caught and returns False.
            If Not Me.mobjSelectionInfo.ReportKey = "" Then
                intRpt = CInt(Replace(mobjSelectionInfo.ReportKey, "Report", ""))
            End If
            If intRpt = 222 Then
                strSQL = "Create table [tblPermissions] ([User Name] Text(255), [Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf intRpt = 211 Then
                strSQL = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User Name] TEXT(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf intRpt = 223 Then
                strSQL = "Create table [tblPermissions] ([User name] Text(255), [Folder/File Path] Text(255), [Folder/File Name] Text(255), [Folder/File Type]  Text(35), [Owner] Text(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf intRpt = 212 Then
                strSQL = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User Name] Text(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf intRpt = 214 Then
                ' Reports 214 and 224 share one layout, and so do 215 and 225. These layouts use
                ' memo columns for the long permission texts.
                strSQL = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User/Group Name] TEXT(255), [Type (Inherited & Explicit)]memo,[Effective Permissions] memo)"
            ElseIf intRpt = 224 Then
                strSQL = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User/Group Name] TEXT(255), [Type (Inherited & Explicit)]memo,[Effective Permissions] memo)"
            ElseIf intRpt = 215 Then
                strSQL = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User/Group Name] Text(255), [Type (Inherited & Explicit)] memo,[Effective Permissions] memo)"
            ElseIf intRpt = 225 Then
                strSQL = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User/Group Name] Text(255), [Type (Inherited & Explicit)] memo,[Effective Permissions] memo)"
            ElseIf intRpt = 213 Then
                strSQL = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User Name] TEXT(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255),[Type(Inherited & Explicit)] memo)"
            Else
                ' Exit Function inside Try still runs Finally, so the close calls run on objects
                ' that are still Nothing and False is returned.
                Exit Function
            End If

            blnReturn = CreateMDB(strMDBPath)
            If blnReturn = True Then
                objConnection = CreateObject("ADODB.Connection")
                objRecordSet = CreateObject("ADODB.RecordSet")

                blnReturn = OpenConnection(objConnection, strMDBPath)

                If blnReturn = True Then
                    objConnection.execute(strSQL, , mGlob.adExecuteNoRecords)
                    ' WHERE 1=2 matches no rows, which gives an empty updatable recordset with the
                    ' new table's fields, ready for AddNew.
                    blnReturn = OpenRecordSet(objRecordSet, "SELECT * FROM [tblPermissions] WHERE 1=2", objConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                    If blnReturn = True Then
                        'loop for rows
                        For intCount = 0 To objGrid.RowCount - 1
                            Err.Clear()
                            objRecordSet.AddNew()
                            For intCol = 0 To objGrid.ColumnCount - 1
                                objRecordSet(Trim(arrFldNames(intCol))) = objGrid.Rows(intCount).Cells(intCol).Value
                            Next
                            objRecordSet.Update()
                            blnReturn = Err.Number <> 0
                            If blnReturn = True Then
                                blnSuccess = False
                                Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmBuiltinReport", "SaveInsightDataInMDBForReportViwer")
                                Exit For
                            End If
                        Next

                        blnSuccess = True
                    End If

                End If
            End If
        Catch ex As Exception
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmPowerSearchReport", "SavePermissionDataInMDBForReportViewer")
            blnSuccess = False
        Finally
            Call CloseConnection(objConnection)
            Call CloseRecordset(objRecordSet)
            SavePermissionDataInMDBForReportViwer = blnSuccess
        End Try
    End Function
    ''' <summary>
    ''' Joins the grid's header texts with commas, putting each in brackets unless boolWithoutSQBrac
    ''' is True. Headers Owner and Apply To give "[Owner],[Apply To]" or "Owner,Apply To". A grid
    ''' with no columns returns Nothing.
    ''' </summary>
    Private Function DataGridHeader(ByRef DGrid As DataGridView, Optional ByVal boolWithoutSQBrac As Boolean = False) As String

        DataGridHeader = Nothing
        Dim strSelHeader As String = Nothing
        If DGrid.ColumnCount > 0 Then
            Dim intColCounter As Short
            If boolWithoutSQBrac = False Then
                strSelHeader = strSelHeader & "[" & DGrid.Columns(0).HeaderText & "]"
                For intColCounter = 1 To DGrid.ColumnCount - 1
                    strSelHeader = strSelHeader & ",[" & DGrid.Columns(intColCounter).HeaderText & "]"
                Next
            Else
                strSelHeader = strSelHeader & DGrid.Columns(0).HeaderText
                For intColCounter = 1 To DGrid.ColumnCount - 1
                    strSelHeader = strSelHeader & "," & DGrid.Columns(intColCounter).HeaderText
                Next
            End If
        End If
        DataGridHeader = strSelHeader
    End Function

    ''' <summary>
    ''' Copies the grid into ResultTable: one column per header text in grid order, then each row
    ''' copied by column index. Columns.Add(name) creates string columns, so cell values are stored
    ''' as text. Callers pass a table with no columns; a repeated name makes Columns.Add throw,
    ''' which is caught and returns False.
    ''' </summary>
    Public Function SavePermissionDataInTableForReportViwer(ByVal objGrid As DataGridView, ByRef ResultTable As DataTable) As Boolean
        Dim strFields As String
        Dim arrFldNames As Object
        Dim dr As DataRow
        Dim strSQL As String = String.Empty
        Dim blnReturn As Boolean

        Dim intCount As Integer = 0
        Dim intCol As Integer = 0
        Dim intRow As Integer = 0

        blnReturn = False
        Try

            strFields = DataGridHeader(objGrid, True)
            arrFldNames = strFields.Split(",")
            For Each fldName As String In arrFldNames
                ResultTable.Columns.Add(fldName)
            Next
            'loop for rows
            For intCount = 0 To objGrid.RowCount - 1
                Err.Clear()
                dr = ResultTable.NewRow()

                For intCol = 0 To objGrid.ColumnCount - 1
                    dr(intCol) = objGrid.Rows(intCount).Cells(intCol).Value
                Next
                ResultTable.Rows.Add(dr)
                If Err.Number <> 0 Then
                    blnReturn = False
                    Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmPowerSearchReport", "SaveInsightDataInTableForReportViwer")
                    Exit For
                End If
            Next
            blnReturn = True

        Catch ex As Exception
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmPowerSearchReports", "SavePermissionDataInTableForReportViewer")
            blnReturn = False
        Finally
            SavePermissionDataInTableForReportViwer = blnReturn
        End Try
    End Function
    ''' <summary>
    ''' Creates an empty Jet 4.0 database file at strPath through ADOX. Any error is logged under
    ''' this form's log name and returns False.
    ''' </summary>
    Public Function CreateMDB(ByVal strPath As String) As Boolean
        Dim ADOX As Object

        On Error GoTo ErrHandler

        CreateMDB = True
        ADOX = CreateObject("ADOX.Catalog")
        ADOX.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strPath)
        ADOX = Nothing

        Exit Function

ErrHandler:
        Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, NTFSMANAGER_MAIN_frmPowerSearchReports, "CreateMDB")
        CreateMDB = False

    End Function
    ''' <summary>
    ''' The find button runs the same trimmed search as pressing Enter in the find box.
    ''' </summary>
    Private Sub txtFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles find.Click
        Call SearchData(txtFind.Text.Trim, Me.Grd1)
    End Sub
    ''' <summary>
    ''' Reads ReportStatus for the row keyed by windowhandle: from tblStatus in PowerSearch.dat on
    ''' MDB, or from PowerSearchtblStatus in the machine-named SQL database. On MDB strStatus is
    ''' emptied before the query; on SQL it is emptied only after the connection opens. It stays
    ''' empty when no row matches.
    ''' </summary>
    Public Sub GetPowerSearchDataCollectionStatus(ByRef windowhandle As String, ByRef strStatus As String)
        On Error GoTo ErrHandler

        Dim objConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim strSQL As String
        Dim dbPath As String
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            strStatus = ""
            ' Status rows are keyed by window handle text. CollectReport stores
            ' Me.Handle.ToString() as objReports.CurrentWindowHandle, so callers must pass the same form of
            ' the handle.
            strSQL = "Select [ReportStatus] from tblStatus where [CurrentWindowHandle]=" & Quotes(windowhandle)
            objConnection = CreateObject("ADODB.Connection")
            objRecordSet = CreateObject("ADODB.Recordset")
            dbPath = "PowerSearch.dat"
            If OpenConnection(objConnection, NTFSManagerCommon.mGlob.CurrentPath(dbPath)) = True Then
                If OpenRecordSet(objRecordSet, strSQL, objConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockBatchOptimistic) = True Then
                    ' Only the first matching row is read.
                    If Not objRecordSet.Eof Then
                        strStatus = objRecordSet("ReportStatus").value
                    End If
                End If
                Call CloseRecordset(objRecordSet)
            End If
            Call CloseConnection(objConnection)
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            dbPath = "NTFSSecurityManager-" & My.Computer.Name
            If OpenDBConnectionEx(objConnection, dbPath) = True Then
                strStatus = String.Empty
                strSQL = "Select [ReportStatus] from [PowerSearchtblStatus] where [CurrentWindowHandle]=" & Quotes(windowhandle)
                If OpenRecordsetEx(objConnection, objRecordSet, strSQL) = True Then
                    If Not objRecordSet.Eof Then
                        strStatus = objRecordSet("ReportStatus").value
                    End If
                End If
                CloseRecordsetEx(objRecordSet)
            End If
            CloseDBConnectionEx(objConnection)
        End If
' Reached from both the normal path and the error handler. It closes anything still open, so an
' error after opening still releases the connection.
ExitHandler:
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If Not objConnection Is Nothing Then
                Call CloseConnection(objConnection)
            End If

            If Not objRecordSet Is Nothing Then
                Call CloseRecordset(objRecordSet)
            End If

        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            CloseRecordsetEx(objRecordSet)
            CloseDBConnectionEx(objConnection)

        End If
        Exit Sub
ErrHandler:
        Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "modglob", "GetPowerSearchReportDataCollectionStatus")
        Resume ExitHandler
    End Sub
    Private Sub cmdShowSummary_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchSettingsButton.Click
        ' Opens the search settings form as a dialog, loaded with this form's selection info.
        ' Errors are logged, not shown.
        Dim objSummaryfrmForManagerReports As New SearchSettingsForm
        Try
            objSummaryfrmForManagerReports.LoadNewSearchSummaryforManagerReport(Me.mobjSelectionInfo)
            objSummaryfrmForManagerReports.ShowDialog()
            objSummaryfrmForManagerReports = Nothing
        Catch ex As Exception
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchReports", "cmdShowSummary_Click")
        End Try
    End Sub
End Class
End Namespace
