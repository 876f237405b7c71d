' Shows power-search, permission and manager reports for one saved or new search in a grid, and
' passes that grid's data to report viewer, export and email helpers. A caller first sets
' BRSelectionInfoObject. Collect then builds a new ProgressDialogController with this form as its
' data collector and shows it. Prepare and ManagerRepost each run one collection pass with that
' dialog's title and cancel button set, passing on the refresh flag that Collect stored.
' CollectReport and CollectManagerReport fill Grd1 from either an MDB file or a SQL database, and
' they record the query, database name and header that the toolbar actions reuse later. The
' cancelled or success status is read from a status table whose rows are keyed by this form's
' window handle.
Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
Public Class frmManagerReports

#Region "Constant for help index"
    ''' <summary>
    ''' Constant to store the form name
    ''' </summary>
    Const STR_FormName = "NTFSMANAGER-Main-frmPowerSearchReports"
#End Region

#Region "Variables to store report name"
    ''' <summary>
    ''' Variable to store the report header name
    ''' </summary>
    Dim strReportHeaderName As String
    ''' <summary>
    ''' Variable to store report query
    ''' </summary>
    Dim strReportViewerSQLQuery As String
    ''' <summary>
    ''' Variable to store the report database name
    ''' </summary>
    Dim strReportDBName As String
    ''' <summary>
    ''' Variable to store the field display name
    ''' </summary>
    Dim strFieldDisplayName As String
#End Region

#Region "Variables for storing Search Info"
    ''' <summary>
    ''' Variables for storing Search Info
    ''' </summary>
    Dim objSelectioninfo As BuiltinReportSelectionInfo
    ''' <summary>
    ''' Replaced with a new controller on each Collect call. Prepare and ManagerRepost use whichever
    ''' controller was created last.
    ''' </summary>
    Private WithEvents objProcessingDlg As ReportScheduling.ProgressDialogController
    ''' <summary>
    ''' Carries the refresh request from Collect into Prepare or ManagerRepost. Those run later,
    ''' after the dialog is shown, so the flag cannot be passed directly.
    ''' </summary>
    Dim _blnIsReferesh As Boolean = False
#End Region

#Region "String object for keeping report date"
    '''<summary>
    ''' String object for Keeping Report date variable ''
    ''' </summary>
    Dim _Date As String = String.Empty
#End Region

#Region "Properties"
    ''' <summary>
    ''' Passed to GetBuiltinReportStatus as an argument and then shown as the generation date, so
    ''' the value is whatever that call leaves behind.
    ''' </summary>
    Public Property ReportDate() As String
        Get
            Return _Date
        End Get
        Set(value As String)
            _Date = value
        End Set
    End Property
    ''' <summary>
    ''' Written by Collect and read by Prepare and ManagerRepost.
    ''' </summary>
    Public Property isReferesh() As Boolean
        Get
            Return _blnIsReferesh
        End Get
        Set(ByVal value As Boolean)
            _blnIsReferesh = value
        End Set
    End Property
    ''' <summary>
    ''' The selection that drives every collection pass: the report key, shared folders, domain,
    ''' server and group lists, and the report flags.
    ''' </summary>
    Public Property BRSelectionInfoObject() As BuiltinReportSelectionInfo
        Get
            Return objSelectioninfo
        End Get
        Set(ByVal value As BuiltinReportSelectionInfo)
            objSelectioninfo = value
        End Set
    End Property

    ''' <summary>
    ''' Header name handed to the report viewer, export and email helpers.
    ''' </summary>
    Public Property ReportHeaderName() As String
        Get
            Return strReportHeaderName
        End Get
        Set(ByVal value As String)
            strReportHeaderName = value
        End Set
    End Property
    ''' <summary>
    ''' The last fill query. In CollectReport's folder loop it ends up holding the query for the
    ''' last non-blank folder.
    ''' </summary>
    Public Property ReportViewerSQLQuery() As String
        Get
            Return strReportViewerSQLQuery
        End Get
        Set(ByVal value As String)
            strReportViewerSQLQuery = value
        End Set
    End Property
    ''' <summary>
    ''' Database the stored query belongs to. It is chosen from the same back-end test as the fill
    ''' call.
    ''' </summary>
    Public Property ReportDBName() As String
        Get
            Return strReportDBName
        End Get
        Set(ByVal value As String)
            strReportDBName = value
        End Set
    End Property
    ''' <summary>
    ''' Grid header string that the viewer calls use for field display.
    ''' </summary>
    Public Property FieldDisplayName() As String
        Get
            Return strFieldDisplayName
        End Get
        Set(ByVal value As String)
            strFieldDisplayName = value
        End Set
    End Property
#End Region

