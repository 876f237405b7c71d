' A Windows Forms MDI child window that lists resource data in the grid Grd1 for the node chosen
' in the enterprise tree tvwEnterprise, with the Folders and Files tabs of tabMode choosing what
' is listed. Load registers the form with the shared data handler, fills the tree with domains and
' then calls the tab-change handler directly. Node clicks, collapses, the Enter key and tab
' changes all end in NodeClicked, which receives the stored ReportDate and ReportStatus. One
' handler serves every toolbar button and popup item and dispatches on the item's Name to refresh,
' export, preview, email, filter or customize. Properties set by the caller, such as
' ReportViewerSQLQuery, ReportDBName, ScanProfileName and SelectedTabNameFromAP, hold values that
' these handlers and Load hand on to the report and scan profile helpers.
#Region "Imports"

Imports NTFSManagerCommon
Imports NTFSManagerAnalyser
Imports Microsoft.VisualBasic.Compatibility.VB6
#End Region

Namespace ReportScheduling
Friend Class ResourcesForm2

#Region "Variables"

    ''' <summary>
    ''' Last list mode reported by ListWhat. It changes only when the selected tab is Folders (1) or
    ''' Files (2), so any other tab keeps the previous value, which is 0 until one of those two tabs
    ''' has been read.
    ''' </summary>
    Dim trr_ListWhat As Short  'To hold the current ListWhat
    Dim trr_Enumerate As Boolean 'Flag indicating the reenumeration

    Dim mChrt_ListOfShares As String

    Private mAStr_ListOption As String

    Private mbln_HideIdenticalPermissions As Boolean 'Flag thrown to hide or show similar permissions data in the grid

    Dim mint_SubFolderLevel As Short 'Flag for Sub Folder Level

    Dim mbln_Cancel As Boolean 'To Cancel the batch processes

    ''' <summary>
    ''' Left position of PannelRes, captured during Load.
    ''' </summary>
    Public GSin_OldPannelPosition As Single
    ''' <summary>
    ''' Set to Now at the start of Load, then replaced by TreeLastRefreshed after every call to
    ''' FillTreeWithDomainsEX in this form.
    ''' </summary>
    Public GDt_TreeLastRefresh As Date

#End Region

#Region "Constants"

    ''' <summary>
    ''' Category key passed to FormActivate, SetDataHandler and SetTabSel, and returned by
    ''' ResourceCategoryName.
    ''' </summary>
    Private Const C_STR_RESOURCE_NAME As String = "Resources"

#End Region

#Region "Variables declaration"
    Dim mstr_ScanProfileName As String 'To Hold the scan profile name

    Dim mbln_IsActive As Boolean
    ''' <summary>
    ''' Class name written with each error that WriteToLog records from this form.
    ''' </summary>
    Private Const mcstr_ClassName As String = "frmResources"
    Dim mStr_ReportHeaderName As String
    Dim mstr_ReportViewerSQLQuery As String
    Dim mstr_ReportDBName As String
    ''' <summary>
    ''' Key of the tab page that Load selects. It is set through SelectedTabNameFromAP.
    ''' </summary>
    Dim mstr_SelectedTab As String
    ''' <summary>
    ''' Both start as empty strings rather than Nothing, so NodeClicked and the report helpers
    ''' receive "" until a caller sets them.
    ''' </summary>
    Dim mStr_ReportDate As String = String.Empty
    Dim mStr_ReportStatus As String = String.Empty
#End Region

