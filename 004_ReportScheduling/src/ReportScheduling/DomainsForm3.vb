' Drives a domain report window that opens as an MDI child of the main form and pairs an
' enterprise tree (tvwEnterprise) with a result grid (Grd1) under a tab control. Callers set the
' public properties, such as report date, status, SQL query, database name and starting tab,
' before the form loads; the export, preview and email actions later pass them on to the report
' helpers. Load prepares the grid, registers the shared data handler, checks the back-end
' database, fills the tree and then runs the tab-change logic, which asks NodeClicked to load the
' grid for the selected node. Activated refills the tree only when the shared TreeLastRefreshed
' stamp has moved past the copy kept in GDt_TreeLastRefresh. The toolbar buttons and popup menu
' items share one click handler that dispatches on each item's Name.
Imports NTFSManagerCommon.mGlob
Imports NTFSManagerCommon
Namespace ReportScheduling
Partial Friend Class DomainsForm3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds PannelRes.Left as it was captured during Load.
    ''' </summary>
    Public GSin_OldPannelPosition As Single '//Variable introduced to resize the report viewer window
    ''' <summary>
    ''' Passed as the form name to WriteToLog by every error path in this form.
    ''' </summary>
    Private Const Mstr_CurrentForm As String = "frmDomains"
    ''' <summary>
    ''' Copy of the shared TreeLastRefreshed stamp taken at the last tree fill; when the two differ,
    ''' Activated rebuilds the tree and reloads the grid.
    ''' </summary>
    Public GDt_TreeLastRefresh As Date

    Private PbIsMinimized As Boolean

    Dim PStr_ScanProfileName As String

    ''' <summary>
    ''' Passed to SetDataHandler and SetTabSel. LoadTreeOrProfiles compares it with
    ''' GObj_DataHandler.GStr_Resource to choose report mode.
    ''' </summary>
    Private Const PStr_MainResource As String = "Domains"

    Dim PStr_Prefix As String

    Dim PStr_SQLQuery As String

    Dim PStr_DBName As String

    Dim PStr_SelectedTab As String

    ''' <summary>
    ''' Starts empty rather than Nothing, so NodeClicked, ShowReportViewerEX and
    ''' EmailReportViewerDataEX get a string even when the caller never sets ReportDate.
    ''' </summary>
    Dim PStr_ReportDate As String = String.Empty

    ''' <summary>
    ''' Starts empty for the same reason; ReportStatus is passed unchanged to every NodeClicked
    ''' call.
    ''' </summary>
    Dim PStr_ReportStatus As String = String.Empty

    ''' <summary>
    ''' MdiParent is set after InitializeComponent, so in Load, Me.Parent is the main form's MDI
    ''' client area that the sizing code measures.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        MdiParent = My.Forms.MainForm
    End Sub

#Region "EndUser Defined Properties"

    Public Property ReportStatus() As String
        Get
            Return PStr_ReportStatus
        End Get
        Set(ByVal Status As String)
            PStr_ReportStatus = Status
        End Set
    End Property

    Public Property ReportDate() As String
        Get
            Return PStr_ReportDate
        End Get
        Set(ByVal Value As String)
            PStr_ReportDate = Value
        End Set
    End Property

    Public Property ScanProfileName() As String
        Get
            Return PStr_ScanProfileName
        End Get
        Set(ByVal Value As String)
            PStr_ScanProfileName = Value
        End Set
    End Property

    Public ReadOnly Property ResourceCategoryName() As String
        Get
            Return PStr_MainResource
        End Get
    End Property

    Private PSht_ScanOption As Short


    Public Property ScanOption() As Short
        Get
            Return PSht_ScanOption
        End Get
        Set(ByVal Value As Short)
            PSht_ScanOption = Value
        End Set
    End Property

    Private PBo_IsCancelled As Boolean

    Public Property IsCancelled() As Boolean
        Get
            Return PBo_IsCancelled
        End Get
        Set(ByVal value As Boolean)
            PBo_IsCancelled = value
        End Set
    End Property


    Public Property ReportHeaderName() As String
        Get
            Return PStr_Prefix
        End Get
        Set(ByVal value As String)
            PStr_Prefix = value
        End Set
    End Property


    ''' <summary>
    ''' The export, preview and email actions pass this query and ReportDBName directly to the
    ''' report viewer helpers, so both must be set before those actions are used.
    ''' </summary>
    Public Property ReportViewerSQLQuery() As String
        Get
            Return PStr_SQLQuery
        End Get
        Set(ByVal value As String)
            PStr_SQLQuery = value
        End Set
    End Property

    Public Property ReportDBName() As String
        Get
            Return PStr_DBName
        End Get
        Set(ByVal value As String)
            PStr_DBName = value
        End Set
    End Property


    ''' <summary>
    ''' Read only once, in Load. The value must be a tab page's Name, because Load looks it up with
    ''' TabPages.Item; an empty value keeps the designer's default tab.
    ''' </summary>
    Public Property SelectedTabNameFromAP() As String
        Get
            Return PStr_SelectedTab
        End Get
        Set(ByVal value As String)
            PStr_SelectedTab = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Runs every time the window becomes active. SetDataHandler re-points the shared handler at
    ''' this form each time, while the tree rebuild and the NodeClicked reload run only when another
    ''' part of the program has refreshed the tree since this form last filled it.
    ''' </summary>
    Private Sub frmDomains_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        If GDt_TreeLastRefresh <> TreeLastRefreshed Then
            FillTreeWithDomainsEX(tvwEnterprise, True, True, "computers", False)
            GDt_TreeLastRefresh = TreeLastRefreshed
            NodeClicked(Me, True, ReportDate, ReportStatus, True)
        End If
        SetDataHandler(Me, PStr_MainResource)
        SetStatus()
        My.Forms.MainForm.MnuViewTree.Enabled = True
    End Sub
    Private Sub frmDomains_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim j As Short = eventArgs.KeyCode
        ' Modifier flags start at bit 16 (Shift &H10000, Control &H20000, Alt &H40000), so integer
        ' division by &H10000 leaves 1, 2 or 4 combined. For example, Ctrl+F5 gives &H20074 \
        ' &H10000 = 2.
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        ' Keys.F5 is 116, the same literal the toolbar refresh passes to RefreshData. Enter runs a
        ' search only while txtFind has focus.
        If (j = System.Windows.Forms.Keys.F5) Then
            RefreshData(j, NTFSManagerCommon.SourceControlEnum.SourceControlNothing)
        End If
        If (j = System.Windows.Forms.Keys.Enter) And txtFind.Focused Then
            SearchData(txtFind.Text.Trim, Grd1)
        End If
    End Sub

    ''' <summary>
    ''' The steps run in order: the grid is initialised and the data handler registered before the
    ''' tree fill, and the tree is filled before the tab selection, because the tab handler calls
    ''' NodeClicked only when a node is selected.
    ''' </summary>
    Private Sub frmDomains_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        PbIsMinimized = True

        GDt_TreeLastRefresh = Now

        lblBanner.Text = "Generated on:"

        StatusLabel.Text = "Status:"

        FilterLabel.Text = "Filter:"

        InitializeDataGridView(Grd1, False)

        SetDataHandler(Me, PStr_MainResource)

        ' Only the MDB and SQL back ends get a schema check; any other BackEndDatabase value skips
        ' both calls.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            StartupHelpers.GObj_DataHandler.CheckDb(".")
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            StartupHelpers.GObj_DataHandler.CheckSQLDBTables(".")
            StartupHelpers.GObj_DataHandler.CheckSQLDBTables(".")
        End If

        '----Load Resource Icons
        Dim LobjSysBmp As Bitmap = My.Forms.MainForm.ImgToolBar.Images("domains")

        '//LPanel assigned to the New variable introduced to resize the report viewer window
        GSin_OldPannelPosition = Me.PannelRes.Left

        ' InStr returns 0 when "T" is absent, so the marker is appended at most once. A Nothing
        ' Tag concatenates to just "T".
        If InStr(Me.Tag, "T") = 0 Then
            Me.Tag = Me.Tag & "T"
        End If

        SetImages(Me, My.Forms.MainForm.ImageList16x16Bmp)

        SetToolBarButtonsImage(tbrTools, My.Forms.MainForm.img16by16)

        ' Clears any columns so the grid starts empty before the tree fill and node reload fill
        ' it.
        Grd1.ColumnCount = 0

        FillTreeWithDomainsEX(tvwEnterprise, True, True, "computers", False)
        GDt_TreeLastRefresh = TreeLastRefreshed

        If Not ISEmpty(PStr_SelectedTab) Then
            tabMode.SelectedTab = tabMode.TabPages.Item(PStr_SelectedTab)
        End If
        ' Called directly because SelectedIndexChanged fires only when the index actually changes;
        ' this runs the SetTabSel and NodeClicked path even when the tab stays on its default.
        tabMode_SelectedIndexChanged(tabMode, New EventArgs())
        GI_ActiveWindows += 1

        ' Width is five sixths of the MDI client width, widened by the action pane minus tbAction
        ' and 3 pixels while tmrAction runs. For a 1200 client, 1200 - 200 = 1000; with a 250 pane
        ' and a 24 tbAction that gives 1000 + 250 - 24 - 3 = 1223.
        If My.Forms.MainForm.tmrAction.Enabled Then
            Me.Width = (Me.Parent.DisplayRectangle.Width - (Me.Parent.DisplayRectangle.Width / 6)) + (My.Forms.MainForm.fraActionPane.Width) - My.Forms.MainForm.tbAction.Width - 3
        Else
            Me.Width = (Me.Parent.DisplayRectangle.Width - (Me.Parent.DisplayRectangle.Width / 6))
        End If
        ' Height is two thirds of the client height, so 900 gives 900 - 300 = 600. The Double
        ' result is rounded when assigned to Height.
        Me.Height = (Me.Parent.DisplayRectangle.Height - (Me.Parent.DisplayRectangle.Height / 3))
        ' Expects FillTreeWithDomainsEX to have left a node selected, since ImageKey is read from
        ' SelectedNode. The status table appears only for the "computers" and "domainerror" icon
        ' keys.
        If (tvwEnterprise.SelectedNode.ImageKey = "computers") Or (tvwEnterprise.SelectedNode.ImageKey = "domainerror") Then
            Me.StatusTable.Visible = True
        Else
            Me.StatusTable.Visible = False
        End If
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' While the shared Processing flag is True, the close is refused; otherwise whatever Cancel
    ''' value arrived is kept.
    ''' </summary>
    Private Sub frmDomains_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        If (Processing) Then Cancel = True
        eventArgs.Cancel = Cancel
    End Sub
    Private Sub frmDomains_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize
        If (PbIsMinimized) Then
        End If
    End Sub

    Private Sub frmDomains_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Call FormUnLoad()
    End Sub

    Private Sub frmDomains_Layout(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
    End Sub

    Private Sub frmDomains_ParentChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

    End Sub
    Private Sub SetArrange(ByRef ctlFormArrg As Control, ByRef StrA As Single, ByRef StrB As Single)
    End Sub

    ''' <summary>
    ''' Capture is released before the tab switch. The guard keeps NodeClicked from running when the
    ''' tree has no selection, which can happen before the tree is first filled.
    ''' </summary>
    Private Sub tabMode_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tabMode.SelectedIndexChanged
        ReleaseCapture()
        SetTabSel(Me, PStr_MainResource, False)


        If tvwEnterprise.SelectedNode IsNot Nothing Then
            NodeClicked(Me, False, ReportDate, ReportStatus, False)
        End If
    End Sub

    Private Sub SetSplitPannel(ByRef ctlFormArrg As Control, ByRef StrA As Single, ByRef StrB As Single)
    End Sub
    Private Sub SaveSplitPannel(ByRef ctlFormArrg As Control, ByRef StrA As Single, ByRef StrB As Single)
    End Sub
    Private Sub tvwEnterprise_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwEnterprise.MouseDown
        ' MouseButtons.Left is &H100000 and Right is &H200000, so dividing by &H100000 gives 1 or
        ' 2; 2 selects the right-button branch.
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = Control.ModifierKeys \ &H10000

        If (Button = 2) Then
            '//Added
            tvwEnterprise.Focus()
            ' The tree and the grid share GridContextMenu, so SetContextMenuFor must reset its
            ' items for the tree before every show.
            SetContextMenuFor("Tv")
            tvwEnterprise.ContextMenuStrip = GridContextMenu
            tvwEnterprise.ContextMenuStrip.Show(tvwEnterprise, New Point(eventArgs.X, eventArgs.Y))
        End If
    End Sub

    Private Sub tvwEnterprise_NodeMouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick
        Dim Node As System.Windows.Forms.TreeNode = eventArgs.Node
        ' Sets the selection to the clicked node before SetNodeSel and NodeClicked run. This
        ' handler also serves the Enter key through tvwEnterprise_KeyDown.
        tvwEnterprise.SelectedNode = Node
        SetNodeSel(Node)
        NodeClicked(Me, False, ReportDate, ReportStatus, False)
        ' Checked after NodeClicked, so the status table follows the grid as it was just reloaded.
        If Grd1.Rows.Count > 0 Then
            Me.StatusTable.Visible = True
        Else
            Me.StatusTable.Visible = False
        End If
    End Sub

    '---------------Tool Bar buttons click Event---------------

    Private Sub tbrTools_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles refreshex.Click, _tbrTools_Button2.Click, preview.Click, _tbrTools_Button4.Click, print.Click, _tbrTools_Button6.Click, export.Click, _tbrTools_Button8.Click, filter.Click, _tbrTools_Button10.Click, customize.Click, email.Click, ToolStripSeparator4.Click, ToolStripSeparator3.Click, ToolStripButton2.Click, ToolStripSeparator2.Click, ToolStripButton1.Click, MnuPopupRefresh.Click, MnuPopupPreview.Click, MnuPopupCustomize.Click, MnuPopupFilter.Click, MnuPopupExport.Click
        Dim ClickStatus As Boolean
        Dim LBo_ToolsDisabled As Boolean = False
        Dim button As ToolStripItem = eventSender
        ' Any error jumps to L1, which logs it, re-enables the toolbar if this call had disabled
        ' it, and leaves through L0.
        On Error GoTo L1
        '------------------------local variables-------------------------
        Dim LStr_DomainHostName As String = String.Empty

        Dim LSrc_DataProvider As String = String.Empty

        ' A toolbar button and its matching popup item share each Case by Name; a clicked
        ' separator or any other item matches no Case and does nothing.
        Select Case button.Name
            Case "refreshex", "MnuPopupRefresh"
                DisableToolBarIcons(GObj_DataHandler.GStr_Resource, tbrTools, False)
                LBo_ToolsDisabled = True
                ' Reduces to: tree not focused, and tabMode visible and enabled. Then the grid
                ' side refreshes with no source control; otherwise the tree is refreshed as the
                ' source, but only when the tree is visible and enabled.
                If (Not (tvwEnterprise.Focused OrElse Not Me.tabMode.Visible)) And Me.tabMode.Enabled Then
                    tabMode.Focus()
                    ClickStatus = True
                    If ClickStatus Then
                        Call RefreshData(116, NTFSManagerCommon.SourceControlEnum.SourceControlNothing)
                    End If
                Else
                    If (tvwEnterprise.Visible = True) And (tvwEnterprise.Enabled = True) Then
                        tvwEnterprise.Focus()
                        ClickStatus = True
                    End If
                    If ClickStatus Then
                        Call RefreshData(116, NTFSManagerCommon.SourceControlEnum.SourceControlTreeView)
                    End If
                End If

                ' The toolbar comes back enabled only when the refresh left rows in the grid.
                DisableToolBarIcons(GObj_DataHandler.GStr_Resource, tbrTools, IIf(Grd1.Rows.Count > 0, True, False))

            Case "export", "MnuPopupExport"
                ' GetDomainHost supplies the host name and data provider strings that the report
                ' viewer call then receives. Export and preview differ only in the show-type
                ' value.
                GetDomainHost(tvwEnterprise, GObj_DataHandler.GStr_Resource, LStr_DomainHostName, LSrc_DataProvider)
                ShowReportViewerEX(Me, ReportViewerSQLQuery, ReportDBName, NTFSManagerCommon.ReportViewerShowTypeEnum.ShowExportDialog, "", LStr_DomainHostName, LSrc_DataProvider, False, ReportDate)

            Case "preview", "MnuPopupPreview"
                ShowEvalMessageForPrint()
                GetDomainHost(tvwEnterprise, GObj_DataHandler.GStr_Resource, LStr_DomainHostName, LSrc_DataProvider)
                ShowReportViewerEX(Me, ReportViewerSQLQuery, ReportDBName, NTFSManagerCommon.ReportViewerShowTypeEnum.ShowReportViewWindow, "", LStr_DomainHostName, LSrc_DataProvider, False, ReportDate)
            Case "print"

            Case "filter", "MnuPopupFilter"
                ' Opened modally with this form as owner; the dialog finishes before the reference
                ' is dropped.
                Dim Lfrm_Filter As New FilterForm
                Lfrm_Filter.ShowDialog(Me)
                Lfrm_Filter = Nothing

            Case "customize", "MnuPopupCustomize"
                My.Forms.CustomViewForm.ShowDialog()
                ' Assigning Nothing to a My.Forms default instance disposes it, so the next access
                ' creates a fresh CustomViewForm.
                My.Forms.CustomViewForm = Nothing

            Case "email"
                GetDomainHost(tvwEnterprise, GObj_DataHandler.GStr_Resource, LStr_DomainHostName, LSrc_DataProvider)
                EmailReportViewerDataEX(Me, ReportViewerSQLQuery, ReportDBName, "", LStr_DomainHostName, LSrc_DataProvider, False, False, ReportDate)
        End Select

L0:
        Exit Sub
L1:
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, Mstr_CurrentForm, "tbrTools_ButtonClick")
        If LBo_ToolsDisabled Then
            LBo_ToolsDisabled = False
            DisableToolBarIcons(GObj_DataHandler.GStr_Resource, tbrTools, IIf(Grd1.Rows.Count > 0, True, False))
        End If
        Resume L0
    End Sub

#Region "Grid events"

    ''' <summary>
    ''' Runs for every painted cell, so it keeps the status table in step with the row count on each
    ''' repaint.
    ''' </summary>
    Private Sub Grd1_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles Grd1.CellPainting
        If Grd1.Rows.Count > 0 Then
            Me.StatusTable.Visible = True
        Else
            Me.StatusTable.Visible = False
        End If

        '----------------------------------------------------------------------------------------------------
        Call MergeSelectedRow(sender, 0, e)
        If sender.ColumnCount > 1 Then
            If GObj_DataHandler.GStr_Resource <> "Reports" Then
                If sender.ColumnCount > 1 Then
                    If GObj_DataHandler.GStr_Tab = "Domains-Shares" Then
                        Call MergeSelectedRow(sender, 1, e)
                    End If
                End If
                If sender.ColumnCount > 2 Then
                    If GObj_DataHandler.GStr_Tab = "Domains-Shares" Then
                        Call MergeSelectedRow(sender, 2, e)
                    End If
                End If
            Else
                If sender.ColumnCount >= 1 Then
                End If
            End If
        End If

        ' Reapplied on each paint so the last column, whichever it is after a reload, fills the
        ' remaining width but never shrinks below 100 pixels.
        Grd1.Columns(Grd1.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Grd1.Columns(Grd1.Columns.Count - 1).MinimumWidth = 100
    End Sub
    Private Sub Grd1_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Grd1.MouseDown
        If (eventArgs.Button = Windows.Forms.MouseButtons.Right) Then
            '//Added
            Grd1.Focus()
            ' "Grid" shows the preview, customize, filter and export items that the tree menu
            ' hides.
            SetContextMenuFor("Grid")
            Grd1.ContextMenuStrip = GridContextMenu
            Grd1.ContextMenuStrip.Show(Grd1, New Point(eventArgs.X, eventArgs.Y))
            Grd1.ContextMenuStrip.Close()
        End If
    End Sub

    Private Sub tvwEnterprise_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwEnterprise.KeyDown
        ' KeyData must equal Enter exactly, so Shift+Enter or Ctrl+Enter do not match. The key
        ' press replays the node click for the current selection with a synthetic left click at
        ' 0,0.
        If e.KeyData = Keys.Enter Then
            tvwEnterprise_NodeMouseClick(sender, New TreeNodeMouseClickEventArgs(tvwEnterprise.SelectedNode, Windows.Forms.MouseButtons.Left, 1, 0, 0))
        End If
    End Sub
#End Region

    Private Sub find_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles find.Click
        ' Runs the same trimmed search that Enter in txtFind triggers.
        SearchData(txtFind.Text.Trim, Grd1)
    End Sub

    Private Sub lblStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub LoadTreeOrProfiles(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ProfileName As String = String.Empty
        Dim LBo_ReportMode As Boolean = False

        ' Report mode is on only when the shared handler's resource is "Domains"; in that mode
        ' ProfileName stays Nothing and the full tree is filled.
        If GObj_DataHandler.GStr_Resource = PStr_MainResource Then
            LBo_ReportMode = True
        Else
            LBo_ReportMode = False
        End If

        ProfileName = Nothing

        If LBo_ReportMode = False Then
            ProfileName = Me.ScanProfileName
        End If
        ' Outside report mode, a non-empty ScanProfileName loads only that profile's domains; an
        ' empty one falls back to the full tree.
        If (ISEmpty(ProfileName)) Then
            Call FillTreeWithDomainsEX(tvwEnterprise, LBo_ReportMode, True, "computers", True)
        Else
            Call LoadDomainsForProfile(ProfileName, tvwEnterprise, LBo_ReportMode, True, "computers")
        End If
    End Sub

    Private Sub frmDomains_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
    End Sub

    Public Sub SetContextMenuFor(ByVal AStr_Type As String, Optional ByVal x As Single = 0, Optional ByVal Y As Single = 0)
        Dim LBo_HasRcdTv As Boolean
        Dim LBo_HasRcdGd As Boolean
        ' Each visibility or enabled assignment that fails is skipped, and the next one still
        ' runs.
        On Error Resume Next

        LBo_HasRcdTv = (Grd1.RowCount >= 1)
        LBo_HasRcdGd = (Grd1.ColumnCount > 0)


        ' "Main" hides Refresh and its separator. "Tv" keeps Refresh always enabled and hides the
        ' grid items. "Grid" shows every item and enables Refresh only when the grid has columns.
        MnuPopupRefresh.Visible = (AStr_Type <> "Main")
        MnuPopupRefresh.Enabled = IIf(AStr_Type = "Tv", True, LBo_HasRcdGd)

        MnuPopupSep1.Visible = (AStr_Type <> "Main")

        MnuPopupPreview.Visible = (AStr_Type = "Grid")
        ' Preview and export need at least one grid row, while customize and filter need only
        ' columns.
        MnuPopupPreview.Enabled = LBo_HasRcdTv

        MnuPopupSep2.Visible = (AStr_Type = "Grid")
        MnuPopupCustomize.Visible = (AStr_Type = "Grid")
        MnuPopupCustomize.Enabled = LBo_HasRcdGd

        MnuPopupFilter.Visible = (AStr_Type = "Grid")
        MnuPopupFilter.Enabled = LBo_HasRcdGd

        MnuPopupSep3.Visible = (AStr_Type = "Grid")
        MnuPopupExport.Visible = (AStr_Type = "Grid")
        MnuPopupExport.Enabled = LBo_HasRcdTv
        MnuPopupSep4.Visible = (AStr_Type = "Grid")
    End Sub

    Private Sub MnuPopupPowerExport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuPopupPowerExport.Click
        ' Opens ScheduledTasksForm modally, blocking this window until it closes.
        My.Forms.ScheduledTasksForm.ShowDialog()
    End Sub


    Private Sub PbGetDCINENT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub tsbAddDomain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' The tree is rebuilt only when the forest enumeration reports success. Updating the
            ' stamp afterwards stops Activated from rebuilding it again.
            If (ADConnectionManager.EnumerateDomainsInForest()) Then

                FillTreeWithDomainsEX(tvwEnterprise, True, True, "computers", False)
                GDt_TreeLastRefresh = TreeLastRefreshed

            End If

        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, Mstr_CurrentForm, "tsbAddDomain.Click")
        End Try
    End Sub

    Private Sub ApplyProfileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ApplyDomainProfile(String.Empty, False)
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, Mstr_CurrentForm, "ApplyProfileToolStripMenuItem_Click")
        End Try
    End Sub

    Private Sub ClearProfileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ClearDomainProfile(False)
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, Mstr_CurrentForm, "ClearProfileToolStripMenuItem_Click")
        End Try
    End Sub

    Private Sub CreateProfileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        FillTreeWithDomainsEX(tvwEnterprise, True, True, "computers", False)
        GDt_TreeLastRefresh = TreeLastRefreshed
    End Sub

    Private Sub tsbAddComputer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call NTFSManagerCommon.ADConnectionManager.GetBindingOptions("", False, Nothing)
        RefreshData(116, NTFSManagerCommon.SourceControlEnum.SourceControlTreeView)
    End Sub

    Private Sub cmdAddDomain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddDomainButton.Click
        Try
            ' Binding options are requested and the tree refreshed only in EnumerationMode 1; in
            ' any other mode, only an information message is shown.
            If (ADConnectionManager.EnumerationMode = 1) Then

                Call ADConnectionManager.GetBindingOptions("", False, Nothing)
                RefreshData(116, NTFSManagerCommon.SourceControlEnum.SourceControlTreeView)

            Else

                MessageBox.Show("This option is applicable for enumerating computers in a domain using Active Directory Services.", PRODUCT_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, Mstr_CurrentForm, "cmdAddDomain_Click")
        End Try
    End Sub

    Private Sub spltReportContainer_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ReportSplitContainer.Resize

    End Sub

    '//The following procedures are introduced to the unwanted flickering of report viewer window
    '//while resizing or splitter moving
    Private Sub spltReportContainer_Paint(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        tabMode.Refresh()
    End Sub
    Private Sub spltReportContainer_Panel2_Paint(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        tabMode.Refresh()
    End Sub
    Private Sub spltReportContainer_SplitterMoved(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.SplitterEventArgs) Handles ReportSplitContainer.SplitterMoved
        ' Repaints the tab control after the report splitter moves.
        tabMode.Refresh()
    End Sub
    Private Sub SplitContainer2_SplitterMoved(ByVal sender As System.Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles TreeSplitContainer.SplitterMoved
        ' Repaints the tab control after the tree splitter moves.
        tabMode.Refresh()
    End Sub
End Class
End Namespace