#Region "frmBuiltinReport_Activated"

    ''' <summary>
    ''' Runs on every activation, so the shared DomainTreeHelpers routines act on this form whenever
    ''' it gets focus.
    ''' </summary>
    Private Sub frmBuiltinReports_Activated(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        '=========================================================================='
        'Procedure Name      : frmBuiltinReports_Activated
        'Parameters          : ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
        'Returns             : NA
        'Description         : Invokes on Built in Report form activate event
        '=========================================================================='
        DomainTreeHelpers.SetDataHandler(Me, "Power Search")
    End Sub

#End Region

#Region "frmBuiltinReport_FormClosed"

    ''' <summary>
    ''' Releases the shared helper state and clears the global StopMerge flag when the form closes.
    ''' </summary>
    Private Sub frmBuiltinReports_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        '=========================================================================='
        'Procedure Name      : frmBuiltinReports_FormClosed
        'Parameters          : Byval eventSender As System.Object
        '                    : Byval eventArgs As System.Windows.Forms.FormClosedEventArgs
        'Returns             : NA
        'Description         : Invokes on Built in Report form Closing event
        '=========================================================================='
        DomainTreeHelpers.FormUnLoad()
        mGlob.StopMerge = False
    End Sub

#End Region

#Region "form_KeyDown"

    Private Sub frmBuiltinReport_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        '=========================================================================='
        'Procedure Name      : frmBuiltinReport_KeyDown
        'Parameters          : ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs
        'Returns             : NA
        'Description         : Invokes on Built in Report form keydown event
        '=========================================================================='
        Dim KeyCode As Short = eventArgs.KeyCode
        ' The integer division moves the modifier bits of KeyData down into the low bits.
        ' Keys.Shift is &H10000, Control is &H20000 and Alt is &H40000, so Ctrl+Enter gives 2 and
        ' Shift+Enter gives 1.
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        ' Enter starts a search only while the find box has focus. It makes the same call as the
        ' find button, with surrounding spaces trimmed.
        If (KeyCode = System.Windows.Forms.Keys.Return) And txtFind.Focused Then
            DomainTreeHelpers.SearchData(txtFind.Text.Trim, Grd1)
        End If

    End Sub

#End Region

#Region "form_Leave"
    Private Sub frmBuiltinReports_Leave(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Leave
    End Sub
#End Region

#Region "form_Load"

    ''' <summary>
    ''' Needs objSelectioninfo to be set already and the form to have a parent, because the size is
    ''' worked out from Me.Parent.DisplayRectangle.
    ''' </summary>
    Private Sub frmBuiltinReports_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        '=========================================================================='
        'Procedure Name      : frmBuiltinReports_Load
        'Parameters          : ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
        'Returns             : NA
        'Description         : Invokes on Built in Report form load event
        '=========================================================================='

        DomainTreeHelpers.InitializeDataGridView(Grd1, True)
        Text = "Power Search Reports - " & objSelectioninfo.SearchReportName
        DomainTreeHelpers.SetToolBarButtonsImage(tbrTools, My.Forms.MainForm.img16by16)
        ReportNameTextBox.Text = objSelectioninfo.SearchReportName
        StatusPanel.Visible = False
        Grd1.ColumnCount = 0
        ' Adds this window to the shared open-window count.
        mGlob.GI_ActiveWindows += 1
        ' Calls the resize handler directly, so the main form's cancelled indicator matches this
        ' window's status row before the first paint.
        Call form_Resize(Me, New System.EventArgs())
        ' When the action-pane timer is running, the width also gains the action pane minus the
        ' splitter and 3 pixels. For a parent 1200 wide with a 250 pane and a 4 splitter: 1200 -
        ' 200 + 250 - 4 - 3 = 1243.
        If My.Forms.MainForm.tmrAction.Enabled = True Then
            Me.Width = Me.Parent.DisplayRectangle.Width - (Me.Parent.DisplayRectangle.Width / 6) + My.Forms.MainForm.fraActionPane.Width - My.Forms.MainForm.Splitter1.Width - 3
        Else
            ' The division gives a Double, which is rounded when Width takes it. For a parent 1000
            ' wide: 1000 - 166.67 = 833.33, giving 833.
            Me.Width = Me.Parent.DisplayRectangle.Width - (Me.Parent.DisplayRectangle.Width / 6)
        End If
        ' Uses two thirds of the parent's height. For a parent 900 high: 900 - 300 = 600.
        Me.Height = Me.Parent.DisplayRectangle.Height - (Me.Parent.DisplayRectangle.Height / 3)
    End Sub

#End Region

#Region "form_Resize"

    ''' <summary>
    ''' Runs on every resize, including the one that Load and Grd1's resize trigger. In Normal or
    ''' Maximized state the status row is looked up again; when the form is minimized, the cancelled
    ''' indicator is simply cleared.
    ''' </summary>
    Private Sub form_Resize(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize
        '=========================================================================='
        'Procedure Name      : form_Resize
        'Parameters          : ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
        'Returns             : NA
        'Description         : Invokes on Built in Report form resize event
        '=========================================================================='
        Dim strReportStatus As String
        If Me.WindowState = FormWindowState.Maximized Or Me.WindowState = System.Windows.Forms.FormWindowState.Normal Then
            strReportStatus = String.Empty
            ' Me.Handle.ToString is the same key that CollectReport gives
            ' objReports.CurrentWindowHandle, so the lookup finds the row written for this form's
            ' collection.
            Call GetPowerSearchDataCollectionStatus(Me.Handle.ToString, strReportStatus)
            ' Only the status "C" counts as cancelled. An empty status, meaning no row was found,
            ' clears the indicator.
            If strReportStatus = "C" Then    ' CANCELLED
                My.Forms.MainForm.SetCancelled(True)
            Else
                My.Forms.MainForm.SetCancelled(False)
            End If
        Else
            My.Forms.MainForm.SetCancelled(False)
        End If
    End Sub

#End Region

#Region "Plesae wait control handling"
    ''' <summary>
    ''' Turning the panel on sets its title text from the current search name.
    ''' </summary>
    Private Sub ShowProcessingMessage(ByVal blnVisible As Boolean)
        '=========================================================================='
        'Procedure Name      : ShowProcessingMessage
        'Parameters          : ByVal blnVisible As Boolean
        'Returns             : Nothing
        'Description         : Processing message (Please wait.....) visible/invisible
        '=========================================================================='
        If blnVisible Then
            StatusPanel.Visible = True
            txtStatusTitle.Text = "Generating search report '" & objSelectioninfo.SearchReportName & "'." & vbCrLf & "This may take several minutes to complete. Please wait..."
            StatusPanel.BringToFront()
            ' The panel is placed over the grid, in the grid's own position, while data is
            ' collected.
            StatusPanel.Location = Grd1.Location
            txtStatus.Text = ""
            txtCurrentlyProcessedFolderName.Text = ""
            FraDescription.Visible = False
            ' VirtualMode is switched off before FillDGrid or FillDGridSQL writes rows into the
            ' grid.
            Grd1.VirtualMode = False
            Refresh()
            StatusPanel.BringToFront()

            ' Clears the main form's cancelled state only while its warning label is showing.
            If My.Forms.MainForm.WarnLabel.Visible Then
                My.Forms.MainForm.SetCancelled(False)
            End If
        Else
            StatusPanel.Visible = False
            StatusPanel.SendToBack()
        End If
    End Sub
#End Region

#Region "Collect , CollectReport metods"
    ''' <summary>
    ''' The progress dialog has no progress bar but does have a cancel button. It closes only after
    ''' CollectManagerReport returns.
    ''' </summary>
    Public Sub ManagerRepost()
        ' Display processing message dialog with cancel button enabled
        Call objProcessingDlg.ShowProgressBar(False)
        Call objProcessingDlg.ShowCancelButton(True)
        Call objProcessingDlg.SetTitle("Collecting data...")
        Dim strReportKey As String = String.Empty
        strReportKey = objSelectioninfo.ReportKey

        ' start filling data grid 
        Call CollectManagerReport(isReferesh)
        ' Close processing dialog
        Call objProcessingDlg.CloseDialog()
        Grd1.Refresh()

    End Sub
    ''' <summary>
    ''' Runs the PermissionAnalyser grant report over the selected shared folders. It then fills the
    ''' grid once for each folder entry that is not blank, using fixed header names instead of a
    ''' header read from the analyser.
    ''' </summary>
    Public Sub CollectManagerReport(Optional ByVal blnRefresh As Boolean = False)
        Dim strQuery As String

        Dim strReportStatus As String = String.Empty
        Dim objAnalyser As New NTFSManagerAnalyser.PermissionAnalyser
        Dim strQueryPath As String = String.Empty
        Dim strDBName As String = String.Empty
        Dim blnIsFirstReport As Boolean
        Dim lCount As Integer
        ' SQL only: selects the "PermissionManager" timestamp table. CollectReport uses
        ' "PowerSearch" for the same setting.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            GObj_DataHandler.Gstr_TableTimeStamp = "PermissionManager"
        End If
        objAnalyser.SelectedShare = objSelectioninfo.SharedFolderList
        objAnalyser.GrantReport()
        txtCurrentlyProcessedFolderName.Visible = False
        txtStatus.Text = "Loading data..."
        ' Window updates are locked with this form's handle here and released by passing 0 at the
        ' end of the method. Any new way out of the method between these two points would need the
        ' same release.
        Call mGlob.LockWindowUpdate(Me.Handle.ToInt32)
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' An MDB back end reads from PowerSearch.dat under the current path. A SQL back end
            ' uses a database name built from the machine name.
            strQueryPath = mGlob.CurrentPath("PowerSearch.dat", True)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            strQueryPath = "NTFSSecurityManager-" & My.Computer.Name
        End If
        ' UBound needs SharedFolderList to hold at least one element. blnIsFirstReport is True
        ' only at index 0, so if entry 0 is blank, no fill call receives True.
        For lCount = 0 To UBound(objSelectioninfo.SharedFolderList)
            blnIsFirstReport = (lCount = 0)
            If Not ISEmpty(Trim(objSelectioninfo.SharedFolderList(lCount))) Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    FillDGrid(Grd1, strQuery, strQueryPath, "ChildnodReport", False, blnIsFirstReport)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    FillDGridSQL(Grd1, strQuery, strQueryPath, "ChildNodeReport", False, blnIsFirstReport)
                End If
                ' These are overwritten on every non-blank folder, so after the loop they describe
                ' the last one.
                ReportViewerSQLQuery = strQuery
                ReportDBName = strQueryPath
                ReportHeaderName = objSelectioninfo.ReportName
            End If
        Next
        Call mGlob.LockWindowUpdate(0)
    End Sub
    ''' <summary>
    ''' Same dialog setup as ManagerRepost, but it runs CollectReport, and the grid is repainted
    ''' after the dialog closes.
    ''' </summary>
    Public Sub Prepare()
        ' Display processing message dialog with cancel button enabled
        Call objProcessingDlg.ShowProgressBar(False)
        Call objProcessingDlg.ShowCancelButton(True)
        Call objProcessingDlg.SetTitle("Collecting data...")
        Dim strReportKey As String = String.Empty
        strReportKey = objSelectioninfo.ReportKey


        ' start filling data grid 
        Call CollectReport(isReferesh)
        ' Close processing dialog
        Call objProcessingDlg.CloseDialog()


        Grd1.Refresh()

    End Sub
    ''' <summary>
    ''' Entry point for a collection. It stores the refresh flag for Prepare or ManagerRepost, then
    ''' builds a new progress dialog and controller and shows it with this form as the data
    ''' collector.
    ''' </summary>
    Public Sub Collect(Optional ByVal blnRefresh As Boolean = False)
        isReferesh = blnRefresh

        ' The dialog form is typed as Object and handed to the controller, which works with it
        ' from then on.
        Dim objProgressDialog As Object = New ProgressDialogForm
        objProcessingDlg = New ReportScheduling.ProgressDialogController
        ' create progress dialog info
        objProcessingDlg.ProgressDialog = objProgressDialog
        objProcessingDlg.DataCollectorObject = Me

        ' Show progress dialog
        Call objProcessingDlg.ShowDialog()
    End Sub

    ''' <summary>
    ''' Method collects data and displays result to
    ''' data grid control
    ''' </summary>
    Public Sub CollectReport(Optional ByVal blnRefresh As Boolean = False)

        Dim strQuery As String

        Dim strReportStatus As String = String.Empty
        ' CollectReport takes one of two paths. Reports that are both permission and search
        ' reports are collected per shared folder, with progress shown through the dialog's
        ' indicator windows. All other reports are collected by domain, server and group lists in
        ' a single fill.
        Dim objReports As New NTFSManagerAnalyser.Reports
        Dim strQueryPath As String = String.Empty
        Dim strDBName As String = String.Empty
        Dim blnIsFirstReport As Boolean
        Dim lCount As Integer
        Dim strReportGen As String
        ' SQL only: selects the "PowerSearch" timestamp table before the collection runs.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            GObj_DataHandler.Gstr_TableTimeStamp = "PowerSearch"
        End If
        objReports.GObj_DataHandler = GObj_DataHandler
        ' The tab name is "Reports-" followed by the report key; for example, key "Report255"
        ' gives "Reports-Report255".
        GObj_DataHandler.GStr_Tab = "Reports" & "-" & objSelectioninfo.ReportKey

        ' The status panel is shown before the long collection so the grid area is covered while
        ' it runs.
        ShowProcessingMessage(True)
        ' Both flags must be True to take the per-folder path. Every other combination goes to the
        ' domain/server path.
        If objSelectioninfo.IspermissionReport And objSelectioninfo.IsSearchReport Then
            ' objReports receives the dialog's window handles so it can write the report name and
            ' the current item into the dialog, and read cancel requests from the hidden text box.
            objReports.PermissionsReportStatusWindowHandle = objProcessingDlg.GetReportNameIndicatorHWND()
            objReports.PermissionsReportFolderNameWindowHandle = objProcessingDlg.GetReportItemIndicatorHWND()
            objReports.PermissionsReportCancelWindowHandle = objProcessingDlg.GetHiddenTextBoxHWND()
            ' Recorded with the collection so GetPowerSearchDataCollectionStatus can later find
            ' this form's status row by the same handle text.
            objReports.CurrentWindowHandle = Me.Handle.ToString
            txtStatus.Visible = True
            txtStatus.Refresh()
            txtCurrentlyProcessedFolderName.Visible = True
            txtCurrentlyProcessedFolderName.Refresh()

            objProcessingDlg.GetReportNameIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl().Refresh()

            ' txtStatus was made visible a few lines above, so this assignment takes place on this
            ' path.
            If txtStatus.Visible = True Then objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl()

            strReportGen = String.Empty
            strReportGen = objSelectioninfo.ReportKey

            If Not objSelectioninfo.IsSearchReport And String.Equals(strReportGen, "Report214") Then
                objReports.ConnectionMGRObject = NTFSManagerCommon.gobjConnectionMGR
                If txtStatus.Visible = True Then
                    objReports.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl()
                    objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl()
                End If
                If txtCurrentlyProcessedFolderName.Visible = True Then
                    objReports.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl()
                End If

            ElseIf Not objSelectioninfo.IsSearchReport And String.Equals(strReportGen, "Report215") Or String.Equals(strReportGen, "Report225") Then
                objReports.ConnectionMGRObject = NTFSManagerCommon.gobjConnectionMGR
                If txtStatus.Visible = True Then
                    objReports.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl()
                    objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl()
                End If
                If txtCurrentlyProcessedFolderName.Visible = True Then
                    objReports.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl()
                End If


            ElseIf objSelectioninfo.IsSearchReport And String.Equals(strReportGen, "Report255") Then
                objReports.ConnectionMGRObject = NTFSManagerCommon.gobjConnectionMGR
                objReports.SelectedAceTypes = objSelectioninfo.SelectedAceTypes
                objReports.BasicPermissions = objSelectioninfo.BasicPermissions
                objReports.AdvancedPermissions = objSelectioninfo.AdvancedPermissions
                objReports.CommonPermissions = objSelectioninfo.CommonPermissions
                objReports.ReportName = objSelectioninfo.SearchReportName
                objReports.IncludeFiles = objSelectioninfo.IncludeFiles
                objReports.ExactPermissions = objSelectioninfo.ExactPermissions
                objReports.InheritanceMode = objSelectioninfo.InheritanceMode

                If txtStatus.Visible = True Then
                    objReports.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl()
                    objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl()
                End If
                If txtCurrentlyProcessedFolderName.Visible = True Then
                    objReports.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl()
                End If
            End If


            ' The argument slots match the domain/server calls below: report key, a window handle,
            ' the refresh flag, then the domain, server and group slots. This path passes Nothing
            ' for all three of those and supplies the shared folder list, strDBName and the search
            ' flag instead.
            objReports.Collect(objSelectioninfo.ReportKey, objProcessingDlg.GetCancelDialogHWND, blnRefresh, Nothing, Nothing, Nothing, objSelectioninfo.SharedFolderList, strDBName, Nothing, objSelectioninfo.IsSearchReport)
            txtCurrentlyProcessedFolderName.Visible = False
            txtStatus.Text = "Loading data..."
            ' Painting stays locked from here until LockWindowUpdate(0) near the end of the
            ' method, so the fills below happen off screen.
            Call mGlob.LockWindowUpdate(Me.Handle.ToInt32)

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                strQueryPath = mGlob.CurrentPath("PowerSearch.dat", True)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strQueryPath = "NTFSSecurityManager-" & My.Computer.Name
            End If
            ' Same loop rules as in CollectManagerReport: the list must not be empty, and only
            ' index 0 is treated as the first report.
            For lCount = 0 To UBound(objSelectioninfo.SharedFolderList)
                blnIsFirstReport = (lCount = 0)
                If Not ISEmpty(Trim(objSelectioninfo.SharedFolderList(lCount))) Then
                    ' The folder must be set before Query is read, because the query used for the
                    ' fill is taken right after this call for that folder.
                    objReports.PutUNCFolderPathName(objSelectioninfo.SharedFolderList(lCount))
                    strQuery = objReports.Query
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        ' GetGridHeader supplies the column header string for this fill. The last
                        ' argument tells the fill whether this is the first folder.
                        FillDGrid(Grd1, strQuery, strQueryPath, objReports.GetGridHeader, False, blnIsFirstReport)
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        FillDGridSQL(Grd1, strQuery, strQueryPath, objReports.GetGridHeader, False, blnIsFirstReport)
                    End If
                    ReportViewerSQLQuery = strQuery
                    ReportDBName = strQueryPath
                    ReportHeaderName = objSelectioninfo.ReportName
                End If
            Next
            txtStatus.Visible = False
            txtCurrentlyProcessedFolderName.Visible = False
        Else
            ' Domain/server path. Painting is locked before Collect, and the enumeration mode
            ' comes from the connection manager.
            Call mGlob.LockWindowUpdate(Me.Handle.ToInt32)
            objReports.EnumMode = ADConnectionManager.EnumerationMode

            ' Chooses which lists to pass. With DomainCounter 2 and ServerCounter 0, only the
            ' domain list is passed. If both counters are 0, no Collect call is made and the fill
            ' below runs with objReports.Query as it stands.
            If objSelectioninfo.ServerCounter > 0 And objSelectioninfo.DomainCounter > 0 Then
                ' When GroupsRequired is set, GroupsList goes into the sixth argument; otherwise
                ' Nothing goes there.
                If Not objSelectioninfo.GroupsRequired Then
                    Call objReports.Collect(objSelectioninfo.ReportKey, Me.Handle.ToInt32, blnRefresh, objSelectioninfo.DomainList, objSelectioninfo.ServerList, Nothing, Nothing, Nothing, Nothing, False)
                Else
                    Call objReports.Collect(objSelectioninfo.ReportKey, Me.Handle.ToInt32, blnRefresh, objSelectioninfo.DomainList, objSelectioninfo.ServerList, objSelectioninfo.GroupsList, Nothing, Nothing, Nothing, False)
                End If
            ElseIf objSelectioninfo.DomainCounter > 0 Then
                If Not objSelectioninfo.GroupsRequired Then
                    Call objReports.Collect(objSelectioninfo.ReportKey, Me.Handle.ToInt32, blnRefresh, objSelectioninfo.DomainList, Nothing, Nothing, Nothing, Nothing, Nothing, False)
                Else
                    Call objReports.Collect(objSelectioninfo.ReportKey, Me.Handle.ToInt32, blnRefresh, objSelectioninfo.DomainList, Nothing, objSelectioninfo.GroupsList, Nothing, Nothing, Nothing, False)
                End If

            ElseIf objSelectioninfo.ServerCounter > 0 Then
                If Not objSelectioninfo.GroupsRequired Then
                    Call objReports.Collect(objSelectioninfo.ReportKey, Me.Handle.ToInt32, blnRefresh, Nothing, objSelectioninfo.ServerList, Nothing, Nothing, Nothing, Nothing, False)
                Else
                    Call objReports.Collect(objSelectioninfo.ReportKey, Me.Handle.ToInt32, blnRefresh, Nothing, objSelectioninfo.ServerList, objSelectioninfo.GroupsList, Nothing, Nothing, Nothing, False)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' Passes gblnSortColumn2, the same global that decides in Grd1_CellPainting
                ' whether column 1 is merged. True marks this single fill as the first report.
                FillDGrid(Grd1, objReports.Query, GObj_DataHandler.DbName("Reports"), objReports.GetGridHeader, gblnSortColumn2, True)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                FillDGridSQL(Grd1, objReports.Query, GObj_DataHandler.SingleSQLDbName("Reports"), objReports.GetGridHeader, gblnSortColumn2, True)
            End If
            ReportViewerSQLQuery = objReports.Query
            ' IIf evaluates both DbName and SingleSQLDbName before choosing one, so both lookups
            ' run whichever back end is in use.
            ReportDBName = IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Reports"), GObj_DataHandler.SingleSQLDbName("Reports"))
            ReportHeaderName = objSelectioninfo.ReportName
            FieldDisplayName = objReports.GetGridHeader
        End If
        If Grd1.RowCount >= 1 Then
            My.Forms.MainForm.SetDataAvailable(False)
        End If
        ' With rows, the grid is shown and preview, export and email are enabled. Without rows,
        ' the description frame takes the grid's place and those three buttons are disabled.
        If Grd1.RowCount >= 1 Then
            Grd1.Visible = True
            FraDescription.Visible = False
            StatusPanel.Visible = False
            Call ToggleToolbuttons(True)
        Else
            Grd1.Visible = False
            FraDescription.Visible = True
            StatusPanel.Visible = False
            FraDescription.Location = Grd1.Location
            Call ToggleToolbuttons(False)
        End If


        ' Reads SharedFolderList(0), so this also needs a non-empty list. Status is looked up only
        ' when the first folder is not blank; otherwise strReportStatus stays empty and the report
        ' shows as a success.
        If Not ISEmpty(Trim(objSelectioninfo.SharedFolderList(0))) Then
            Dim bln_IncludeOnlyUsersWithExplicitPermissions As Boolean = False
            Dim int_InheritanceMode As Int16 = 0
            Dim bln_GroupsRequired As Boolean = False
            Dim strReportInfo As String = ""
            Dim strReportDate As String = ""
            ' The three local option values are passed to the next two calls, and whatever values
            ' they hold afterwards are built into the status key.
            Call GetFolderPermReportLevelOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Power Search"), GObj_DataHandler.SingleSQLDbName("Power Search")), objSelectioninfo.ReportKey, bln_GroupsRequired, GObj_DataHandler.GetTableResName("Power Search"))
            Call GetFolderOptionsForSharedFolder(objSelectioninfo.SharedFolderList(0), IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Power Search"), GObj_DataHandler.SingleSQLDbName("Power Search")), objSelectioninfo.ReportKey, bln_IncludeOnlyUsersWithExplicitPermissions, int_InheritanceMode, GObj_DataHandler.GetTableResName("Power Search"))
            ' The status key joins four values with "|"; a Boolean concatenates as True or False.
            ' For example, a folder "\\srv\share" with the explicit-only option off, mode 0 and
            ' groups required gives "\\srv\share|False|0|True".
            strReportInfo = objSelectioninfo.SharedFolderList(0) & "|" & bln_IncludeOnlyUsersWithExplicitPermissions & "|" & int_InheritanceMode & "|" & bln_GroupsRequired
            ' Looks up the saved status and the generation date for this key and search name in
            ' the Power Search table.
            Call GetBuiltinReportStatus(strReportInfo, objSelectioninfo.SearchReportName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Power Search"), GObj_DataHandler.SingleSQLDbName("Power Search")), strReportStatus, GObj_DataHandler.GetTableResName("Power Search"), ReportDate)
        End If

        ' "C" marks a cancelled collection. Any other value, including an empty one, is reported
        ' as a success.
        If strReportStatus = "C" Then       ' CANCELLED
            My.Forms.MainForm.SetCancelled(True)
            StatusLabel.Text = "Status: Canceled"
        Else
            My.Forms.MainForm.SetCancelled(False)
            StatusLabel.Text = "Status: Success"
        End If

        GeneratedLabel.Text = "Generated on: " & ReportDate
        ' Releases the lock taken on either path.
        Call mGlob.LockWindowUpdate(0)
        objReports = Nothing
        ' Only permission reports that are not search reports reset their scan profile and server
        ' settings for this key after collecting.
        If objSelectioninfo.IspermissionReport And Not objSelectioninfo.IsSearchReport Then
            Call ResetPermissionreportScanprofileSettings(objSelectioninfo.ReportKey)
            Call ResetPermissionreportServerSettings(objSelectioninfo.ReportKey)
        End If
    End Sub

#End Region

#Region "tbrTools_ButtonClick"

    ''' <summary>
    ''' One handler serves ten toolbar items and dispatches on the item's Name. Any runtime error is
    ''' logged under "frmEvents" and the handler returns without rethrowing.
    ''' </summary>
    Private Sub tbrTools_ButtonClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles refreshex.Click, preview.Click, print.Click, export.Click, filter.Click, customize.Click, exportplus.Click, printplus.Click, favorites.Click, email.Click
        '=========================================================================='
        'Procedure Name      : tbrTools_ButtonClick
        'Parameters          : ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
        'Returns             : NA
        'Description         : Invokes on Built in Report tool bar button click events
        '=========================================================================='

        Dim Button As System.Windows.Forms.ToolStripItem = eventSender
        Dim objTemp As Object
        On Error GoTo MYERR

        Select Case Button.Name

            Case "refreshex"
                ' Clearing the columns first lets the next fill rebuild the grid layout.
                ' Collect(True) then opens a new progress dialog and collects again.
                Grd1.ColumnCount = 0
                Collect(True)

            Case "export"
                ' The unsaved-search placeholder is turned into a header without angle brackets.
                ' Any other search name is used as it is.
                If String.Equals(objSelectioninfo.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase) Then
                    ReportHeaderName = "New search(unsaved)"
                Else
                    ReportHeaderName = objSelectioninfo.SearchReportName
                End If
                ' Export copies the grid into a DataTable only when the report is both a
                ' permission and a search report. Preview and email do this for any permission
                ' report.
                If (objSelectioninfo.IspermissionReport And objSelectioninfo.IsSearchReport) Then
                    Dim ResultTable As New DataTable()
                    Call SavePermissionDataInTableForReportViwer(Grd1, ResultTable)
                    Call DomainTreeHelpers.ShowReportViewerForPermissionReports(Me, ResultTable, ReportViewerShowTypeEnum.ShowExportDialog, strFieldDisplayName, "Nothing", "Nothing", ReportDate)
                Else
                    ' Report types not matched above are exported by running the stored query
                    ' against the stored database name.
                    Call DomainTreeHelpers.ShowReportViewerEX(Me, strReportViewerSQLQuery, strReportDBName, ReportViewerShowTypeEnum.ShowExportDialog, strFieldDisplayName, "Nothing", "Nothing", False, ReportDate)
                End If

            Case "preview"
                ' Shows the evaluation notice before the preview opens.
                DomainTreeHelpers.ShowEvalMessageForPrint()
                If String.Equals(objSelectioninfo.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase) Then
                    ReportHeaderName = "New search(unsaved)"
                Else
                    ReportHeaderName = objSelectioninfo.SearchReportName
                End If
                If objSelectioninfo.IspermissionReport Then
                    Dim ResultTable1 As New DataTable()
                    Call SavePermissionDataInTableForReportViwer(Grd1, ResultTable1)
                    Call DomainTreeHelpers.ShowReportViewerForPermissionReports(Me, ResultTable1, ReportViewerShowTypeEnum.ShowReportViewWindow, strFieldDisplayName, "Nothing", "Nothing", ReportDate)
                Else
                    Call DomainTreeHelpers.ShowReportViewerEX(Me, strReportViewerSQLQuery, strReportDBName, ReportViewerShowTypeEnum.ShowReportViewWindow, strFieldDisplayName, "Nothing", "Nothing", False, ReportDate)
                End If

            ' Print, filter and customize reach the Select but take no action here.
            Case "print"

            Case "filter"

            Case "customize"

            Case "email"
                If String.Equals(objSelectioninfo.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase) Then
                    ReportHeaderName = "New search(unsaved)"
                Else
                    ReportHeaderName = objSelectioninfo.SearchReportName
                End If
                If objSelectioninfo.IspermissionReport Then
                    Dim ResultTable2 As New DataTable()
                    Call SavePermissionDataInTableForReportViwer(Grd1, ResultTable2)
                    Call DomainTreeHelpers.EmailReportViewerDataEXForPermissionData(Me, ResultTable2, strFieldDisplayName, "Nothing", "Nothing", False, True, ReportDate)
                Else
                    ' Email for report types not matched above runs the stored query against
                    ' ReportDBName, the same value as strReportDBName.
                    Call DomainTreeHelpers.EmailReportViewerDataEX(Me, strReportViewerSQLQuery, ReportDBName, strFieldDisplayName, "Nothing", "Nothing", False, False, ReportDate)
                End If

        End Select
MYEXIT:
        objTemp = Nothing
        Exit Sub
MYERR:
        WriteToLog(Err.Number, Err.Description, "frmEvents", "tbrTools_ButtonClick")
        Resume MYEXIT
    End Sub

#End Region

#Region "Enable/Disable toolbuttons"
    ''' <summary>
    ''' Enables or disables preview, export and email together. CollectReport calls it according to
    ''' whether the grid has rows.
    ''' </summary>
    Private Sub ToggleToolbuttons(ByVal blnFlag As Boolean)

        If blnFlag Then
            preview.Enabled = True
            export.Enabled = True
            email.Enabled = True
        Else
            preview.Enabled = False
            export.Enabled = False
            email.Enabled = False
        End If
    End Sub
#End Region

#Region "Grd1_CellPainting"

    ''' <summary>
    ''' Column 0 is merged on every paint. Column 1 is merged only when gblnSortColumn2 is set.
    ''' Columns 2 onward are always merged. The last column is then set to fill the remaining width
    ''' with a 200-pixel minimum.
    ''' </summary>
    Private Sub Grd1_CellPainting(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles Grd1.CellPainting
        '=========================================================================='
        'Procedure Name      : Grd1_CellPainting()
        'Parameters          : ByVal eventSender As System.Object, ByVal eventArgs As DataGridViewCellPaintingEventArgs
        'Returns             : NA
        'Description         : Row Merge applies in Builtin-Reports Gid
        '=========================================================================='

        MergeSelectedRow(eventSender, 0, eventArgs)
        If gblnSortColumn2 Then MergeSelectedRow(eventSender, 1, eventArgs)

        ' The loop below starts this index at 2, so the starting value of 1 is never used.
        Dim Col_Index As Integer = 1

        For Col_Index = 2 To Grd1.ColumnCount - 1
            MergeSelectedRow(eventSender, Col_Index, eventArgs)
        Next
        ' This runs for every painted cell, so the fill mode and minimum width are applied again
        ' on each repaint.
        Grd1.Columns(Grd1.Columns.Count - 1).AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Grd1.Columns(Grd1.Columns.Count - 1).MinimumWidth = 200
    End Sub


#End Region

#Region "Grd1_SizeChanged"

    ''' <summary>
    ''' Every grid resize runs form_Resize, which queries the status table again.
    ''' </summary>
    Private Sub Grd1_SizeChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Grd1.Resize
        '=========================================================================='
        'Procedure Name      : Grd1_SizeChanged()
        'Parameters          : ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
        'Returns             : NA
        'Description         : Changing the Grid size accordingly to the form Size
        '=========================================================================='
        Call form_Resize(Me, New System.EventArgs())
    End Sub

#End Region

#Region "txtStatus_Enter and txtStatus_text_change"
    Private Sub txtStatus_Enter(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles txtStatus.Enter
        txtStatus.Refresh()
    End Sub

    ''' <summary>
    ''' Refresh and DoEvents make the status text repaint while the long collection is still running
    ''' on the same thread. DoEvents also processes any other queued messages, including user input.
    ''' </summary>
    Private Sub txtStatus_text_change(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles txtStatus.TextChanged
        txtStatus.Refresh()
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Same repaint handling for the current-folder text.
    ''' </summary>
    Private Sub txtCurrentlyProcessedFolderName_text_change(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles txtCurrentlyProcessedFolderName.TextChanged
        txtCurrentlyProcessedFolderName.Refresh()
        Application.DoEvents()

    End Sub
    Private Sub txtCurrentlyProcessedFolderName_Enter(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles txtCurrentlyProcessedFolderName.Enter
        txtCurrentlyProcessedFolderName.Refresh()
    End Sub
#End Region

#Region "frmBuiltin_MouseUp"

    ''' <summary>
    ''' Despite its name, this handles Grd1.MouseDown. On a right click it focuses the grid,
    ''' prepares the main form's "Grid" menu, attaches that menu to the grid and opens it at the
    ''' click point.
    ''' </summary>
    Private Sub frmBuiltin_MouseUp(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Grd1.MouseDown
        '=========================================================================='
        'Procedure Name      : frmBuiltin_MouseUp
        'Parameters          : ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs
        'Returns             : NA
        'Description         : Shows the grid context menu on right mouse button down
        '=========================================================================='
        If eventArgs.Button = Windows.Forms.MouseButtons.Right Then
            Grd1.Focus()

            ' Sets up the main form's menu items for the grid before the menu is shown.
            Call SetMenuFor("Grid", 0, 0)

            Grd1.ContextMenuStrip = My.Forms.MainForm.mnuContectMenu

            Grd1.ContextMenuStrip.Show(Grd1, New Point(eventArgs.X, eventArgs.Y))

            Grd1.ContextMenuStrip.Close()

        End If

    End Sub

#End Region

#Region "save permission data in the fixed db"
    ''' <summary>
    ''' This function saves collected builtinreport data
    ''' in the fixed db and is used
    ''' while exporting to pdf,rtf,xls 
    ''' </summary>
    Function SavePermissionDataInMDBForReportViwer(ByVal objGrid As DataGridView) As Boolean
        ' Rebuilds a temporary MDB from the grid. It deletes any old file, picks a CREATE TABLE
        ' statement by report number, creates the database and adds one record per grid row.
        ' Fields are matched to columns by header text. Report numbers that are not listed leave
        ' through Exit Function; the Finally block still runs and the function returns False.
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim strQuery, strString As String
        Dim strArray As Object
        Dim RowCnt As Integer
        Dim ColCnt As Integer
        Dim ReportId As Integer
        Dim blnSaved As Boolean
        Dim strQueryPath As String = mGlob.CurrentPath("TempPermissionForPrint.ark", True)

        blnSaved = False
        Try
            ' A non-empty Dir result means the file exists. It is deleted so the Create call below
            ' starts with no file in place.
            If Len(Dir(strQueryPath, FileAttribute.Normal)) <> 0 Then
                Kill(strQueryPath)
            End If

            ' With True, the header texts come back without brackets, separated by commas, one per
            ' grid column. They serve as the record field names below.
            strString = GetPermissionReportHeaderStringForDB(objGrid, True)
            strArray = strString.Split(",")

            If objSelectioninfo.ReportKey <> "" Then
                ' "Report222" becomes "222", which is converted to the Integer 222 for the tests
                ' below.
                ReportId = Replace(objSelectioninfo.ReportKey, "Report", "")
            End If
            ' Each schema's column names must match the grid's header texts exactly, because the
            ' insert loop addresses fields by header text.
            If (ReportId = 222) Then
                strQuery = "Create table [tblPermissions] ([User Name] Text(255), [Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf (ReportId = 211) Then
                strQuery = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User Name] TEXT(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf (ReportId = 223) Then
                strQuery = "Create table [tblPermissions] ([User name] Text(255), [Folder/File Path] Text(255), [Folder/File Name] Text(255), [Folder/File Type]  Text(35), [Owner] Text(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf (ReportId = 212) Then
                strQuery = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User Name] Text(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf (ReportId = 214) Then
                strQuery = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User/Group Name] TEXT(255), [Type (Inherited & Explicit)]memo,[Effective Permissions] memo)"
            ElseIf (ReportId = 224) Then
                strQuery = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User/Group Name] TEXT(255), [Type (Inherited & Explicit)]memo,[Effective Permissions] memo)"
            ElseIf (ReportId = 215) Then
                strQuery = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User/Group Name] Text(255), [Type (Inherited & Explicit)] memo,[Effective Permissions] memo)"
            ElseIf (ReportId = 225) Then
                strQuery = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User/Group Name] Text(255), [Type (Inherited & Explicit)] memo,[Effective Permissions] memo)"
            ElseIf (ReportId = 213) Then
                strQuery = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User Name] TEXT(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255),[Type(Inherited & Explicit)] memo)"
            Else
                Exit Function
            End If

            If CreateMDB(strQueryPath) = True Then
                objConnection = CreateObject("ADODB.Connection")
                objRecordset = CreateObject("ADODB.RecordSet")
                If (OpenConnection(objConnection, strQueryPath)) Then
                    objConnection.execute(strQuery, , mGlob.adExecuteNoRecords)
                    ' WHERE 1=2 returns no rows. The recordset is opened only so AddNew can add to
                    ' the new table.
                    If (OpenRecordSet(objRecordset, "SELECT * FROM [tblPermissions] WHERE 1=2", objConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)) Then
                        For RowCnt = 0 To ((objGrid.RowCount) - 1)
                            Err.Clear()

                            objRecordset.AddNew()
                            For ColCnt = 0 To objGrid.ColumnCount - 1
                                ' The value in grid column ColCnt goes into the field named by
                                ' header ColCnt, so header order and column order must agree.
                                objRecordset(Trim(strArray(ColCnt))) = objGrid.Rows(RowCnt).Cells(ColCnt).Value
                            Next

                            objRecordset.Update()
                            ' After each row, a non-zero Err logs the error and stops the row
                            ' loop.
                            If Err.Number <> 0 Then
                                blnSaved = False
                                Call WriteToLog(Err.Number, Err.Description, "frmBuiltinReport", "SaveInsightDataInMDBForReportViwer")
                                Exit For
                            End If
                        Next
                        blnSaved = True
                    End If
                End If
            End If


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "frmPowerSearchReport", "SavePermissionDataInMDBForReportViewer")
            blnSaved = False
        Finally
            Call CloseConnection(objConnection)
            Call CloseRecordset(objRecordset, True)
            SavePermissionDataInMDBForReportViwer = blnSaved
        End Try
    End Function