#Region "Form Events"

    ''' <summary>
    ''' MdiParent is assigned after InitializeComponent, so every instance opens inside MainForm.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        'Note-Set  MDIParent in runtime,so that DLL can be called independently
        Me.MdiParent = MainForm
    End Sub

    ''' <summary>
    ''' Passed to NodeClicked whenever a node is clicked, collapsed or the tab changes, so it should
    ''' be set before the form is used.
    ''' </summary>
    Public Property ReportStatus() As String
        Get
            Return mStr_ReportStatus
        End Get
        Set(ByVal value As String)
            mStr_ReportStatus = value
        End Set
    End Property

    ''' <summary>
    ''' Passed to NodeClicked and to the export, preview and email report helpers.
    ''' </summary>
    Public Property ReportDate() As String
        Get
            Return mStr_ReportDate
        End Get
        Set(ByVal value As String)
            mStr_ReportDate = value
        End Set
    End Property

    ''' <summary>
    ''' Read once during Load as a key into tabMode.TabPages, so it only takes effect when set
    ''' before the form loads.
    ''' </summary>
    Public Property SelectedTabNameFromAP() As String
        Get
            Return mstr_SelectedTab
        End Get
        Set(ByVal value As String)
            mstr_SelectedTab = value
        End Set
    End Property
    Public Property ReportHeaderName() As String
        Get
            Return mStr_ReportHeaderName
        End Get
        Set(ByVal Value As String)
            mStr_ReportHeaderName = Value
        End Set
    End Property
    ''' <summary>
    ''' Passed unchanged, together with ReportDBName, to ShowReportViewerEX and
    ''' EmailReportViewerDataEX.
    ''' </summary>
    Public Property ReportViewerSQLQuery() As String
        Get
            Return mstr_ReportViewerSQLQuery
        End Get
        Set(ByVal Value As String)
            mstr_ReportViewerSQLQuery = Value
        End Set
    End Property
    Public Property ReportDBName() As String
        Get
            Return mstr_ReportDBName
        End Get
        Set(ByVal Value As String)
            mstr_ReportDBName = Value
        End Set
    End Property
    ''' <summary>
    ''' Whether this is Nothing decides how AfterExpand fills a domain: from the whole domain, or
    ''' only with the computers of the profile. It also decides whether Clear Profile does anything.
    ''' </summary>
    Public Property ScanProfileName() As String
        Get
            Return mstr_ScanProfileName
        End Get
        Set(ByVal Value As String)
            mstr_ScanProfileName = Value
        End Set
    End Property

    Public ReadOnly Property ResourceCategoryName() As String
        Get
            Return C_STR_RESOURCE_NAME
        End Get
    End Property

    Public Property ListOfShares() As String
        Get
            ListOfShares = mChrt_ListOfShares
        End Get
        Set(ByVal New_ListOfShares As String)
            mChrt_ListOfShares = New_ListOfShares
        End Set
    End Property

    Public Property ListOption() As String
        Get
            ListOption = Me.mAStr_ListOption
        End Get
        Set(ByVal New_ListOption As String)
            mAStr_ListOption = New_ListOption
        End Set
    End Property


    ''' <summary>
    ''' The tab text is trimmed before comparing, so a tab captioned " Files " yields 2. With no
    ''' selected tab, or any other caption, the previously stored value is returned.
    ''' </summary>
    Public ReadOnly Property ListWhat() As Short
        Get
            If Not tabMode.SelectedTab Is Nothing Then
                If Trim(Me.tabMode.SelectedTab.Text) = "Folders" Then
                    trr_ListWhat = 1
                ElseIf Trim(Me.tabMode.SelectedTab.Text) = "Files" Then
                    trr_ListWhat = 2
                End If

            End If

            Return trr_ListWhat
        End Get
    End Property
    Public Property Enumerate() As Boolean
        Get
            Enumerate = trr_Enumerate
        End Get
        Set(ByVal New_Enumerate As Boolean)
            trr_Enumerate = New_Enumerate
        End Set
    End Property


    Public Property IsCancelled() As Boolean
        Get
            IsCancelled = mbln_Cancel
        End Get
        Set(ByVal New_IsCancelled As Boolean)
            mbln_Cancel = New_IsCancelled
        End Set
    End Property

    Public Property SubFolderLevel() As Short
        Get
            SubFolderLevel = mint_SubFolderLevel
        End Get
        Set(ByVal New_SubFolderLevel As Short)
            mint_SubFolderLevel = New_SubFolderLevel
        End Set
    End Property


    Public Property HideIdenticalPermissions() As Boolean
        Get
            HideIdenticalPermissions = mbln_HideIdenticalPermissions
        End Get
        Set(ByVal New_HideIdenticalPermissions As Boolean)
            mbln_HideIdenticalPermissions = New_HideIdenticalPermissions
        End Set
    End Property
#End Region

#Region "Trapped Events"

#Region "Form Events"

    ''' <summary>
    ''' Apply and Clear share this handler and are told apart by the menu item's Name.
    ''' </summary>
    Private Sub mnuApplyProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles applyprofile.Click, clearprofile.Click
        Dim Abln_Applyprofile As Boolean
        Dim mnuItem As System.Windows.Forms.ToolStripItem
        mnuItem = eventSender
        Dim Ann_DialogResult As NTFSManagerCommon.ScanProfileDialogResultEnum
        Dim AStr_ProfileName As String = ""
        Dim AStr_ErrMsg As String = "" 'Contains the errors after applying profile on the tree.

        Select Case mnuItem.Name
            Case "applyprofile"
                Abln_Applyprofile = InvokeScanProfileMgr(NTFSManagerCommon.ScanProfileDialogStyleEnum.spDialogStyleApplyCancel, Ann_DialogResult, cboScanProfiles, ScanProfileName, AStr_ProfileName)
                ' Or is used, so the tree is profiled when the dialog result is Apply or when
                ' InvokeScanProfileMgr returned True, either one alone being enough.
                If Ann_DialogResult = NTFSManagerCommon.ScanProfileDialogResultEnum.spDialogResultApply Or Abln_Applyprofile Then
                    ' Repaints the form before the tree is re-profiled.
                    Me.Refresh()
                    'Show the sticky notes for the computers selected in the profile
                    ApplyScanProfileToTree(Me, tvwEnterprise, ScanProfileName, AStr_ProfileName, Abln_Applyprofile, AStr_ErrMsg)

                End If
            Case "clearprofile"
                ' Clearing runs only when a profile name is stored. It passes Nothing as the new
                ' profile name, with the flag True.
                If Not IsNothing(ScanProfileName) Then
                    ApplyScanProfileToTree(Me, tvwEnterprise, ScanProfileName, Nothing, True, AStr_ErrMsg)
                End If

        End Select

    End Sub

    Private Sub frmResources_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        ' FormActivate runs first with the category key, then the main form's View Tree menu is
        ' enabled while this form is active.
        FormActivate(Me, C_STR_RESOURCE_NAME)
        MainForm.MnuViewTree.Enabled = True
    End Sub
    Private Sub frmResources_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        ' Extracts the modifier bits by dividing KeyData by &H10000. For example Shift+F5
        ' (&H10074) gives 1 and Ctrl+F5 gives 2.
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        ' Every key is forwarded to RefreshData before the Enter check, so Enter pressed in the
        ' find box reaches both RefreshData and SearchData.
        RefreshData(KeyCode, NTFSManagerCommon.SourceControlEnum.SourceControlNothing)

        ' And evaluates both sides, so a search runs only when the key is Enter and txtFind has
        ' focus.
        If KeyCode = System.Windows.Forms.Keys.Enter And txtFind.Focused Then
            SearchData(txtFind.Text.Trim(), Grd1)
            Exit Sub
        End If


    End Sub

    Private Sub frmResources_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' With Resume Next, a failing step is skipped and loading continues with the next
        ' statement, so later layout and tree filling still run.
        On Error Resume Next

        mbln_IsActive = True


        GDt_TreeLastRefresh = Now
        ' 300 twips is 300/1440 of an inch, which is 20 pixels at 96 dpi.
        fraBanner.Height = TwipsToPixelsY(300)
        Dim bitmap As System.Drawing.Bitmap
        Call InitializeDataGridView(Grd1, False)

        ' The status panel is shown only when the preselected node carries the "greencomputer"
        ' image key.
        If tvwEnterprise.SelectedNode IsNot Nothing Then
            If tvwEnterprise.SelectedNode.ImageKey = "greencomputer" Then
                StatusPanel.Visible = True
            Else : StatusPanel.Visible = False
            End If
        Else : StatusPanel.Visible = False

        End If

        SetDataHandler(Me, C_STR_RESOURCE_NAME)

        ' The table check is chosen by the backend type, MDB or SQL. Any other backend skips it.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            GObj_DataHandler.CheckDb(".")
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            GObj_DataHandler.CheckSQLDBTables(".")
        End If

        bitmap = MainForm.ImgToolBar.Images("resources")
        GSin_OldPannelPosition = PannelRes.Left

        ' InStr returns 0 when "T" is absent, so the marker is appended only once however often
        ' the form loads.
        If (InStr(Me.Tag, "T")) = 0 Then
            Me.Tag = Me.Tag & "T"
        End If
        Call SetImages(Me, MainForm.ImageList16x16Bmp)
        Call SetToolBarButtonsImage(tbrTools, MainForm.img16by16)

        ' Removes all grid columns before the tree is filled, so nothing from an earlier listing
        ' remains.
        Grd1.ColumnCount = 0

        Call FillTreeWithDomainsEX(tvwEnterprise, False, True, "computers", False)
        GDt_TreeLastRefresh = TreeLastRefreshed
        ' Called directly because setting up the initial tab does not raise SelectedIndexChanged.
        ' This runs SetTabSel and, if a node is selected, NodeClicked.
        tabMode_SelectedIndexChanged(tabMode, New System.EventArgs())

        ' Selecting a different page here raises SelectedIndexChanged again, which loads the grid
        ' for the requested tab.
        If Not ISEmpty(mstr_SelectedTab) Then
            tabMode.SelectedTab = tabMode.TabPages(mstr_SelectedTab)

        End If


        GI_ActiveWindows = GI_ActiveWindows + 1


        ' When the action pane timer is enabled, the pane width less tbAction's width and 3 pixels
        ' is added. For example, with a parent 1200 wide the base width is 1200 - 200 = 1000.
        If MainForm.tmrAction.Enabled = True Then
            Me.Width = Me.Parent.DisplayRectangle.Width - Me.Parent.DisplayRectangle.Width / 6 + MainForm.fraActionPane.Width - MainForm.tbAction.Width - 3
        Else : Me.Width = Me.Parent.DisplayRectangle.Width - Me.Parent.DisplayRectangle.Width / 6
        End If

        ' The height is two thirds of the parent area, for example 900 - 300 = 600.
        Me.Height = Me.Parent.DisplayRectangle.Height - Me.Parent.DisplayRectangle.Height / 3


    End Sub

    Private Sub frmResources_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Cancel starts from the incoming value, so an earlier cancel is kept, and closing is
        ' refused while Processing is True.
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        If Processing Then Cancel = True
        eventArgs.Cancel = Cancel

    End Sub

    Private Sub frmResources_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        If mbln_IsActive Then
        End If
    End Sub

    Private Sub frmResources_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' FormUnLoad does the shared teardown once the form has closed.
        FormUnLoad()
    End Sub

