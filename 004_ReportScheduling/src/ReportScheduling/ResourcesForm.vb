' Hosts an MDI child window that pairs a domain and computer tree with a data grid on tabbed
' views, and routes tree clicks, tab changes, keys and toolbar or popup commands into shared
' helpers that load and present the data. Loading fills the tree with domains, binds the data
' handler under the "Resources" category, checks the database tables for the configured back end,
' and then sizes the window against its MDI parent. Expanding a domain node fills in its
' computers. Clicking or collapsing a node, or switching tabs, reloads the grid through
' NodeClicked using the report date and status properties. Report properties set by callers supply
' the query, database name and date that preview, export and e-mail pass on.
Option Strict Off
Option Explicit On

Imports NTFSManagerCommon
Imports System.Resources
Imports NTFSManagerAnalyser

Namespace ReportScheduling
Partial Friend Class ResourcesForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Cached result of ListWhat: it starts at 0, becomes 1 for the Folders tab and 2 for the Files
    ''' tab, and keeps its last value on any other tab.
    ''' </summary>
    Private mInt_ListWhat As Short
    Private mBln_Enumerate As Boolean
    Private mStr_ListOfShares As String
    Private mStr_ListOption As String
    Private mBln_HideIdenticalPermissions As Boolean
    Private mInt_SubFolderLevels As Short
    Private mBln_IsCancelled As Boolean
    ''' <summary>
    ''' Left edge of PannelRes, recorded once during Load.
    ''' </summary>
    Public GSin_OldPannelPosition As Single
    ''' <summary>
    ''' Set to Now at the start of Load, then overwritten with TreeLastRefreshed each time the
    ''' domain tree is refilled.
    ''' </summary>
    Public GDt_TreeLastRefresh As Date
    ''' <summary>
    ''' Category key passed to FormActivate, SetDataHandler and SetTabSel, and returned by
    ''' ResourceCategoryName.
    ''' </summary>
    Private Const mCstr_Resources As String = "Resources"
    Private mstrScanProfileName As String
    ''' <summary>
    ''' Set to True in Load; Resize checks it, but no other shown code reads it.
    ''' </summary>
    Private mBln_FormActivated As Boolean
    ''' <summary>
    ''' Form name written to the log by the error handlers.
    ''' </summary>
    Private Const mCstrResourceFormName As String = "frmResources"

    ''' <summary>
    ''' Report settings supplied by callers through the properties below and passed to
    ''' ShowReportViewerEX and EmailReportViewerDataEX by the toolbar handler.
    ''' </summary>
    Dim mstrReportName As String
    Dim mstrReportSqlQuery As String
    Dim mstreportdbname As String
    Dim mstrSelectedTabName As String

    ''' <summary>
    ''' Date and status start empty rather than Nothing, and every node click and tab change hands
    ''' them to NodeClicked.
    ''' </summary>
    Private mstrReportDate As String = String.Empty
    Private mstrReportStatus As String = String.Empty

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        ' Base construction and InitializeComponent run before MdiParent is set, so the designer
        ' controls exist before the form joins the main window as an MDI child.
        MyBase.New()
        InitializeComponent()
        MdiParent = My.Forms.MainForm
    End Sub

    Public Property ReportStatus() As String
        Get
            Return mstrReportStatus
        End Get
        Set(ByVal value As String)
            mstrReportStatus = value
        End Set
    End Property

    Public Property ReportDate() As String
        Get
            Return mstrReportDate
        End Get
        Set(ByVal value As String)
            mstrReportDate = value
        End Set
    End Property

    ''' <summary>
    ''' Name of a tab page that Load selects after the tree is filled; Load skips it when ISEmpty
    ''' reports it as empty.
    ''' </summary>
    Public Property SelectedTabNameFromAP() As String
        Get
            Return mstrSelectedTabName
        End Get
        Set(ByVal value As String)
            mstrSelectedTabName = value
        End Set
    End Property

    Public Property ReportHeaderName() As String
        Get
            Return mstrReportName
        End Get
        Set(ByVal value As String)
            mstrReportName = value
        End Set
    End Property

    Public Property ReportViewerSQLQuery() As String
        Get
            Return mstrReportSqlQuery
        End Get
        Set(ByVal value As String)
            mstrReportSqlQuery = value
        End Set
    End Property

    Public Property ReportDBName() As String
        Get
            Return mstreportdbname
        End Get
        Set(ByVal value As String)
            mstreportdbname = value
        End Set
    End Property

    Public Property ScanProfileName() As String
        Get
            Return mstrScanProfileName
        End Get
        Set(ByVal Value As String)
            mstrScanProfileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Always returns the constant "Resources", the same key this form uses for its data handler
    ''' and tab selection.
    ''' </summary>
    Public ReadOnly Property ResourceCategoryName() As String
        Get
            Return mCstr_Resources
        End Get
    End Property

    Public Property ListOfShares() As String
        Get
            Return mstr_ListOfShares
        End Get
        Set(ByVal Value As String)
            mstr_ListOfShares = Value
        End Set
    End Property
    Public Property ListOption() As String
        Get
            Return mStr_ListOption
        End Get
        Set(ByVal Value As String)
            mStr_ListOption = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads the trimmed caption of the selected tab on each call. "Folders" gives 1 and "Files"
    ''' gives 2. With no tab selected, or any other caption, the previous cached value comes back,
    ''' which is 0 if neither tab has been seen yet.
    ''' </summary>
    Public ReadOnly Property ListWhat() As Short
        Get
            If Not tabMode.SelectedTab Is Nothing Then
                If Trim(tabMode.SelectedTab.Text) = "Folders" Then
                    mInt_ListWhat = 1
                ElseIf Trim(tabMode.SelectedTab.Text) = "Files" Then
                    mInt_ListWhat = 2
                End If
            End If
            ListWhat = mInt_ListWhat
        End Get
    End Property
    Public Property Enumerate() As Boolean
        Get
            Return mBln_Enumerate
        End Get
        Set(ByVal Value As Boolean)
            mBln_Enumerate = Value
        End Set
    End Property
    Public Property IsCancelled() As Boolean
        Get
            Return mBln_IsCancelled
        End Get
        Set(ByVal Value As Boolean)
            mBln_IsCancelled = Value
        End Set
    End Property
    Public Property SubFolderLevel() As Short
        Get
            Return mInt_SubFolderLevels
        End Get
        Set(ByVal Value As Short)
            mInt_SubFolderLevels = Value
        End Set
    End Property

    Public Property HideIdenticalPermissions() As Boolean
        Get
            Return mBln_HideIdenticalPermissions
        End Get
        Set(ByVal Value As Boolean)
            mBln_HideIdenticalPermissions = Value
        End Set
    End Property

    ''' <summary>
    ''' Shared handler for the apply and clear profile menu items, which dispatches on the sender's
    ''' Name; the sender must be a ToolStripMenuItem or the cast fails.
    ''' </summary>
    Private Sub PopupScanProfiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles applyprofile.Click, clearprofile.Click

        Dim lBln_Cancelled As Boolean
        Dim lenmScanProfile As NTFSManagerCommon.ScanProfileDialogResultEnum

        Dim lstr_Profilename As String = ""
        Dim mstr_binddomain As String = ""
        Dim MnuItem As ToolStripItem
        MnuItem = CType(sender, ToolStripMenuItem)

        Select Case MnuItem.Name
            Case "applyprofile"
                ' InvokeScanProfileMgr returns a flag and fills lenmScanProfile and
                ' lstr_Profilename through its arguments; cboScanProfiles and ScanProfileName go
                ' in with them.
                lBln_Cancelled = InvokeScanProfileMgr(NTFSManagerCommon.ScanProfileDialogStyleEnum.spDialogStyleApplyCancel, lenmScanProfile, cboScanProfiles, ScanProfileName, lstr_Profilename)
                ' The tree is repainted and re-profiled when the dialog result is Apply or when
                ' the returned flag is True; in any other case nothing changes.
                If lenmScanProfile = NTFSManagerCommon.ScanProfileDialogResultEnum.spDialogResultApply Or lBln_Cancelled Then
                    Refresh()
                    ApplyScanProfileToTree(Me, tvwEnterprise, ScanProfileName, lstr_Profilename, lBln_Cancelled, mstr_binddomain)
                End If
            Case "clearprofile"
                ' Clearing only happens when a profile name is set; Nothing is then passed as the
                ' new profile with the flag forced to True.
                If Not IsNothing(ScanProfileName) Then
                    ApplyScanProfileToTree(Me, tvwEnterprise, ScanProfileName, Nothing, True, mstr_binddomain)
                End If
        End Select

    End Sub

    Private Sub ResourcesForm_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        'Do not call LoadFormResources because the Activate event is called every time user clicks on the windows taskbar or
        'ALT+Tabs through applications. The below code should be executed only once which is done in form load event.
        FormActivate(Me, mCstr_Resources)
        'When user presses CTRL+SHIFT+R from some other form this form might get activated. In such case if the MDI form menu reference is not set then the compiler throws warning.
        My.Forms.MainForm.MnuViewTree.Enabled = True
    End Sub

    Private Sub ResourcesForm_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Every key reaches RefreshData with no source control before the Enter check below, so
        ' Enter in the find box goes to both RefreshData and SearchData.
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        Call RefreshData(KeyCode, NTFSManagerCommon.SourceControlEnum.SourceControlNothing)

        ' Enter searches the grid only while the find box has focus.
        If KeyCode = System.Windows.Forms.Keys.Enter And Me.txtFind.Focused Then
            SearchData(Me.txtFind.Text.Trim, Me.Grd1)
        End If
    End Sub

    Private Sub ResourcesForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' With Resume Next, a failing step is skipped and Load carries on, so later steps cannot
        ' count on earlier ones having succeeded.
        On Error Resume Next
        mBln_FormActivated = True
        GDt_TreeLastRefresh = Now

        ' 300 twips converted to pixels; at 96 DPI that is 300 / 1440 × 96 = 20 pixels.
        Me.fraBanner.Height = Compatibility.VB6.Support.TwipsToPixelsY(300)

        Dim imgResources As Bitmap

        InitializeDataGridView(Grd1, False)
        ' The status area shows only when the selected node carries the "greencomputer" image key,
        ' the key given to computer nodes when domains are expanded.
        If Not (tvwEnterprise.SelectedNode Is Nothing) AndAlso tvwEnterprise.SelectedNode.ImageKey = "greencomputer" Then
            Me.StatusLayout.Visible = True
        Else
            Me.StatusLayout.Visible = False
        End If
        ' The data handler is bound here, before the GObj_DataHandler table checks below use it.
        SetDataHandler(Me, mCstr_Resources)

        ' The MDB back end gets CheckDb and the SQL back end gets CheckSQLDBTables; with any other
        ' option neither check runs.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            GObj_DataHandler.CheckDb(".")
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            GObj_DataHandler.CheckSQLDBTables(".")
        End If
        imgResources = My.Forms.MainForm.ImgToolBar.Images.Item("resources")

        GSin_OldPannelPosition = Me.PannelRes.Left
        ' Appends "T" to the form's Tag only if it has none yet, so reloading never adds a second
        ' "T".
        If InStr(Me.Tag, "T") = 0 Then Me.Tag = Me.Tag & "T"

        SetImages(Me, My.Forms.MainForm.ImageList16x16Bmp)
        SetToolBarButtonsImage(Me.tbrTools, My.Forms.MainForm.img16by16)

        Grd1.ColumnCount = 0
        ' The grid is emptied of columns before the tree is rebuilt, so no stale columns remain
        ' from an earlier view.
        FillTreeWithDomainsEX(tvwEnterprise, False, True, "computers", False)
        GDt_TreeLastRefresh = TreeLastRefreshed
        ' Calls the tab handler directly so the initial tab's selection takes effect even though
        ' no tab change event fired. If the requested tab below differs, setting SelectedTab
        ' raises the event again.
        tabMode_SelectedIndexChanged(tabMode, New System.EventArgs())

        If Not (ISEmpty(SelectedTabNameFromAP)) Then
            tabMode.SelectedTab = tabMode.TabPages(SelectedTabNameFromAP)
        End If
        GI_ActiveWindows = GI_ActiveWindows + 1
        If (My.Forms.MainForm.tmrAction.Enabled = True) Then
            ' The parent is the MDI client area. The width is five sixths of its width, widened by
            ' the action pane less the action toolbar and 3 pixels while the action timer runs.
            ' With a 1200-pixel client, a 200-pixel pane and a 24-pixel toolbar: 1200 − 200 + 200
            ' − 24 − 3 = 1173.
            Me.Width = Me.Parent.DisplayRectangle.Width - Me.Parent.DisplayRectangle.Width / 6 + (My.Forms.MainForm.fraActionPane.Width) - (My.Forms.MainForm.tbAction.Width) - 3
        Else
            Me.Width = Me.Parent.DisplayRectangle.Width - Me.Parent.DisplayRectangle.Width / 6
        End If
        ' Height is two thirds of the client height, for example 900 − 300 = 600; fractional
        ' results are rounded when assigned to Height.
        Me.Height = Me.Parent.DisplayRectangle.Height - Me.Parent.DisplayRectangle.Height / 3
        ' The add-domain button and the tree strip are shown only when servers are enumerated
        ' through Active Directory.
        If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
            Me.AddDomainButton.Visible = True
            Me.TreeStripPanel.Visible = True
        Else
            Me.AddDomainButton.Visible = False
            Me.TreeStripPanel.Visible = False
        End If

    End Sub


    Private Sub ResourcesForm_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason

        ' Refuses to close while Processing is True; any other close request keeps whatever Cancel
        ' value it arrived with.
        If Processing Then
            Cancel = True
        End If

        eventArgs.Cancel = Cancel
    End Sub

    Private Sub ResourcesForm_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        If mBln_FormActivated Then
        End If
    End Sub

    Private Sub ResourcesForm_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        FormUnLoad()
    End Sub

    Private Sub CheckResourceTab(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        On Error Resume Next
        If Not (GObj_DataHandler.GStr_Tab = "Resources-Folders" Or GObj_DataHandler.GStr_Tab = "Resources-Files") Then
            Exit Sub
        End If
    End Sub

    'Purpose  : Set the screen size.
    Private Sub SetScreenSize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        On Error Resume Next
    End Sub

    Private Sub ResizeControl(ByRef ctl As Control, ByRef sngLeft As Single, ByRef sngTop As Single)
    End Sub

    Private Sub tabMode_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tabMode.SelectedIndexChanged

        On Error Resume Next

        ' Capture is released first, so a tab switch made during a drag leaves no control holding
        ' the mouse.
        Call ReleaseCapture()

        SetTabSel(Me, mCstr_Resources, False)
        ' The grid is reloaded only when a tree node is selected; with no selection, only the tab
        ' selection is updated.
        If Not (tvwEnterprise.SelectedNode Is Nothing) Then
            NodeClicked(Me, False, ReportDate, ReportStatus, False)
        End If

    End Sub

    Private Sub MoveControl(ByRef ctl As Control, ByRef sngLeft As Single, ByRef sngTop As Single)
    End Sub

    Private Sub ScaleControl(ByRef ctl As Control, ByRef sngLeft As Single, ByRef sngTop As Single)
    End Sub

    Private Sub tvwEnterprise_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwEnterprise.MouseDown
        ' Right-click focuses the tree, configures the shared popup for tree use ("Tv") and shows
        ' it at the click point.
        If eventArgs.Button = MouseButtons.Right Then
            tvwEnterprise.Focus()
            SetContextMenuFor("Tv")
            tvwEnterprise.ContextMenuStrip = Me.GridContextMenu
            tvwEnterprise.ContextMenuStrip.Show(tvwEnterprise, New System.Drawing.Point(eventArgs.X, eventArgs.Y))
        End If
    End Sub

    Private Sub tvwEnterprise_AfterExpand(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterExpand
        Dim Node As System.Windows.Forms.TreeNode = eventArgs.Node

        ' Nodes with the "net" key are left alone. Any other node loads its computers only while
        ' its first child has the "torch" image key, so computers are loaded on expansion rather
        ' than with the tree; the node must already have a child.
        If Node.ImageKey = "net" Then
        ElseIf Node.FirstNode.ImageKey = "torch" Then
            My.Forms.MainForm.MessageLabel.Text = "Searching servers in '" & Node.Text & "' domain..."
            ' Without a scan profile, computers come from FillTreeWithComputersEX; with one,
            ' LoadComputersForProfile limits them to that profile.
            If IsNothing(ScanProfileName) Then
                FillTreeWithComputersEX(tvwEnterprise, Node, True, "greencomputer", "", True)
            Else
                LoadComputersForProfile(ScanProfileName, tvwEnterprise, Node, True, "greencomputer")
            End If
            ' DoEvents lets the status message appear and the tree repaint before the message is
            ' cleared.
            Application.DoEvents()
            My.Forms.MainForm.MessageLabel.Text = ""
        End If
    End Sub


    Private Sub tvwEnterprise_AfterCollapse(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterCollapse
        Dim Node As System.Windows.Forms.TreeNode = eventArgs.Node

        ' Collapsing is handled as a click on the collapsed node, with no button and no position,
        ' so it becomes the selection and the grid reloads for it.
        Call tvwEnterprise_NodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(Node, MouseButtons.None, 0, 0, 0))

        If Grd1.Rows.Count > 0 Then
            Me.StatusLayout.Visible = True
        Else
            Me.StatusLayout.Visible = False
        End If

    End Sub

    Private Sub tvwEnterprise_NodeMouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick
        Dim Node As System.Windows.Forms.TreeNode = eventArgs.Node
        ' The node is selected before NodeClicked runs, so NodeClicked works from the clicked node
        ' even when a different one was selected before.
        Me.tvwEnterprise.SelectedNode = Node
        SetNodeSel(Node)
        NodeClicked(Me, False, ReportDate, ReportStatus, False)
        If Grd1.Rows.Count > 0 Then
            Me.StatusLayout.Visible = True
        Else
            Me.StatusLayout.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Single handler for the toolbar buttons and the matching popup items; the action is chosen by
    ''' the sender's Name, so a renamed control stops matching.
    ''' </summary>
    Private Sub tbrTools_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles refreshex.Click, _tbrTools_Button2.Click, preview.Click, _tbrTools_Button4.Click, print.Click, _tbrTools_Button6.Click, export.Click, _tbrTools_Button8.Click, filter.Click, _tbrTools_Button10.Click, customize.Click, _tbrTools_Button12.Click, favorites.Click, exportplus.Click, _tbrTools_Button14.Click, printplus.Click, _tbrTools_Button16.Click, email.Click, MnuPopupRefresh.Click, MnuPopupPreview.Click, MnuPopupCustomize.Click, MnuPopupFilter.Click, MnuPopupExport.Click
        Dim bRefresh As Boolean
        Dim lBln_ToolsDisabled As Boolean
        Dim Button As System.Windows.Forms.ToolStripItem

        Dim lComp_Node As System.Windows.Forms.TreeNode
        Dim lstr_Domain As String = String.Empty
        Dim lStr_Computername As String = String.Empty
        Dim lstrKey As String
        Button = CType(eventSender, System.Windows.Forms.ToolStripItem)


        On Error GoTo ErrorHandler

        With Button
            lstrKey = .Name
            Select Case lstrKey
                Case "refreshex", "MnuPopupRefresh"
                    ' Toolbar icons are disabled during a refresh; the error handler re-enables
                    ' them only if this flag was set.
                    DisableToolBarIcons(GObj_DataHandler.GStr_Resource, tbrTools, False)
                    lBln_ToolsDisabled = True
                    ' When the tree lacks focus and the tab strip is usable, the refresh targets
                    ' the grid side. Otherwise it targets the tree, and it runs only if the tree
                    ' is visible and enabled.
                    If tvwEnterprise.Focused = False And tabMode.Visible = True And tabMode.Enabled = True Then
                        tabMode.Focus()
                        bRefresh = True
                        If bRefresh Then Call RefreshData(Keys.F5, NTFSManagerCommon.SourceControlEnum.SourceControlNothing)
                    Else
                        If tvwEnterprise.Visible = True And tvwEnterprise.Enabled = True Then
                            tvwEnterprise.Focus()
                            bRefresh = True
                        End If
                        If bRefresh Then Call RefreshData(Keys.F5, NTFSManagerCommon.SourceControlEnum.SourceControlTreeView)
                    End If

                    ' After refreshing, the icons are re-enabled according to whether the grid now
                    ' holds rows; for example, an empty grid passes False.
                    DisableToolBarIcons(GObj_DataHandler.GStr_Resource, tbrTools, IIf(Grd1.Rows.Count > 0, True, False))

                Case "export", "MnuPopupExport"
                    ' Domain and computer are resolved from the tree for the current resource and
                    ' passed to the report viewer, together with the query, database and report
                    ' date properties.
                    GetDomainHost(tvwEnterprise, GObj_DataHandler.GStr_Resource, lstr_Domain, lStr_Computername)
                    ShowReportViewerEX(Me, Me.ReportViewerSQLQuery, Me.ReportDBName, NTFSManagerCommon.ReportViewerShowTypeEnum.ShowExportDialog, "", lstr_Domain, lStr_Computername, False, Me.ReportDate)

                Case "preview", "MnuPopupPreview"
                    'For showing the evaluation message in print preview window 
                    ShowEvalMessageForPrint()
                    GetDomainHost(tvwEnterprise, GObj_DataHandler.GStr_Resource, lstr_Domain, lStr_Computername)
                    ShowReportViewerEX(Me, Me.ReportViewerSQLQuery, Me.ReportDBName, NTFSManagerCommon.ReportViewerShowTypeEnum.ShowReportViewWindow, "", lstr_Domain, lStr_Computername, False, Me.ReportDate)
                Case "print"
                Case "filter", "MnuPopupFilter"
                    ' The filter dialog is modal; the reference is cleared afterwards, so the next
                    ' use gets a fresh instance.
                    FilterForm.ShowDialog(Me)
                    FilterForm = Nothing
                Case "customize", "MnuPopupCustomize"
                    CustomViewForm.ShowDialog()
                    FilterForm = Nothing
                Case "email"
                    GetDomainHost(tvwEnterprise, GObj_DataHandler.GStr_Resource, lstr_Domain, lStr_Computername)
                    EmailReportViewerDataEX(Me, Me.ReportViewerSQLQuery, Me.ReportDBName, "", lstr_Domain, lStr_Computername, False, False, Me.ReportDate)
            End Select
        End With

ExitHere:

        lComp_Node = Nothing

        Exit Sub

ErrorHandler:
        ' Errors are logged under this form's name, then the toolbar is restored if it was
        ' disabled, and the method exits.
        WriteToLog(Err.Number, Err.Description, mCstrResourceFormName, "tbrTools_ButtonClick")
        If lBln_ToolsDisabled Then DisableToolBarIcons(GObj_DataHandler.GStr_Resource, tbrTools, IIf(Grd1.Rows.Count > 0, True, False))
        Resume ExitHere

    End Sub

    ''' <summary>
    ''' Runs for every cell painted, so the status visibility and the column sizing below are
    ''' reapplied on each paint.
    ''' </summary>
    Private Sub Grd1_CellPainting(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles Grd1.CellPainting

        ' Column 0 is always merged for the selected row. Column 1 is merged only when there is
        ' more than one column, the resource is not "Reports", and the tab is Folders, Files or
        ' Shares.
        MergeSelectedRow(eventSender, 0, eventArgs)

        If Grd1.Rows.Count > 0 Then
            Me.StatusLayout.Visible = True
        Else
            Me.StatusLayout.Visible = False
        End If

        If eventSender.ColumnCount > 1 Then
            If GObj_DataHandler.GStr_Resource <> "Reports" Then
                If eventSender.ColumnCount > 1 Then
                    If GObj_DataHandler.GStr_Tab = "Resources-Folders" Or GObj_DataHandler.GStr_Tab = "Resources-Files" Or GObj_DataHandler.GStr_Tab = "Resources-Shares" Then
                        MergeSelectedRow(eventSender, 1, eventArgs)
                    End If
                End If
            Else
                If eventSender.ColumnCount >= 1 Then

                End If
            End If
        End If

        ' The last column fills the remaining width but never shrinks below 100 pixels.
        Grd1.Columns(Grd1.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Grd1.Columns(Grd1.Columns.Count - 1).MinimumWidth = 100


    End Sub

    Private Sub Grd1_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Grd1.MouseDown
        ' Right-click focuses the grid and configures the shared popup for grid use before showing
        ' it at the click point.
        If eventArgs.Button = MouseButtons.Right Then
            Grd1.Focus()
            SetContextMenuFor("Grid")
            Grd1.ContextMenuStrip = Me.GridContextMenu
            Grd1.ContextMenuStrip.Show(Grd1, New System.Drawing.Point(eventArgs.X, eventArgs.Y))
            Grd1.ContextMenuStrip.Close()
        End If

    End Sub
    Private Sub tvwEnterprise_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwEnterprise.KeyDown
        ' Enter replays a single left click on the selected node, so the keyboard reloads the grid
        ' the same way the mouse does.
        If eventArgs.KeyData = Keys.Enter Then
            tvwEnterprise_NodeMouseClick(eventSender, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.SelectedNode, MouseButtons.Left, 1, 0, 0))
        End If

    End Sub
    Private Sub find_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles find.Click
        'Search the grid with the string given in the find textbox
        Call SearchData(Me.txtFind.Text.Trim, Me.Grd1)
    End Sub


    ''' <summary>
    ''' AStr_Type "Main" hides Refresh and its separator, "Tv" always enables Refresh, and only
    ''' "Grid" shows Preview, Customize, Filter, Export and their separators.
    ''' </summary>
    Public Sub SetContextMenuFor(ByVal AStr_Type As String, Optional ByVal x As Single = 0, Optional ByVal Y As Single = 0)

        On Error Resume Next

        Dim lBln_HaveData As Boolean
        Dim lBln_HasColumns As Boolean

        ' Preview and Export need rows, while Customize and Filter need only columns. A grid with
        ' columns but no rows thus enables Customize and Filter but disables Preview and Export.
        lBln_HaveData = Grd1.RowCount >= 1
        lBln_HasColumns = Grd1.ColumnCount > 0
        'These options are visible gloablly
        MnuPopupRefresh.Visible = Not (AStr_Type = "Main")
        ' Outside the tree, Refresh is enabled only when the grid has columns.
        MnuPopupRefresh.Enabled = IIf(AStr_Type = "Tv", True, lBln_HasColumns)

        MnuPopupSep1.Visible = Not (AStr_Type = "Main")

        'The below options are visible in grid only.
        MnuPopupPreview.Visible = AStr_Type = "Grid"
        MnuPopupPreview.Enabled = lBln_HaveData

        MnuPopupSep2.Visible = AStr_Type = "Grid"

        MnuPopupCustomize.Visible = AStr_Type = "Grid"
        MnuPopupCustomize.Enabled = lBln_HasColumns

        MnuPopupFilter.Visible = AStr_Type = "Grid"
        MnuPopupFilter.Enabled = lBln_HasColumns

        MnuPopupSep3.Visible = AStr_Type = "Grid"

        MnuPopupExport.Visible = AStr_Type = "Grid"
        MnuPopupExport.Enabled = lBln_HaveData

        MnuPopupSep4.Visible = AStr_Type = "Grid"

    End Sub

    Private Sub MnuPopupPowerExport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuPopupPowerExport.Click
        ScheduledTasksForm.ShowDialog()
    End Sub
    Private Sub AddForestMenu_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            ' The tree is refilled only when EnumerateDomainsInForest returns True, and the
            ' refresh time is updated only in that case; exceptions are logged rather than raised.
            If ADConnectionManager.EnumerateDomainsInForest Then
                FillTreeWithDomainsEX(tvwEnterprise, False, True, "computers", False)
                GDt_TreeLastRefresh = TreeLastRefreshed
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mCstrResourceFormName, "tsbmnuAddForest_Click")
        End Try


    End Sub
  
    Private Sub AddDomainToolButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            If ADConnectionManager.EnumerateDomainsInForest Then
                ' Same as the forest handler, except that True is passed as
                ' FillTreeWithDomainsEX's second argument.
                FillTreeWithDomainsEX(tvwEnterprise, True, True, "computers", False)
                GDt_TreeLastRefresh = TreeLastRefreshed
            End If


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mCstrResourceFormName, "tsbAddDomain_Click")
        End Try

    End Sub

    Private Sub ApplyDomainProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim DomainName As String = String.Empty
        ' Passes an empty domain name together with False.
        ApplyDomainProfile(DomainName, False)
    End Sub

    Private Sub ClearDomainProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ClearDomainProfile(False)
    End Sub


    Private Sub RefreshDomains_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        FillTreeWithDomainsEX(tvwEnterprise, False, True, "computers", False)
        GDt_TreeLastRefresh = TreeLastRefreshed
    End Sub

    Private Sub RefreshTree_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim DomainName As String = ""
        Dim bUseCurrentCredential As Boolean
        ' Binding options are fetched before the tree refresh; the values returned are not used
        ' here.
        ADConnectionManager.GetBindingOptions(DomainName, bUseCurrentCredential, Nothing)
        Call RefreshData(Keys.F5, NTFSManagerCommon.SourceControlEnum.SourceControlTreeView)
    End Sub

    Private Sub AddDomainButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddDomainButton.Click
        Try
            ' Outside Active Directory enumeration, the user only gets an information message and
            ' nothing is refreshed.
            If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                Dim DomainName As String = ""
                Dim bUseCurrentCredential As Boolean
                ADConnectionManager.GetBindingOptions(DomainName, bUseCurrentCredential, Nothing)
                Call RefreshData(Keys.F5, NTFSManagerCommon.SourceControlEnum.SourceControlTreeView)
            Else
                MessageBox.Show("This option is applicable for enumerating computers in a domain using Active Directory Services.", mGlob.PRODUCT_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mCstrResourceFormName, "cmdAddDomain_Click")
        End Try

    End Sub


End Class
End Namespace