#End Region

#Region "Get permission report string date for db"
    ''' <summary>
    ''' Builds the header list from the grid's columns. With IsHeader False, each name is wrapped in
    ''' brackets, for example "[Owner],[Security]". With True, it returns "Owner,Security". With no
    ''' columns, it returns Nothing.
    ''' </summary>
    Private Function GetPermissionReportHeaderStringForDB(ByRef objGrid As DataGridView, Optional ByVal IsHeader As Boolean = False) As String
        'This function returns the grid column header names separated by commas
        GetPermissionReportHeaderStringForDB = Nothing
        Dim strString As String = Nothing

        Dim Index1 As Short
        If objGrid.ColumnCount > 0 Then
            If IsHeader = False Then
                strString = strString & "[" & objGrid.Columns(0).HeaderText & "]"
                For Index1 = 1 To objGrid.ColumnCount - 1
                    strString = strString + ",[" & objGrid.Columns(Index1).HeaderText & "]"
                Next
            Else
                strString = strString & objGrid.Columns(0).HeaderText
                For Index1 = 1 To objGrid.ColumnCount - 1
                    strString = strString + "," & objGrid.Columns(Index1).HeaderText
                Next
            End If

        End If
        GetPermissionReportHeaderStringForDB = strString

    End Function
#End Region

#Region "Save data in data table for report viwer"
    ''' <summary>
    ''' Copies Grd1 into ResultTable for the permission-report viewer and email. It adds one column
    ''' per header text, then copies each row cell by cell by index. Two identical header texts make
    ''' Columns.Add throw; the exception is caught, logged, and the function returns False.
    ''' </summary>
    Function SavePermissionDataInTableForReportViwer(ByVal objGrid As DataGridView, ByRef ResultTable As DataTable) As Boolean
        Dim lCounter As Integer = 0
        Dim j As Integer = 0
        Dim ColCnt As Integer
        Dim RowCnt As Integer
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim ReportId As Integer = 0
        Dim strString As String
        Dim ColumnName As String = String.Empty
        Dim blnSaved As Boolean = False

        Try

            strString = GetPermissionReportHeaderStringForDB(objGrid, True)
            Dim strArray As Object = strString.Split(",")

            ' ResultTable should have no columns yet; otherwise the grid values would be placed by
            ' index into columns that were already there.
            For Each ColumnName In strArray
                ResultTable.Columns.Add(ColumnName)
            Next
            For RowCnt = 0 To ((objGrid.RowCount) - 1)
                Err.Clear()
                Dim row As DataRow = ResultTable.NewRow()
                For ColCnt = 0 To objGrid.ColumnCount - 1
                    row(ColCnt) = objGrid.Rows(RowCnt).Cells(ColCnt).Value
                Next
                ResultTable.Rows.Add(row)
                If Err.Number <> 0 Then
                    blnSaved = False
                    Call WriteToLog(Err.Number, Err.Description, "frmPowerSearchReport", "SaveInsightDataInTableForReportViwer")
                    Exit For
                End If
            Next
            blnSaved = True
        Catch exception As System.Exception
            WriteToLog(Err.Number, Err.Description, "frmPowerSearchReports", "SavePermissionDataInTableForReportViewer")
            blnSaved = False
        Finally
            SavePermissionDataInTableForReportViwer = blnSaved
        End Try
    End Function