#End Region

    Private Sub frmResources_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        On Error Resume Next

        ' Continues only on the Folders or Files tab and does nothing after the check.
        If Not (GObj_DataHandler.GStr_Tab = "Resources-Folders" Or GObj_DataHandler.GStr_Tab = "Resources-Files") Then
            Exit Sub
        End If

    End Sub

    Private Sub tabMode_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        On Error Resume Next

    End Sub

    Private Sub ArrangeControl(ByRef ctl As System.Windows.Forms.Control, ByRef x As Single, ByRef y As Single)
    End Sub

    Private Sub tabMode_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tabMode.SelectedIndexChanged


        On Error Resume Next

        ' If user cancel the enumeration,while clicking on another tab it should stop the enumeration
        ReleaseCapture()

        ' Records the newly selected tab for the category before the grid is reloaded.
        SetTabSel(Me, C_STR_RESOURCE_NAME, False)


        ' Reloads the grid for the current node so its content follows the new tab. With no node
        ' selected the grid is left as it is.
        If Not tvwEnterprise.SelectedNode Is Nothing Then
            NodeClicked(Me, False, ReportDate, ReportStatus, False)
        End If


    End Sub

    Private Sub MoveControl(ByRef ctl As System.Windows.Forms.Control, ByRef x As Single, ByRef y As Single)
    End Sub

    Private Sub ScaleControl(ByRef ctl As System.Windows.Forms.Control, ByRef x As Single, ByRef y As Single)
    End Sub


