' Runs a Power Search or built-in report collection, shows the result rows in grid Grd1, and lets
' the user export, preview or email them. The caller sets BRSelectionInfoObject, and for audit
' searches also ASACLInfo, then calls Collect. Collect builds a progress dialog controller with
' this form as its data collector, and Prepare, which uses that dialog, calls CollectReport with
' the saved refresh flag. CollectReport configures an NTFSManagerAnalyser.Reports object, runs its
' collection, and fills the grid from its Query against the MDB or SQL back end. It also keeps the
' query, database and header in properties that the toolbar handlers reuse later. A status row
' keyed by this form's window handle decides whether the main form shows the operation as
' cancelled.
Imports NTFSManagerCommon
Imports NTFSManagerCommon.mGlob
Imports ReportScheduling

Namespace NTFSMANAGER
''' <summary>
''' An instance needs BRSelectionInfoObject set before it loads, because Load reads SearchReportName
''' from it. Audit searches also need ASACLInfo, which CollectReport reads without a null check.
''' </summary>
Public Class frmPowerSearchReports
    ''' <summary>
    ''' Used as the module name when CollectReport logs an exception.
    ''' </summary>
    Const THIS_FILE_NAME As String = "NTFSMANAGER-Main-frmPowerSearchReports"
    Private StrReportName As String
    Private StrQuery As String
    Private StrDbName As String
    Private StrFieldDisplayName As String
    ''' <summary>
    ''' Backs BRSelectionInfoObject; the code uses the field and the property interchangeably, so
    ''' both always refer to the same selection object.
    ''' </summary>
    Private objSearchMenuSelection As BuiltinReportSelectionInfo

    ''' <summary>
    ''' A new controller is created on each Collect call. Prepare and CollectReport read its window
    ''' handles and text controls, so neither works before Collect has run.
    ''' </summary>
    Private WithEvents objProcessingDlg As ReportScheduling.ProgressDialogController

    ''' <summary>
    ''' Holds the refresh flag that Collect stores and Prepare passes on to CollectReport.
    ''' </summary>
    Private m_blnRefresh As Boolean = False
    ''' <summary>
    ''' Stays empty until CollectReport fills it, or sets it to the current time as a fallback; the
    ''' export, preview and email handlers pass it on as the generation date.
    ''' </summary>
    Private m_strReportDate As String = String.Empty

    ''' <summary>
    ''' Audit share selection; CollectReport reads it only on the audit search paths (Report256).
    ''' </summary>
    Private objAuditMenuSelection As NTFSManagerCommon.AuditInfoSelection
    Public Property ReportDate() As String
        Get
            Return m_strReportDate
        End Get
        Set(ByVal value As String)
            m_strReportDate = value
        End Set
    End Property
    ''' <summary>
    ''' Set by Collect just before the progress dialog opens and read by Prepare.
    ''' </summary>
    Public Property isReferesh() As Boolean
        Get
            Return m_blnRefresh
        End Get
        Set(ByVal value As Boolean)
            m_blnRefresh = value
        End Set
    End Property


    Public Property BRSelectionInfoObject() As BuiltinReportSelectionInfo
        Get
            Return objSearchMenuSelection
        End Get
        Set(ByVal value As BuiltinReportSelectionInfo)
            objSearchMenuSelection = value
        End Set
    End Property
    Public Property ASACLInfo() As NTFSManagerCommon.AuditInfoSelection
        Get
            Return objAuditMenuSelection
        End Get
        Set(ByVal value As NTFSManagerCommon.AuditInfoSelection)
            objAuditMenuSelection = value
        End Set
    End Property

    Public Property ReportHeaderName() As String
        Get
            Return StrReportName
        End Get
        Set(ByVal value As String)
            StrReportName = value
        End Set
    End Property

    ''' <summary>
    ''' Set by CollectReport to the last query it ran; for multi-folder searches it holds only the
    ''' last non-empty folder's query. The non-permission export, preview and email paths rerun it
    ''' against ReportDBName.
    ''' </summary>
    Public Property ReportViewerSQLQuery() As String
        Get
            Return StrQuery
        End Get
        Set(ByVal value As String)
            StrQuery = value
        End Set
    End Property

    Public Property ReportDBName() As String
        Get
            Return StrDbName
        End Get
        Set(ByVal value As String)
            StrDbName = value
        End Set
    End Property

    ''' <summary>
    ''' Assigned only on the non-search branch of CollectReport; the search branches leave it as it
    ''' was.
    ''' </summary>
    Public Property FieldDisplayName() As String
        Get
            Return StrFieldDisplayName
        End Get
        Set(ByVal value As String)
            StrFieldDisplayName = value
        End Set
    End Property
    ''' <summary>
    ''' Runs on every activation, not only on load, so the data handler is pointed back at the Power
    ''' Search settings each time this window regains focus.
    ''' </summary>
    Private Sub frmSearchReports_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Dim objMe As Object
        objMe = Me
        Call SetDataHandler(objMe, "Power Search") ' set a settings file for data handling, so it takes the report specific settings file to save and load

        ' While this form is active, the main form reports no data and the tree view menu item is
        ' unchecked and disabled.
        MainForm.SetDataAvailable(False)
        MainForm.MnuViewTree.Checked = False
        MainForm.MnuViewTree.Enabled = False


    End Sub
    Private Sub frmSearchReports_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' StopMerge is reset after unloading so that a later form starts with the flag cleared.
        FormUnLoad()
        StopMerge = False
    End Sub
    ''' <summary>
    ''' Pressing Enter while txtFind has focus runs the same search as the Find button, using the
    ''' trimmed text.
    ''' </summary>
    Private Sub frmSearchReports_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Short = e.KeyCode
        Dim Shift As Short = e.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Return And txtFind.Focused = True Then
            Call SearchData(txtFind.Text.Trim(), Grd1)
        End If
    End Sub
    Private Sub frmSearchReports_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave

    End Sub

    ''' <summary>
    ''' Must run with objSearchMenuSelection already set, since the caption and report name box read
    ''' from it.
    ''' </summary>
    Private Sub frmSearchReports_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        InitializeDataGridView(Grd1, True)
        Dim objMe As Object
        objMe = Me
        Call SetDataHandler(objMe, "Power Search") ' set a settings file for data handling, so it takes the report specific settings file to save and load
        Text = "Power Search Reports - " & objSearchMenuSelection.SearchReportName
        Call SetToolBarButtonsImage(tbrTools, MainForm.img16by16)
        Me._txtReportName.Text = objSearchMenuSelection.SearchReportName
        Me._fraStatus.Visible = False
        ' Drops any existing columns so the first fill in CollectReport builds the header from
        ' scratch.
        Grd1.ColumnCount = 0
        GI_ActiveWindows = GI_ActiveWindows + 1 ' to bypass the active window event

        ' Called directly so the main form's cancelled flag matches this window's stored status as
        ' soon as it opens.
        frmSearchReports_Resize(Me, New System.EventArgs())

        ' Width is five sixths of the parent's client width, widened when the action pane timer
        ' runs. For example, a parent 1200 wide gives 1000; with a 250-wide pane and a 4-wide
        ' splitter it becomes 1000 + 250 - 4 - 3 = 1243.
        If MainForm.tmrAction.Enabled = True Then
            Me.Width = (Me.Parent.DisplayRectangle.Width - (Me.Parent.DisplayRectangle.Width / 6)) + MainForm.fraActionPane.Width - MainForm.Splitter1.Width - 3
        Else
            Me.Width = (Me.Parent.DisplayRectangle.Width - (Me.Parent.DisplayRectangle.Width / 6))
        End If

        ' Height is two thirds of the parent's client height, so a 900-high parent gives 600.
        ' Me.Parent must be set, as it is for an MDI child.
        Me.Height = (Me.Parent.DisplayRectangle.Height - (Me.Parent.DisplayRectangle.Height / 3))

    End Sub

    ''' <summary>
    ''' Reads this window's collection status from the status table on every normal or maximized
    ''' resize. "C" marks the main form as cancelled; any other value, no row, or a minimized window
    ''' clears the flag.
    ''' </summary>
    Private Sub frmSearchReports_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Me.WindowState = System.Windows.Forms.FormWindowState.Maximized Or Me.WindowState = System.Windows.Forms.FormWindowState.Normal Then
            Dim strStatus As String = String.Empty
            Call GetPowerSearchDataCollectionStatus(Me.Handle.ToString(), strStatus)
            If strStatus = "C" Then
                MainForm.SetCancelled(True) 'so that the main form can display operation cancelled by the user
            Else
                MainForm.SetCancelled(False) 'to enable the main form to display operation completed
            End If
        Else
            MainForm.SetCancelled(False) 'to enable the main form to display operation completed
        End If
    End Sub

    ''' <summary>
    ''' True shows the progress frame over the grid with a fresh title and empty status boxes and
    ''' hides the description frame; False hides the frame and sends it behind the grid.
    ''' </summary>
    Private Sub ShowFraStatus(ByVal blnStatus As Boolean)
        If blnStatus = True Then
            _fraStatus.Visible = True
            txtStatusTitle.Text = "Generating search report '" & objSearchMenuSelection.SearchReportName & "'." & vbCrLf & "This may take several minutes to complete. Please wait..."
            _fraStatus.BringToFront()
            ' Placed at the grid's location so the frame covers the grid area during collection.
            _fraStatus.Location = Grd1.Location
            txtStatus.Text = ""
            txtCurrentlyProcessedFolderName.Text = ""
            FraDescription.Visible = False
            Grd1.VirtualMode = False
            ' Forces a repaint before the long collection call starts, since the UI thread is busy
            ' until that call returns.
            Me.Refresh()
            _fraStatus.BringToFront()
            ' Clears a cancelled warning left from an earlier run before the new run starts.
            If MainForm.WarnLabel.Visible = True Then
                MainForm.SetCancelled(False)
            End If
        Else
            _fraStatus.Visible = False
            _fraStatus.SendToBack()
        End If
    End Sub
    ''' <summary>
    ''' Sets the dialog to an indeterminate, cancellable state, runs the whole collection
    ''' synchronously, then closes the dialog. objProcessingDlg is assigned only in Collect, so this
    ''' must run after Collect has created it.
    ''' </summary>
    Public Sub Prepare()

        objProcessingDlg.ShowProgressBar(False)
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.SetTitle("Collecting data...")

        Dim strLVReportKey As String = String.Empty

        strLVReportKey = objSearchMenuSelection.ReportKey

        CollectReport(isReferesh)
        ' Closes the dialog only after CollectReport returns, including when it has only logged an
        ' exception.
        objProcessingDlg.CloseDialog()
        Grd1.Refresh()

    End Sub
    ''' <summary>
    ''' Stores the refresh flag, wires a new ProgressDialogForm to a new controller with this form
    ''' as its data collector, and shows it modally. The call returns only when that dialog closes.
    ''' </summary>
    Public Sub Collect(Optional ByVal blnRefresh As Boolean = False)
        Me.isReferesh = blnRefresh
        Dim objDataStats As Object = New ProgressDialogForm
        objProcessingDlg = New ReportScheduling.ProgressDialogController
        objProcessingDlg.ProgressDialog = objDataStats
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowDialog()

    End Sub
    ''' <summary>
    ''' Configures an analyser Reports object from the current selection, runs its collection, fills
    ''' Grd1 with the result, and records the query, database and header for the toolbar. It then
    ''' looks up the run status and date and updates the status labels. Two main paths exist: search
    ''' permission reports (IspermissionReport and IsSearchReport both True), and all other reports,
    ''' which are driven by the domain and server counters.
    ''' </summary>
    Public Sub CollectReport(Optional ByVal blnRefresh As Boolean = False)

        Dim i As Integer 'loop counter
        Dim blnHeader As Boolean
        Dim strdatabasename As String = String.Empty
        Dim strReportQuery As String
        Dim strReportType As String = String.Empty
        Dim strLogonName As String = String.Empty
        Dim objShareFolderpermReports As NTFSManagerAnalyser.Reports 'declare assessment report class 
        objShareFolderpermReports = New NTFSManagerAnalyser.Reports

        Try
            ' With a SQL back end the data handler's timestamp table name is switched to the Power
            ' Search one before the analyser gets the handler.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                GObj_DataHandler.Gstr_TableTimeStamp = "PowerSearch"
            End If
            objShareFolderpermReports.GObj_DataHandler = GObj_DataHandler
            ' The tab name carries the report key; for example, key "Report255" gives
            ' "Reports-Report255".
            GObj_DataHandler.GStr_Tab = "Reports-" + Me.objSearchMenuSelection.ReportKey 'append the report key to the tab name
            ShowFraStatus(True)

            If BRSelectionInfoObject.IspermissionReport = True And BRSelectionInfoObject.IsSearchReport = True Then

                ' Hands the analyser the window handles of the progress dialog's status, item and
                ' hidden cancel boxes, so the analyser can write progress to them and detect a
                ' cancel while it runs.
                objShareFolderpermReports.PermissionsReportStatusWindowHandle = objProcessingDlg.GetReportNameIndicatorHWND
                objShareFolderpermReports.PermissionsReportFolderNameWindowHandle = objProcessingDlg.GetReportItemIndicatorHWND

                objShareFolderpermReports.PermissionsReportCancelWindowHandle = objProcessingDlg.GetHiddenTextBoxHWND

                ' The same string is the key GetPowerSearchDataCollectionStatus looks up, so the
                ' status row written for this run can be matched to this window.
                objShareFolderpermReports.CurrentWindowHandle = Me.Handle.ToString()


                ' These boxes are made visible here because the checks below only wire up the
                ' dialog's text controls when these boxes are visible.
                txtStatus.Visible = True
                txtStatus.Refresh()
                txtCurrentlyProcessedFolderName.Visible = True
                txtCurrentlyProcessedFolderName.Refresh()


                objProcessingDlg.GetReportNameIndicatorTextControl().Refresh()
                objProcessingDlg.GetReportItemIndicatorTextControl().Refresh()


                'based on visibility of the report item textbox, use respective form's instance to call 
                'status, folder item indicator and cancel text control properties
                If txtStatus.Visible = True Then
                    objShareFolderpermReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl()
                End If


                Dim sSearchReportKey As String = String.Empty
                sSearchReportKey = Me.BRSelectionInfoObject.ReportKey

                ' Only key "Report255" on a non-audit search selects the permission-filter setup;
                ' any other key, or an audit search, falls through to the audit check.
                Dim PermissionReportFromReportMenu As Integer = 0

                If Me.BRSelectionInfoObject.IsSearchReport = True AndAlso Me.BRSelectionInfoObject.IsAuditReport = False Then
                    If String.Equals(sSearchReportKey, "Report255") Then
                        PermissionReportFromReportMenu = 1
                    End If
                End If
                ' Copies the ACE types, permission sets, inclusion of files, exact matching and
                ' inheritance mode from the selection to the analyser before Collect runs.
                If PermissionReportFromReportMenu = 1 Then

                    objShareFolderpermReports.ConnectionMGRObject = NTFSManagerCommon.gobjConnectionMGR
                    objShareFolderpermReports.SelectedAceTypes = BRSelectionInfoObject.SelectedAceTypes
                    objShareFolderpermReports.BasicPermissions = BRSelectionInfoObject.BasicPermissions
                    objShareFolderpermReports.AdvancedPermissions = BRSelectionInfoObject.AdvancedPermissions
                    objShareFolderpermReports.CommonPermissions = BRSelectionInfoObject.CommonPermissions
                    objShareFolderpermReports.ReportName = BRSelectionInfoObject.SearchReportName
                    objShareFolderpermReports.IsSearchReport = True 'indicates that this is called for quick search report from table name combobox(power search dialog)
                    objShareFolderpermReports.IncludeFiles = BRSelectionInfoObject.IncludeFiles 'if true then include files
                    objShareFolderpermReports.ExactPermissions = BRSelectionInfoObject.ExactPermissions
                    objShareFolderpermReports.InheritanceMode = BRSelectionInfoObject.InheritanceMode
                    objShareFolderpermReports.IsBasic = BRSelectionInfoObject.IsBasic

                    If txtStatus.Visible = True Then
                        objShareFolderpermReports.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl()
                        objShareFolderpermReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl()
                    End If

                    If txtCurrentlyProcessedFolderName.Visible = True Then
                        objShareFolderpermReports.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl()
                    End If

                Else
                    ' Only key "Report256" on an audit search selects this setup, which takes
                    ' exact matching, permissions and the whole audit selection from ASACLInfo.
                    ' Any other key leaves the analyser with only the window handles set above.
                    Dim AuditReportFromReportMenu As Integer = 0


                    If Me.BRSelectionInfoObject.IsSearchReport = True AndAlso BRSelectionInfoObject.IsAuditReport = True Then
                        If String.Equals(sSearchReportKey, "Report256") Then
                            AuditReportFromReportMenu = 1
                        End If
                    End If
                    If AuditReportFromReportMenu = 1 Then
                        objShareFolderpermReports.ConnectionMGRObject = NTFSManagerCommon.gobjConnectionMGR
                        objShareFolderpermReports.ReportName = BRSelectionInfoObject.SearchReportName
                        objShareFolderpermReports.IsSearchReport = True 'indicates that this is called for quick search report from table name combobox(power search dialog)
                        objShareFolderpermReports.IsAuditReport = True 'indicates that it is an audit report
                        objShareFolderpermReports.ExactPermissions = ASACLInfo.IsExactPermissions
                        objShareFolderpermReports.AdvancedPermissions = ASACLInfo.Permissions
                        objShareFolderpermReports.AuditReportInfoSelection = ASACLInfo

                        If txtStatus.Visible = True Then
                            objShareFolderpermReports.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl()
                            objShareFolderpermReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl()
                        End If

                        If txtCurrentlyProcessedFolderName.Visible = True Then
                            objShareFolderpermReports.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl()
                        End If
                    End If

                End If
                ' A blocking call that returns when collection ends or is cancelled through the
                ' dialog's cancel handle. The logon name passed is always empty here.
                objShareFolderpermReports.Collect(objSearchMenuSelection.ReportKey, objProcessingDlg.GetCancelDialogHWND, blnRefresh, , , , objSearchMenuSelection.SharedFolderList, strLogonName, , BRSelectionInfoObject.IsSearchReport)
                txtCurrentlyProcessedFolderName.Visible = False

                txtStatus.Text = "Loading data..."
                ' Suppresses redrawing of this form while the grid is filled folder by folder;
                ' LockWindowUpdate(0) further down releases it.
                LockWindowUpdate(Me.Handle.ToInt32)

                ' An MDB back end reads the PowerSearch.dat file under the application path. SQL
                ' uses a database named after the machine; on a computer named PC1 that is
                ' "NTFSSecurityManager-PC1".
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    strdatabasename = CurrentPath("PowerSearch.dat", True)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    strdatabasename = "NTFSSecurityManager-" & My.Computer.Name
                End If

                If BRSelectionInfoObject.IsSearchReport = True AndAlso BRSelectionInfoObject.IsAuditReport = False Then
                    ' Fills the grid once per shared folder, running the analyser's query for each
                    ' folder against the same grid.
                    For i = 0 To UBound(objSearchMenuSelection.SharedFolderList) 'when we continue search, we will do for all the folders in the shared folder array
                        ' blnHeader is True only for index 0, so the first fill is flagged
                        ' differently from later ones. If entry 0 is blank it is skipped, and no
                        ' fill gets True.
                        blnHeader = (i = 0) 'on first iteration blnHeader will be true

                        If Not ISEmpty(Trim$(Me.objSearchMenuSelection.SharedFolderList(i))) Then
                            ' The folder must be set before Query is read, because the query text
                            ' is taken right after the folder is set.
                            objShareFolderpermReports.PutUNCFolderPathName(Me.objSearchMenuSelection.SharedFolderList(i))
                            strReportQuery = objShareFolderpermReports.Query

                            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                FillDGrid(Grd1, strReportQuery, strdatabasename, objShareFolderpermReports.GetGridHeader, False, blnHeader)
                            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                                FillDGridSQL(Grd1, strReportQuery, strdatabasename, objShareFolderpermReports.GetGridHeader, False, blnHeader)
                            End If

                            ReportViewerSQLQuery = strReportQuery 'assign sql statement to report viewer module level variable
                            ReportDBName = strdatabasename
                            ReportHeaderName = objSearchMenuSelection.ReportName
                        End If
                    Next

                ElseIf BRSelectionInfoObject.IsSearchReport = True AndAlso BRSelectionInfoObject.IsAuditReport = True Then

                    ' i is still 0 on entry here, so the first share gets blnHeader True. Setting
                    ' i to 1 right after makes every later share False, even when the first share
                    ' name is blank and skipped.
                    For Each objshwrapper As NTFSManagerCommon.ShareFolderWrapper In ASACLInfo.ShareWrapper

                        blnHeader = (i = 0)

                        i = 1
                        If Not ISEmpty(Trim$(objshwrapper.ShareName)) Then
                            objShareFolderpermReports.PutUNCFolderPathName(objshwrapper.ShareName)
                            strReportQuery = objShareFolderpermReports.Query

                            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                FillDGrid(Grd1, strReportQuery, strdatabasename, objShareFolderpermReports.GetGridHeader, False, blnHeader)
                            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                                FillDGridSQL(Grd1, strReportQuery, strdatabasename, objShareFolderpermReports.GetGridHeader, False, blnHeader)
                            End If

                            ReportViewerSQLQuery = strReportQuery 'assign sql statement to report viewer module level variable
                            ReportDBName = strdatabasename
                            ReportHeaderName = ASACLInfo.ReportName
                        End If

                    Next


                End If

                ' Progress boxes are hidden once the grid holds the loaded data.
                txtStatus.Visible = False
                txtCurrentlyProcessedFolderName.Visible = False
            Else

                ' Non-search reports: the window lock here is also released by LockWindowUpdate(0)
                ' further down.
                LockWindowUpdate(Me.Handle.ToInt32)

                'If you switch the database in options>>Select database, the enummode gets changed and has to be notified to all reports component
                objShareFolderpermReports.EnumMode = ADConnectionManager.EnumerationMode
                ' Chooses the Collect overload by selection. Domains and servers both present pass
                ' both lists; domains only or servers only pass one list; GroupsList is appended
                ' when GroupsRequired is set. If both counters are zero, no collection runs and
                ' the grid is filled from whatever Query returns.
                If objSearchMenuSelection.ServerCounter > 0 And objSearchMenuSelection.DomainCounter > 0 Then
                    If Not BRSelectionInfoObject.GroupsRequired Then
                        ' These calls pass this form's own handle instead of the dialog's cancel
                        ' handle used on the search path.
                        objShareFolderpermReports.Collect(objSearchMenuSelection.ReportKey, Me.Handle.ToInt32, blnRefresh, objSearchMenuSelection.DomainList, objSearchMenuSelection.ServerList)
                    Else
                        objShareFolderpermReports.Collect(objSearchMenuSelection.ReportKey, Me.Handle.ToInt32, blnRefresh, objSearchMenuSelection.DomainList, objSearchMenuSelection.ServerList, objSearchMenuSelection.GroupsList)
                    End If
                ElseIf objSearchMenuSelection.DomainCounter > 0 Then
                    If (BRSelectionInfoObject.GroupsRequired = False) Then
                        objShareFolderpermReports.Collect(objSearchMenuSelection.ReportKey, Me.Handle.ToInt32, blnRefresh, objSearchMenuSelection.DomainList)
                    Else
                        objShareFolderpermReports.Collect(objSearchMenuSelection.ReportKey, Me.Handle.ToInt32, blnRefresh, objSearchMenuSelection.DomainList, , objSearchMenuSelection.GroupsList)
                    End If
                ElseIf (objSearchMenuSelection.ServerCounter > 0) Then
                    If (BRSelectionInfoObject.GroupsRequired = False) Then
                        objShareFolderpermReports.Collect(objSearchMenuSelection.ReportKey, Me.Handle.ToInt32, blnRefresh, , objSearchMenuSelection.ServerList)
                    Else
                        objShareFolderpermReports.Collect(objSearchMenuSelection.ReportKey, Me.Handle.ToInt32, blnRefresh, , objSearchMenuSelection.ServerList, objSearchMenuSelection.GroupsList)
                    End If
                End If

                ' A single fill with the header flag True and the global second-column sort flag.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    FillDGrid(Grd1, objShareFolderpermReports.Query, GObj_DataHandler.DbName("Reports"), objShareFolderpermReports.GetGridHeader, gblnSortColumn2, True)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    FillDGridSQL(Grd1, objShareFolderpermReports.Query, GObj_DataHandler.SingleSQLDbName("Reports"), objShareFolderpermReports.GetGridHeader, gblnSortColumn2, True)
                End If
                ReportViewerSQLQuery = objShareFolderpermReports.Query 'assign sql statement to report viewer module level variable
                ' IIf evaluates both arguments, so both DbName and SingleSQLDbName are called
                ' whichever back end is active.
                ReportDBName = IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Reports"), GObj_DataHandler.SingleSQLDbName("Reports"))
                ReportHeaderName = objSearchMenuSelection.ReportName
                FieldDisplayName = objShareFolderpermReports.GetGridHeader

            End If

            ' Any rows at all mark the main form as having no data available while this report is
            ' shown.
            If Grd1.RowCount >= 1 Then
                MainForm.SetDataAvailable(False)
            End If
            ' With no rows the grid is hidden and the report description frame takes its place,
            ' and the preview, export and email buttons are disabled.
            If (Grd1.RowCount >= 1) Then
                Grd1.Visible = True
                FraDescription.Visible = False
                _fraStatus.Visible = False
                EnableToolbarButtonsOnResultSet(True)
            Else ' If the recordcount is 0 then show the description of the report
                Grd1.Visible = False
                FraDescription.Visible = True
                _fraStatus.Visible = False

                FraDescription.Location = Grd1.Location
                EnableToolbarButtonsOnResultSet(False)
            End If

            'Get the menu selection setting(Include File, Exact Permissions, Inheritance Mode) to display it in Status bar/cursor togglebar
            'Index will be set to 0 and index number(0..n-1) will be used to identify the share folder in the case of scanning multiple shared folder
            If BRSelectionInfoObject.IsSearchReport = True AndAlso BRSelectionInfoObject.IsAuditReport = False Then 'For permission report generated from search dialog's more options
                If Me.objSearchMenuSelection IsNot Nothing AndAlso Not ISEmpty(Trim$(Me.objSearchMenuSelection.SharedFolderList(0))) Then
                    Dim bInheritSubfolders As Boolean = False
                    Dim iInheritanceMode As Short = 0
                    Dim bExactPermission As Boolean = False
                    strReportType = ""
                    Dim sInclude As String = String.Empty
                    ' bExactPermission, bInheritSubfolders and iInheritanceMode start as False,
                    ' False and 0. They are passed to these lookups and then joined into sInclude.
                    Call GetFolderPermReportLevelOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Power Search"), GObj_DataHandler.SingleSQLDbName("Power Search")), objSearchMenuSelection.ReportKey, bExactPermission, GObj_DataHandler.GetTableResName("Power Search"))

                    Call GetFolderOptionsForSharedFolder(Me.objSearchMenuSelection.SharedFolderList(0), IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Power Search"), GObj_DataHandler.SingleSQLDbName("Power Search")), objSearchMenuSelection.ReportKey, bInheritSubfolders, iInheritanceMode, GObj_DataHandler.GetTableResName("Power Search"))

                    ' The key string is folder|inherit|mode|exact. For example, folder X with
                    ' defaults gives "X|False|0|False".
                    sInclude = Me.objSearchMenuSelection.SharedFolderList(0) & "|" & bInheritSubfolders & "|" & iInheritanceMode & "|" & bExactPermission

                    ' strReportType was reset to empty just above, so unless this call sets it,
                    ' the status reads Success. ReportDate is passed here and read right after.
                    Call GetBuiltinReportStatus(sInclude, objSearchMenuSelection.SearchReportName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Power Search"), GObj_DataHandler.SingleSQLDbName("Power Search")), strReportType, GObj_DataHandler.GetTableResName("Power Search"), ReportDate)
                End If
            ElseIf BRSelectionInfoObject.IsSearchReport = True AndAlso BRSelectionInfoObject.IsAuditReport = True Then 'For permission report generated from find tab of audit
                ' The count check comes first so Item(0) is never read from an empty share list.
                If ASACLInfo.ShareWrapper.Count > 0 AndAlso Not ISEmpty(Trim$(ASACLInfo.ShareWrapper.Item(0).ShareName)) Then
                    Dim bInheritSubfolders As Boolean = False
                    Dim iInheritanceMode As Short = 0
                    Dim bExactPermission As Boolean = False
                    strReportType = ""
                    Dim sInclude As String = String.Empty
                    Call GetFolderPermReportLevelOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Power Search"), GObj_DataHandler.SingleSQLDbName("Power Search")), objSearchMenuSelection.ReportKey, bExactPermission, GObj_DataHandler.GetTableResName("Power Search"))

                    Call GetFolderOptionsForSharedFolder(ASACLInfo.ShareWrapper.Item(0).ShareName, _
                                                         IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Power Search"), GObj_DataHandler.SingleSQLDbName("Power Search")), _
                                                         objSearchMenuSelection.ReportKey, _
                                                         bInheritSubfolders, _
                                                         iInheritanceMode, _
                                                         GObj_DataHandler.GetTableResName("Power Search"))

                    sInclude = ASACLInfo.ShareWrapper.Item(0).ShareName & "|" & bInheritSubfolders & "|" & iInheritanceMode & "|" & bExactPermission

                    Call GetBuiltinReportStatus(sInclude, objSearchMenuSelection.SearchReportName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Power Search"), GObj_DataHandler.SingleSQLDbName("Power Search")), strReportType, GObj_DataHandler.GetTableResName("Power Search"), ReportDate)

                End If
            End If

            ' Only the value "C" shows Canceled; every other value, including empty, shows
            ' Success.
            If strReportType = "C" Then 'check if the cancel button was pressed
                MainForm.SetCancelled(True)
                _lblStatus.Text = "Status: Canceled"
            Else
                MainForm.SetCancelled(False)
                _lblStatus.Text = "Status: Success"
            End If


            ' If the status lookup left no date, the current time is stored. It is converted to a
            ' string in the current culture.
            If String.IsNullOrWhiteSpace(ReportDate) Then
                ReportDate = DateTime.Now
            End If

            _lblGenerated.Text = "Generated on: " + ReportDate
            LockWindowUpdate(0)
            ' Settings reset runs only for permission reports opened outside the search dialog.
            objShareFolderpermReports = Nothing 'reset the shfolderobject to nothing

            If BRSelectionInfoObject.IspermissionReport = True And BRSelectionInfoObject.IsSearchReport = False Then
                Call ResetPermissionreportScanprofileSettings(objSearchMenuSelection.ReportKey)
                Call ResetPermissionreportServerSettings(objSearchMenuSelection.ReportKey)
            End If

        Catch ex As Exception
            ' Err is filled from the caught exception, so its number and description are logged;
            ' the form is left showing whatever state it reached.
            WriteToLog(Err.Number, Err.Description, THIS_FILE_NAME, "CollectReport")
        End Try
    End Sub
    ''' <summary>
    ''' Dispatches by the clicked item's name. Refresh reruns collection; export, preview and email
    ''' hand the data to the report viewer or mailer.
    ''' </summary>
    Private Sub tbrTools_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles refreshex.Click, export.Click, preview.Click, print.Click, filter.Click, customize.Click, email.Click, favorites.Click, printplus.Click, exportplus.Click

        Dim objButton As ToolStripItem
        objButton = sender
        On Error GoTo MyErrorHandler
        Dim strData As System.Data.DataTable

        Select Case objButton.Name
            Case "refreshex"

                ' Clears the columns so the refill rebuilds the header, then runs a full
                ' collection again with refresh set.
                Me.Grd1.ColumnCount = 0
                Collect(True)
            Case "export"
                ' The unsaved placeholder name is matched case-insensitively and reported without
                ' its angle brackets.
                If String.Equals(objSearchMenuSelection.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase) Then
                    ReportHeaderName = "New search(unsaved)"
                Else
                    ReportHeaderName = objSearchMenuSelection.SearchReportName
                End If

                ' Export takes the DataTable route only when the report is both a permission
                ' report and a search report. Preview and email use it for any permission report.
                If Me.objSearchMenuSelection.IspermissionReport = True And Me.objSearchMenuSelection.IsSearchReport = True Then
                    ' Permission data is copied from the grid into a new DataTable as shown; other
                    ' reports rerun the stored query against the stored database.
                    strData = New DataTable 'save the data in a table and pass the table to the report viewer
                    SavePermissionDataInTableForReportViwer(Grd1, strData) 'Create table

                    ShowReportViewerForPermissionReports(Me, strData, ReportViewerShowTypeEnum.ShowExportDialog, Me.FieldDisplayName, , , ReportDate)
                Else
                    ShowReportViewerEX(Me, Me.ReportViewerSQLQuery, Me.ReportDBName, ReportViewerShowTypeEnum.ShowExportDialog, Me.FieldDisplayName, , , , ReportDate)
                End If

            Case "preview"
                ShowEvalMessageForPrint()
                If String.Equals(Me.objSearchMenuSelection.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase) Then
                    Me.ReportHeaderName = "New search(unsaved)"
                Else
                    Me.ReportHeaderName = Me.objSearchMenuSelection.SearchReportName
                End If

                If Me.BRSelectionInfoObject.IspermissionReport = True Then
                    strData = New DataTable 'save the data in a table and pass the table to the report viewer
                    SavePermissionDataInTableForReportViwer(Grd1, strData) 'Create table

                    ShowReportViewerForPermissionReports(Me, strData, ReportViewerShowTypeEnum.ShowReportViewWindow, Me.FieldDisplayName, , , ReportDate)
                Else
                    ShowReportViewerEX(Me, Me.ReportViewerSQLQuery, Me.ReportDBName, ReportViewerShowTypeEnum.ShowReportViewWindow, Me.FieldDisplayName, , , , ReportDate)
                End If


            Case "print"

            Case "filter"

            Case "customize"

            Case "email"
                If String.Equals(Me.objSearchMenuSelection.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase) Then
                    Me.ReportHeaderName = "New search(unsaved)"
                Else
                    Me.ReportHeaderName = Me.objSearchMenuSelection.SearchReportName
                End If

                If Me.BRSelectionInfoObject.IspermissionReport = True Then
                    strData = New DataTable 'save the data in a table and pass the table to the report viewer
                    SavePermissionDataInTableForReportViwer(Grd1, strData) 'Create table


                    EmailReportViewerDataEXForPermissionData(Me, strData, Me.FieldDisplayName, , , , True, ReportDate)
                Else
                    EmailReportViewerDataEX(Me, Me.ReportViewerSQLQuery, Me.ReportDBName, Me.FieldDisplayName, , , , , ReportDate)
                End If

        End Select
ExitHandler:
        Exit Sub
MyErrorHandler:
        ' Errors from any button are logged, and the handler exits without rethrowing.
        WriteToLog(Err.Number, Err.Description, "frmEvents", "tbrTools_ButtonClick")
        Resume ExitHandler
    End Sub


    ''' <summary>
    ''' Toggles only preview, export and email; refresh stays enabled whatever the result.
    ''' </summary>
    Private Sub EnableToolbarButtonsOnResultSet(ByVal status As Boolean)

        If status = False Then
            preview.Enabled = False
            export.Enabled = False
            email.Enabled = False
        Else
            preview.Enabled = True
            export.Enabled = True
            email.Enabled = True

        End If
    End Sub

    ''' <summary>
    ''' Called for every painted cell. It merges column 0 always, column 1 when the global sort flag
    ''' is on, and every column from index 1 on for search reports.
    ''' </summary>
    Private Sub Grd1_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles Grd1.CellPainting
        MergeSelectedRow(CType(sender, DataGridView), 0, e)
        If gblnSortColumn2 = True Then
            MergeSelectedRow(CType(sender, DataGridView), 1, e)
        End If

        If objSearchMenuSelection.IsSearchReport Then
            Dim rc As Integer
            For rc = 1 To Grd1.ColumnCount
                MergeSelectedRow(CType(sender, DataGridView), rc, e)
            Next
        End If

        ' The last column is reset on each paint to fill the remaining width, with a 200-pixel
        ' minimum.
        Me.Grd1.Columns((Me.Grd1.Columns.Count - 1)).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

        Me.Grd1.Columns((Me.Grd1.Columns.Count - 1)).MinimumWidth = 200

    End Sub

    ''' <summary>
    ''' Grid resizes refresh the cancelled flag in the same way form resizes do.
    ''' </summary>
    Private Sub Grd1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grd1.Resize
        frmSearchReports_Resize(Me, New System.EventArgs())
    End Sub
    ''' <summary>
    ''' Repaints the box and pumps pending messages whenever its text changes, so progress shows
    ''' while collection holds the UI thread.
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
    ''' A right click focuses the grid, prepares the main form's shared context menu for the grid,
    ''' and shows it at the cursor.
    ''' </summary>
    Private Sub Grd1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Grd1.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Grd1.Focus()
            Call SetMenuFor("Grid")
            Grd1.ContextMenuStrip = MainForm.mnuContectMenu

            Grd1.ContextMenuStrip.Show(Grd1, New Point(e.X, e.Y))
            Grd1.ContextMenuStrip.Close()
        End If
    End Sub

    ''' <summary>
    ''' Writes the grid into a fresh Access file, TempPermissionForPrint.ark, as table
    ''' tblPermissions, with a layout chosen by the numeric part of the report key. It returns True
    ''' once the rows are copied; it returns False for an unknown key or an error.
    ''' </summary>
    Public Function SavePermissionDataInMDBForReportViwer(ByVal objGrid As DataGridView) As Boolean
        Dim objAdoConnection As Object = Nothing
        Dim objAdoRs As Object = Nothing

        Dim ColHeaders As Object
        Dim strSqlExec, strHeader, strFileName As String
        Dim strReportKey As String
        Dim ReportCode As Integer
        Dim bln As Boolean

        strFileName = CurrentPath("TempPermissionForPrint.ark", True)

        bln = False
        Try
            ' An existing temp file is deleted first, because creating an ADOX catalog over an
            ' existing file fails.
            If Len(Dir(strFileName, FileAttribute.Normal)) Then
                Kill(strFileName)
            End If
            Dim i As Integer
            Dim j As Integer

            strHeader = GetHeaderFromGrdInForPermissionReports(objGrid, True)
            ColHeaders = strHeader.Split(",")

            strReportKey = Me.objSearchMenuSelection.ReportKey

            If strReportKey <> "" Then
                ' The code is the key without "Report"; for example, "Report222" gives 222. An
                ' empty key leaves 0, which reaches the Else branch, and a non-numeric remainder
                ' throws into the Catch.
                ReportCode = Replace(strReportKey, "Report", "")
            End If

            ' The column names in each layout must equal the grid header texts, because rows are
            ' written field by field using those headers.
            If ReportCode = 222 Then
                strSqlExec = "Create table [tblPermissions] ([User Name] Text(255), [Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf ReportCode = 211 Then
                strSqlExec = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User Name] TEXT(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf ReportCode = 223 Then
                strSqlExec = "Create table [tblPermissions] ([User name] Text(255), [Folder/File Path] Text(255), [Folder/File Name] Text(255), [Folder/File Type]  Text(35), [Owner] Text(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf ReportCode = 212 Then

                strSqlExec = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User Name] Text(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf ReportCode = 214 Then  'Shared Folder for user or group(Report >> User Reports)
                strSqlExec = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User/Group Name] TEXT(255), [Type (Inherited & Explicit)]memo,[Effective Permissions] memo)"
            ElseIf ReportCode = 224 Then 'Shared Folder for user or group(Report >> User Reports)
                strSqlExec = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User/Group Name] TEXT(255), [Type (Inherited & Explicit)]memo,[Effective Permissions] memo)"
            ElseIf ReportCode = 215 Then ' NTFS Folder for user or group(Report >> User Reports)
                strSqlExec = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User/Group Name] Text(255), [Type (Inherited & Explicit)] memo,[Effective Permissions] memo)"
            ElseIf ReportCode = 225 Then ' NTFS Folder for user or group(Report >> User Reports)
                strSqlExec = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User/Group Name] Text(255), [Type (Inherited & Explicit)] memo,[Effective Permissions] memo)"
            ElseIf ReportCode = 213 Then ' We are using the same table design even after ReportViewer changes
                strSqlExec = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User Name] TEXT(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255),[Type(Inherited & Explicit)] memo)"
            Else
                ' Exit Function still runs the Finally block, which returns False.
                Exit Function
            End If

            If CreateMDB(strFileName) Then
                objAdoConnection = CreateObject("ADODB.Connection")
                objAdoRs = CreateObject("ADODB.RecordSet")
                If OpenConnection(objAdoConnection, strFileName) Then
                    objAdoConnection.execute(strSqlExec, , mGlob.adExecuteNoRecords)
                    ' WHERE 1=2 matches no rows, so the recordset opens empty with just the table
                    ' schema, ready for AddNew.
                    If OpenRecordSet(objAdoRs, "SELECT * FROM [tblPermissions] WHERE 1=2", objAdoConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic) Then
                        For j = 0 To objGrid.RowCount - 1
                            Err.Clear()
                            objAdoRs.AddNew()
                            For i = 0 To objGrid.ColumnCount - 1
                                ' Each cell goes to the field named by its trimmed header, taken
                                ' in grid column order.
                                objAdoRs(Trim$(ColHeaders(i))) = objGrid.Rows(j).Cells(i).Value
                            Next i
                            objAdoRs.Update()
                            If Err.Number <> 0 Then
                                bln = False
                                WriteToLog(Err.Number, Err.Description, "frmBuiltinReport", "SaveInsightDataInMDBForReportViwer")
                                Exit For
                            End If
                        Next j

                        bln = True
                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "frmPowerSearchReport", "SavePermissionDataInMDBForReportViewer")
            bln = False
        Finally
            ' Runs on every exit path, including the early exit, closing what was opened and
            ' setting the return value.
            CloseConnection(objAdoConnection) 'close connection
            CloseRecordset(objAdoRs, True) 'close recordset
            SavePermissionDataInMDBForReportViwer = bln
        End Try
    End Function


    ''' <summary>
    ''' Joins the header texts with commas. bod False brackets each one, e.g. "[Owner],[Security]";
    ''' True leaves them bare, e.g. "Owner,Security". An empty grid returns Nothing. Header texts
    ''' must not contain commas, because callers split the result on commas.
    ''' </summary>
    Private Function GetHeaderFromGrdInForPermissionReports(ByRef objGrid As DataGridView, Optional ByVal bod As Boolean = False) As String
        Dim i As Short
        Dim strReturn As String = Nothing
        Dim strheader As String = Nothing
        'Find out header labels
        If objGrid.ColumnCount > 0 Then
            If Not bod Then
                strheader = strheader & "[" & objGrid.Columns(0).HeaderText & "]"
                For i = 1 To objGrid.ColumnCount - 1
                    strheader = strheader & "," & "[" & objGrid.Columns(i).HeaderText & "]"
                Next i
            Else
                strheader = strheader & objGrid.Columns(0).HeaderText
                For i = 1 To objGrid.ColumnCount - 1
                    strheader = strheader & "," & objGrid.Columns(i).HeaderText
                Next
            End If
        End If

        strReturn = strheader
        Return strReturn
    End Function

    ''' <summary>
    ''' Adds one text column per grid header to ResultTable, then copies every grid row into it cell
    ''' by cell. ResultTable must already exist and must not hold columns with these names, because
    ''' a duplicate name throws and the function returns False.
    ''' </summary>
    Public Function SavePermissionDataInTableForReportViwer(ByVal objGrid As DataGridView, ByRef ResultTable As DataTable) As Boolean

        Dim ColHeaders As Object
        Dim strHeader, strResult As String
        strResult = String.Empty

        SavePermissionDataInTableForReportViwer = False

        Try

            Dim i As Integer
            Dim j As Integer
            Dim oneColName As String
            Dim oneRow As DataRow


            strHeader = GetHeaderFromGrdInForPermissionReports(objGrid, True)
            ColHeaders = strHeader.Split(",")


            For Each oneColName In ColHeaders
                ResultTable.Columns.Add(oneColName)
            Next


            For j = 0 To objGrid.RowCount - 1
                Err.Clear()
                oneRow = ResultTable.NewRow()
                For i = 0 To objGrid.ColumnCount - 1
                    ' Cells are copied by position, which matches because the columns were added
                    ' in grid column order.
                    oneRow(i) = objGrid.Rows(j).Cells(i).Value
                Next i
                ResultTable.Rows.Add(oneRow)
                If Err.Number <> 0 Then
                    SavePermissionDataInTableForReportViwer = False
                    WriteToLog(Err.Number, Err.Description, "frmPowerSearchReport", "SaveInsightDataInTableForReportViwer")
                    Exit For
                End If
            Next j
            SavePermissionDataInTableForReportViwer = True

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "frmPowerSearchReports", "SavePermissionDataInTableForReportViewer")
            SavePermissionDataInTableForReportViwer = False
        End Try
    End Function

    ''' <summary>
    ''' Creates an empty Access database at strPath through ADOX with the Jet 4.0 provider. It
    ''' returns True on success; any error is logged and returns False.
    ''' </summary>
    Public Function CreateMDB(ByVal strPath As String) As Boolean
        On Error GoTo ErrorHandler
        CreateMDB = True
        Dim cat As Object
        cat = CreateObject("ADOX.Catalog")
        cat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strPath)

        cat = Nothing
        Exit Function
ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchReports", "CreateMDB")
        CreateMDB = False
    End Function
    Private Sub find_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles find.Click

        Call SearchData(txtFind.Text.Trim, Grd1)

    End Sub

    ''' <summary>
    ''' Returns the ReportStatus stored for the given window handle, or an empty string when there
    ''' is no row or no connection. MDB back ends read tblStatus in PowerSearch.dat; SQL back ends
    ''' read PowerSearchtblStatus in the machine-named database.
    ''' </summary>
    Public Sub GetPowerSearchDataCollectionStatus(ByRef windowhandle As String, ByRef strStatus As String)
        On Error GoTo HandleError
        Dim adoBuiltinDBReportstatus As Object = Nothing
        Dim rs As Object = Nothing
        Dim strSql As String
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            strStatus = "" 'reset status to blank

            ' The handle string matches the one CollectReport gave the analyser as
            ' CurrentWindowHandle.
            strSql = "Select [ReportStatus] from tblStatus where [CurrentWindowHandle]=" & Quotes(windowhandle)

            adoBuiltinDBReportstatus = CreateObject("ADODB.Connection")
            rs = CreateObject("ADODB.Recordset")

            If OpenConnection(adoBuiltinDBReportstatus, CurrentPath("PowerSearch.dat", True)) Then

                If OpenRecordSet(rs, strSql, adoBuiltinDBReportstatus, CursorType.adOpenForwardOnly, LockType.adLockBatchOptimistic) Then
                    If Not rs.Eof Then
                        strStatus = rs("ReportStatus").value
                    End If
                End If
                CloseRecordset(rs, True) 'close recordset
            End If
            CloseConnection(adoBuiltinDBReportstatus)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If OpenDBConnectionEx(adoBuiltinDBReportstatus, "NTFSSecurityManager-" & My.Computer.Name) Then
                strStatus = String.Empty
                strSql = "Select [ReportStatus] from [PowerSearchtblStatus] where [CurrentWindowHandle]=" & Quotes(windowhandle)
                If OpenRecordsetEx(adoBuiltinDBReportstatus, rs, strSql) Then
                    If Not rs.Eof Then
                        strStatus = rs("ReportStatus").value
                    End If
                End If
                CloseRecordsetEx(rs)
            End If
            CloseDBConnectionEx(adoBuiltinDBReportstatus)
        End If
' Reached on both the normal and the error path; it closes the MDB objects only if they are still
' set.
CleanUp:
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If Not adoBuiltinDBReportstatus Is Nothing Then
                CloseConnection(adoBuiltinDBReportstatus)
            End If
            If Not rs Is Nothing Then
                CloseRecordset(rs, True)
            End If
        End If

        Exit Sub
HandleError:
        WriteToLog(Err.Number, Err.Description, "modglob", "GetPowerSearchReportDataCollectionStatus")
        Resume CleanUp
    End Sub
    ''' <summary>
    ''' Shows a modal summary dialog built from both the search and the audit selections; errors are
    ''' only logged.
    ''' </summary>
    Private Sub cmdShowSummary_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cmdShowSummary.Click

        Dim objNewSearchSummary As SearchSettingsForm
        objNewSearchSummary = New SearchSettingsForm()
        Try
            objNewSearchSummary.LoadNewSearchSummary(objSearchMenuSelection, objAuditMenuSelection)
            objNewSearchSummary.ShowDialog()
            objNewSearchSummary = Nothing


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchReports", "cmdShowSummary_Click")
        End Try


    End Sub

End Class
End Namespace