#End Region

#Region "***** Report Generation Related Function *****"

    ''' <summary>
    ''' Creates an empty Access database at strPath through an ADOX catalog using the Jet 4.0
    ''' provider. Any error is logged and the function returns False.
    ''' </summary>
    Function CreateMDB(ByVal strPath As String) As Boolean
        On Error GoTo err_Handler
        Dim Cat As Object

        CreateMDB = True
        Cat = CreateObject("ADOX.Catalog")
        Cat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strPath)
        Cat = Nothing

        Exit Function
err_Handler:
        WriteToLog(Err.Number, Err.Description, STR_FormName, "CreateMDB")
        CreateMDB = False
    End Function

#End Region

#Region "Search data in datagrid"
    ''' <summary>
    ''' Same search as pressing Enter in the find box.
    ''' </summary>
    Private Sub find_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles find.Click
        DomainTreeHelpers.SearchData(txtFind.Text.Trim, Grd1)
    End Sub
#End Region

#Region "Get data collection status by parsing the appropriate table"

    ''' <summary>
    ''' Sets strStatus to the ReportStatus of the row whose CurrentWindowHandle matches the given
    ''' handle, or to empty when no row matches. The MDB back end reads tblStatus in
    ''' PowerSearch.dat; the SQL back end reads PowerSearchtblStatus.
    ''' </summary>
    Public Sub GetPowerSearchDataCollectionStatus(ByRef windowhandle As String, ByRef strStatus As String)
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim strStatusQuery As String


        On Error GoTo err_Handler
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            strStatus = ""
            strStatusQuery = "Select [ReportStatus] from tblStatus where [CurrentWindowHandle]=" & Quotes(windowhandle)
            objConnection = CreateObject("ADODB.Connection")
            objRecordset = CreateObject("ADODB.Recordset")
            If (OpenConnection(objConnection, mGlob.CurrentPath("PowerSearch.dat", True))) Then
                If OpenRecordSet(objRecordset, strStatusQuery, objConnection, CursorType.adOpenForwardOnly, LockType.adLockBatchOptimistic) Then
                    If Not objRecordset.Eof Then
                        strStatus = objRecordset("ReportStatus").value
                    End If
                End If
                Call CloseRecordset(objRecordset, True)
            End If
            Call CloseConnection(objConnection)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ' The SQL connection name is built from the machine name in the same way as the query
            ' path used during collection.
            If (OpenDBConnectionEx(objConnection, "NTFSSecurityManager-" & My.Computer.Name)) Then
                strStatus = String.Empty
                strStatusQuery = "Select [ReportStatus] from [PowerSearchtblStatus] where [CurrentWindowHandle]=" & Quotes(windowhandle)
                If OpenRecordsetEx(objConnection, objRecordset, strStatusQuery) Then
                    If Not objRecordset.Eof Then
                        strStatus = objRecordset("ReportStatus").value
                    End If
                End If
                Call CloseRecordsetEx(objRecordset)
            End If
            CloseDBConnectionEx(objConnection)
        End If