#End Region

#Region "TreeView Events"

    Private Sub tvwEnterprise_MouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwEnterprise.MouseDown
        'Check if it is popup menu invocation
        If eventArgs.Button = System.Windows.Forms.MouseButtons.Right Then
            ' Focus moves to the tree first, and the menu is configured for "Tv" before it is
            ' attached and shown at the click point.
            tvwEnterprise.Focus()
            SetContextMenuFor("Tv")
            Me.tvwEnterprise.ContextMenuStrip = ResourceContextMenu
            tvwEnterprise.ContextMenuStrip.Show(tvwEnterprise, New Point(eventArgs.X, eventArgs.Y))
        End If
    End Sub

    ''' <summary>
    ''' Domain children are filled lazily on first expansion. A first child with the "torch" image
    ''' key marks a domain that has not been enumerated yet.
    ''' </summary>
    Private Sub tvwEnterprise_AfterExpand(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterExpand
        'If a domain node is expanded for the first time, then this event will be triggered
        Dim pnod_Node As System.Windows.Forms.TreeNode
        pnod_Node = eventArgs.Node 'Get the node that has been expanded

        ' Nodes with the "net" image key are never filled here.
        If pnod_Node.ImageKey = "net" Then Exit Sub
        'If the server is already enumerated, then return
        If pnod_Node.FirstNode.ImageKey = "torch" Then 'The torch node is added as a dummy node to display + sign

            MainForm.MessageLabel.Text = "Searching servers in '" + pnod_Node.Text + "' domain..."

            ' With no scan profile the whole domain is enumerated. Otherwise only the computers of
            ' the profile are loaded under the node.
            If IsNothing(ScanProfileName) Then

                FillTreeWithComputersEX(tvwEnterprise, pnod_Node, True, "greencomputer", "", True)

            Else

                LoadComputersForProfile(ScanProfileName, tvwEnterprise, pnod_Node, True, "greencomputer")

            End If

            ' Pending messages are processed before the status text is cleared.
            Application.DoEvents()
            MainForm.MessageLabel.Text = ""
        End If
    End Sub


    Private Sub tvwEnterprise_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterCollapse
        Dim node As System.Windows.Forms.TreeNode = e.Node
        ' Collapsing reuses the click handler with synthetic arguments (MouseButtons.None, zero
        ' clicks), so the collapsed node becomes selected and the grid reloads for it.
        tvwEnterprise_NodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(node, System.Windows.Forms.MouseButtons.None, 0, 0, 0))


        'To show the column header when the selecting the node
        If Grd1.Rows.Count > 0 Then
            StatusPanel.Visible = True
        Else : StatusPanel.Visible = False
        End If
    End Sub


    Private Sub tvwEnterprise_NodeMouseClick(ByVal eventSender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick
        Dim Node As System.Windows.Forms.TreeNode

        Node = e.Node

        ' Setting the selection explicitly before SetNodeSel and NodeClicked ensures both see the
        ' clicked node as the selected one.
        tvwEnterprise.SelectedNode = Node

        SetNodeSel(Node)
        NodeClicked(Me, False, ReportDate, ReportStatus, False)

        ' The status panel is shown only when NodeClicked left rows in the grid.
        If Grd1.Rows.Count > 0 Then
            StatusPanel.Visible = True
        Else : StatusPanel.Visible = False
        End If

    End Sub

#End Region

#Region "Toolbar Events"
    ''' <summary>
    ''' Every toolbar button and popup item is routed here and chosen by Name. Numbered buttons and
    ''' "print" match no case or an empty case, so they do nothing.
    ''' </summary>
    Private Sub tbrTools_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles refreshex.Click, _tbrTools_Button2.Click, preview.Click, _tbrTools_Button4.Click, print.Click, _tbrTools_Button6.Click, export.Click, _tbrTools_Button8.Click, filter.Click, _tbrTools_Button10.Click, customize.Click, _tbrTools_Button12.Click, exportplus.Click, _tbrTools_Button14.Click, printplus.Click, _tbrTools_Button16.Click, favorites.Click, email.Click, MnuPopupRefresh.Click, MnuPopupPreview.Click, MnuPopupCustomize.Click, MnuPopupFilter.Click, MnuPopupExport.Click
        Dim flag As Boolean
        Dim button As System.Windows.Forms.ToolStripItem
        button = eventSender
        ' Any error is logged with this method's name, then Resume ExitHere ends the handler.
        On Error GoTo RTVErrs
        Dim I As Object
        Dim mstr_DomainName As String = String.Empty
        Dim mstr_DomainHostName As String = String.Empty
        Select Case button.Name
            Case "refreshex", "MnuPopupRefresh"
                'Disable all the toolbar,Menu and popup menu items at first for better performance
                DisableToolBarIcons(GObj_DataHandler.GStr_Resource, tbrTools, False)

                ' This reduces to: tree not focused, tabMode visible and tabMode enabled. For
                ' example, with the tree focused the Else branch refreshes with
                ' SourceControlTreeView. If the tree is also hidden or disabled, flag stays False
                ' and nothing is refreshed.
                If Not (tvwEnterprise.Focused OrElse Not tabMode.Visible) And tabMode.Enabled Then
                    tabMode.Focus()
                    flag = True

                    If flag Then
                        RefreshData(Keys.F5, NTFSManagerCommon.SourceControlEnum.SourceControlNothing)
                    End If
                Else
                    If tvwEnterprise.Visible And tvwEnterprise.Enabled Then
                        tvwEnterprise.Focus()
                        flag = True
                    End If

                    If flag Then
                        RefreshData(Keys.F5, NTFSManagerCommon.SourceControlEnum.SourceControlTreeView)
                    End If
                End If

                ' Icons are disabled before the refresh and re-enabled afterwards only when the
                ' grid has rows.
                DisableToolBarIcons(GObj_DataHandler.GStr_Resource, tbrTools, IIf(Grd1.Rows.Count > 0, True, False))

            Case "export", "MnuPopupExport"
                ' The domain and host names are filled through GetDomainHost for the report
                ' header. Export and preview then differ only in the show type, and preview first
                ' calls ShowEvalMessageForPrint.
                GetDomainHost(tvwEnterprise, GObj_DataHandler.GStr_Resource, mstr_DomainName, mstr_DomainHostName)
                ShowReportViewerEX(Me, ReportViewerSQLQuery, ReportDBName, NTFSManagerCommon.ReportViewerShowTypeEnum.ShowExportDialog, "", mstr_DomainName, mstr_DomainHostName, False, ReportDate)

            Case "preview", "MnuPopupPreview"
                ShowEvalMessageForPrint()
                GetDomainHost(tvwEnterprise, GObj_DataHandler.GStr_Resource, mstr_DomainName, mstr_DomainHostName)
                ShowReportViewerEX(Me, ReportViewerSQLQuery, ReportDBName, NTFSManagerCommon.ReportViewerShowTypeEnum.ShowReportViewWindow, "", mstr_DomainName, mstr_DomainHostName, False, ReportDate)

            Case "print"

            Case "filter", "MnuPopupFilter"
                ' The filter dialog is modal, and the reference is cleared once it closes.
                FilterForm.ShowDialog(Me)
                FilterForm = Nothing

            Case "customize", "MnuPopupCustomize"
                CustomViewForm.ShowDialog()
                FilterForm = Nothing

            Case "email"
                GetDomainHost(tvwEnterprise, GObj_DataHandler.GStr_Resource, mstr_DomainName, mstr_DomainHostName)

                ' Email uses the same query, database, domain, host and ReportDate as export.
                EmailReportViewerDataEX(Me, ReportViewerSQLQuery, ReportDBName, "", mstr_DomainName, mstr_DomainHostName, False, False, ReportDate)

        End Select
ExitHere:
        I = Nothing
        Exit Sub
RTVErrs:
        WriteToLog(Err.Number, Err.Description, mcstr_ClassName, "tbrTools_ButtonClick")

        Resume ExitHere
    End Sub

    ''' <summary>
    ''' Runs for each painted cell. Column 0 is always merged. Column 1 is merged only when the
    ''' resource is not "Reports" and the tab is Resources-Folders, Resources-Files or
    ''' Resources-Shares.
    ''' </summary>
    Private Sub Grd1_CellPainting(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles Grd1.CellPainting
        'Merge the cells of the first column that hold the same text
        MergeSelectedRow(eventSender, 0, eventArgs)
        If Grd1.Rows.Count > 0 Then
            StatusPanel.Visible = True
        Else : StatusPanel.Visible = False
        End If

        If eventSender.ColumnCount > 1 Then
            If StartupHelpers.GObj_DataHandler.GStr_Resource <> "Reports" Then

                If eventSender.ColumnCount > 1 Then
                    If GObj_DataHandler.GStr_Tab = "Resources-Folders" Or GObj_DataHandler.GStr_Tab = "Resources-Files" Or GObj_DataHandler.GStr_Tab = "Resources-Shares" Then
                        MergeSelectedRow(eventSender, 1, eventArgs)
                    End If

                End If

            End If


        End If
        ' Makes the last column take up the remaining width, never narrower than 100 pixels.
        Me.Grd1.Columns(Me.Grd1.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Me.Grd1.Columns(Me.Grd1.Columns.Count - 1).MinimumWidth = 100
    End Sub

#End Region

#Region "ListView Events"
    Private Sub Grd1_MouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Grd1.MouseDown
        'Check if it is popup menu invocation
        If eventArgs.Button = System.Windows.Forms.MouseButtons.Right Then
            ' Focus moves to the grid first, and the menu is configured for "Grid" before it is
            ' attached and shown at the click point.
            Grd1.Focus()
            SetContextMenuFor("Grid")
            Me.Grd1.ContextMenuStrip = ResourceContextMenu
            Me.Grd1.ContextMenuStrip.Show(Grd1, New Point(eventArgs.X, eventArgs.Y))
            Grd1.ContextMenuStrip.Close()
        End If
    End Sub

#End Region


#Region "KeyDown Event of Tree view"
    Private Sub tvwSelect_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwEnterprise.KeyDown
        ' KeyData includes the modifiers, so only a plain Enter matches. Shift+Enter does not.
        Dim keyCode As System.Windows.Forms.Keys = eventArgs.KeyData

        If keyCode = System.Windows.Forms.Keys.Enter Then
            ' Reuses the click handler for the selected node as a single left click, so Enter and
            ' clicking load the grid the same way.
            tvwEnterprise_NodeMouseClick(eventSender, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.SelectedNode, System.Windows.Forms.MouseButtons.Left, 1, 0, 0))

        End If
    End Sub
#End Region

#Region "Form Methods"
    Private Sub cmdSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles find.Click
        SearchData(txtFind.Text.Trim(), Grd1)

    End Sub
    'Sets the popup menu items for the tree view ("Tv"), the grid ("Grid") or the main window ("Main")
    Public Sub SetContextMenuFor(ByVal AStr_Type As String, Optional ByVal x As Single = 0, Optional ByVal Y As Single = 0)
        ' A failing menu assignment is skipped and the rest are still set.
        On Error Resume Next
        Dim Abln_SomethingIsSelected As Boolean
        Dim Abln_ResourceIsScanned As Boolean

        ' Rows mean something can be previewed or exported, and columns mean a scan has run. For
        ' example, "Grid" with columns but no rows enables Refresh, Customize and Filter but
        ' disables Preview and Export. For "Tv", Refresh is always enabled and every Grid-only
        ' item is hidden, while "Main" hides Refresh and Sep1 too.
        Abln_SomethingIsSelected = Grd1.RowCount >= 1
        Abln_ResourceIsScanned = Grd1.ColumnCount > 0

        MnuPopupRefresh.Visible = (AStr_Type <> "Main")

        MnuPopupRefresh.Enabled = IIf(AStr_Type = "Tv", True, Abln_ResourceIsScanned)

        MnuPopupSep1.Visible = (AStr_Type <> "Main")

        MnuPopupPreview.Visible = (AStr_Type = "Grid")
        MnuPopupPreview.Enabled = Abln_SomethingIsSelected
        MnuPopupSep2.Visible = (AStr_Type = "Grid")


        MnuPopupCustomize.Visible = (AStr_Type = "Grid")
        MnuPopupCustomize.Enabled = Abln_ResourceIsScanned
        MnuPopupFilter.Visible = (AStr_Type = "Grid")
        MnuPopupFilter.Enabled = Abln_ResourceIsScanned
        MnuPopupSep3.Visible = (AStr_Type = "Grid")

        MnuPopupExport.Visible = (AStr_Type = "Grid")
        MnuPopupExport.Enabled = Abln_SomethingIsSelected
        MnuPopupSep4.Visible = (AStr_Type = "Grid")


    End Sub

    'Opens the scheduled tasks
    Private Sub MnuPopupPowerExport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuPopupPowerExport.Click
        ' Shown modally, so this form waits until the scheduled tasks window closes.
        ScheduledTasksForm.ShowDialog()
    End Sub

    Private Sub tsbmnuAddForest_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            ' The tree is rebuilt only when domain enumeration in the forest is on. In a VB.NET
            ' Catch block the Err object holds the caught exception, which is why it can be
            ' logged.
            If ADConnectionManager.EnumerateDomainsInForest = True Then
                FillTreeWithDomainsEX(tvwEnterprise, False, True, "computers", False)

                GDt_TreeLastRefresh = TreeLastRefreshed

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mcstr_ClassName, "tsbmnuAddForest_Click")
        End Try

    End Sub

    Private Sub tsbAddDomain_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        Try

            If ADConnectionManager.EnumerateDomainsInForest = True Then

                ' Same as adding a forest, except that the second argument to
                ' FillTreeWithDomainsEX is True.
                FillTreeWithDomainsEX(tvwEnterprise, True, True, "computers", False)
                GDt_TreeLastRefresh = TreeLastRefreshed

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mcstr_ClassName, "tsbAddDomain_Click")
        End Try

    End Sub

    Private Sub mnuApplyDomainProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim Str_ProfileName As String = String.Empty
        ' Passes an empty profile name and False.
        ApplyDomainProfile(Str_ProfileName, False)
    End Sub

    Private Sub mnuClearDomainProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ClearDomainProfile(False)
    End Sub

    Private Sub mnuRefreshDomains_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Rebuilds the domain tree and records the new refresh time.
        FillTreeWithDomainsEX(tvwEnterprise, False, True, "computers", False)
        GDt_TreeLastRefresh = TreeLastRefreshed
    End Sub

    Private Sub mnuBindingOptions_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim Str_UserPwd As String = ""
        ' After the binding options are gathered, the tree is refreshed so it reflects them.
        ADConnectionManager.GetBindingOptions(Str_UserPwd, False, Nothing)
        RefreshData(Keys.F5, NTFSManagerCommon.SourceControlEnum.SourceControlTreeView)
    End Sub

    Private Sub cmdAddDomain_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddDomainButton.Click
        Try
            ' Binding options apply only when enumerating through Active Directory. In any other
            ' mode the user is told so and nothing is refreshed.
            If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                Dim Str_UserPwd As String
                Str_UserPwd = ""
                ADConnectionManager.GetBindingOptions(Str_UserPwd, False, Nothing)
                RefreshData(Keys.F5, NTFSManagerCommon.SourceControlEnum.SourceControlTreeView)
            Else
                MessageBox.Show("This option is applicable for enumerating computers in a domain using Active Directory Services.", mGlob.PRODUCT_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mcstr_ClassName, "cmdAddDomain_Click")
        End Try

    End Sub

#End Region


End Class
End Namespace