CleanUp:
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If objConnection IsNot Nothing Then
                Call CloseConnection(objConnection)
            End If
            If objRecordset IsNot Nothing Then
                Call CloseRecordset(objRecordset, True)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            Call CloseRecordsetEx(objRecordset)
            CloseDBConnectionEx(objConnection)
        End If
        Exit Sub

err_Handler:
        ' Errors resume at CleanUp, which closes the objects still set on either back end.
        WriteToLog(Err.Number, Err.Description, "modglob", "GetPowerSearchReportDataCollectionStatus")
        Resume CleanUp
    End Sub

#End Region

#Region "Show power search reports parameters"
    ''' <summary>
    ''' Opens the search settings summary for the current selection as a modal dialog and disposes
    ''' of it after it closes.
    ''' </summary>
    Private Sub cmdShowSummary_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles SearchSettingsButton.Click

        Dim objSearchDetails As New SearchSettingsForm
        Try

            Call objSearchDetails.LoadNewSearchSummaryforManagerReport(objSelectioninfo)
            Call objSearchDetails.ShowDialog()

            objSearchDetails.Dispose()
            objSearchDetails = Nothing

        Catch ex As Exception
            ' Errors are only logged; no message is shown to the user.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchReports", "cmdShowSummary_Click")

        End Try

    End Sub

#End Region

End Class
End Namespace
