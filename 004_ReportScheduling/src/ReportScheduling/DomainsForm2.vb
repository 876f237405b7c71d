' Hosts a domain report window as an MDI child of the main form, where the domain tree
' tvwEnterprise decides what the grid Grd1 shows and a toolbar and context menu act on the
' selected node or grid. Load points the shared GObj_DataHandler at the Domains section, checks
' the back-end database, fills the tree and replays the tab change so the grid matches the
' starting node. Activated compares GDt_TreeLastRefresh with the shared TreeLastRefreshed stamp
' and rebuilds the tree only when it moved on. The report query, database name and date properties
' are read here and passed to the report viewer and e-mail calls. Closing is refused while the
' shared Processing flag is set.
Option Strict Off
Option Explicit On
Imports NTFSManagerCommon.ADConnectionManager
Imports NTFSManagerCommon.mGlob

Namespace ReportScheduling
Partial Friend Class DomainsForm2 : Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Module name given to WriteToLog by each error handler in this form, so log entries appear
    ''' under this value rather than the class name.
    ''' </summary>
    Private Const C_Module As String = "frmDomains"

    Public GSin_OldPannelPosition As Single

    ''' <summary>
    ''' Stamp of the tree contents this form last loaded. Load, Activated and the add/refresh domain
    ''' handlers set it to TreeLastRefreshed right after filling the tree, so Activated can tell
    ''' whether the tree changed since.
    ''' </summary>
    Public GDt_TreeLastRefresh As Date

    Private BIsCancelled As Boolean

    Private GbytScanOption As Short

    Private BAddingDomains As Boolean

    ' Section for profile
    Private Const C_DomainsSection As String = "Domains"

    ' Hold the profile Name 
    Private GStr_ProfileName As String

    Private GStr_ReportName As String

    ''' <summary>
    ''' SQL text passed unchanged, with ReportDBName and ReportDate, to the preview, export and
    ''' e-mail calls in tbrTools_ButtonClick.
    ''' </summary>
    Private GStr_SQLQuery As String

    Private GStr_ReportDBName As String

    ''' <summary>
    ''' Key of a tab page in tabMode. When it is non-empty at load it picks the starting tab, so it
    ''' must be set before the form loads and must match a page key.
    ''' </summary>
    Private mListSelectedTab As String

    ' Status Report purpose variable
    Private GStr_ReportDate As String = String.Empty

    ''' <summary>
    ''' Starts as an empty string rather than Nothing, like the report date, so the first
    ''' NodeClicked call receives empty text when neither property has been set.
    ''' </summary>
    Private GStr_ReportStatus As String = String.Empty

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
        ' Setting the MDI parent here, before Load, is what lets Load size the form from
        ' Me.Parent.DisplayRectangle; once MdiParent is set, Me.Parent is the main form's MDI
        ' client area.
        MdiParent = My.Forms.MainForm
    End Sub

#Region "Public properties and functions"
    ' Used for uploading 
    Public Property ReportStatus() As String
        Get
            Return GStr_ReportStatus
        End Get
        Set(ByVal Value As String)
            GStr_ReportStatus = Value
        End Set
    End Property

    Public Property ReportDate() As String
        Get
            ' Passed to each NodeClicked call and to every viewer and e-mail call, so the grid and
            ' the generated output use the same report date.
            Return GStr_ReportDate
        End Get
        Set(ByVal Value As String)
            GStr_ReportDate = Value
        End Set
    End Property
    ' To get the profile name
    Public Property ScanProfileName() As String
        Get
            ' Read only by RefreshTreeToolStripMenuItem_Click, which loads this profile's domains
            ' when the data handler's resource is not the Domains section.
            Return GStr_ProfileName
        End Get
        Set(ByVal Value As String)
            GStr_ProfileName = Value
        End Set
    End Property

#Region "ResourceCategoryName"
    Public ReadOnly Property ResourceCategoryName() As String
        Get
            ' Always the Domains section name, the same constant this form passes to
            ' SetDataHandler and SetTabSel and compares with GStr_Resource.
            Return C_DomainsSection
        End Get
    End Property

#End Region
#Region "ScanOption"
    ' This Property holds Scan options setting in options window
    Public Property ScanOption() As Short
        Get
            Return GbytScanOption
        End Get
        Set(ByVal Value As Short)
            GbytScanOption = Value
        End Set
    End Property

    Public Property IsCancelled() As Boolean
        Get
            Return BIsCancelled
        End Get
        Set(ByVal Value As Boolean)
            BIsCancelled = Value
        End Set
    End Property
#End Region

#Region "Indicates the report title for current page"
    Public Property ReportHeaderName() As String
        Get
            Return GStr_ReportName
        End Get
        Set(ByVal Value As String)
            GStr_ReportName = Value
        End Set
    End Property
#End Region

#Region "Set or retrieve the sql command"
    Public Property ReportViewerSQLQuery() As String
        Get
            Return GStr_SQLQuery
        End Get
        Set(ByVal Value As String)
            GStr_SQLQuery = Value
        End Set
    End Property
#End Region

#Region "Set or retrieve the data base name to generate the report"
    Public Property ReportDBName() As String
        Get
            ' Database name sent with ReportViewerSQLQuery to the viewer and e-mail calls.
            Return GStr_ReportDBName
        End Get
        Set(ByVal Value As String)
            GStr_ReportDBName = Value
        End Set
    End Property
#End Region
#Region "SelectedTabNameFromAP"
    ''''' This proberty is used to focus to tab which is selected earlier in Active Page
    Public Property SelectedTabNameFromAP() As String
        Get
            Return mListSelectedTab
        End Get
        Set(ByVal Value As String)
            mListSelectedTab = Value
        End Set
    End Property
#End Region
#End Region

#Region "Form Behavior: Activated / Load / Deactivated / Unload / Resize"

    ''' <summary>
    ''' Runs each time the window gets focus. The tree is rebuilt and the node click replayed only
    ''' when TreeLastRefreshed differs from this form's stamp; right after Load the two match, so
    ''' the first activation does not fill the tree a second time.
    ''' </summary>
    Private Sub DomainsForm2_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If GDt_TreeLastRefresh <> TreeLastRefreshed Then
            FillTreeWithDomainsEX(tvwEnterprise, True, True, "computers", False)
            GDt_TreeLastRefresh = TreeLastRefreshed
            ' Passes True flags, unlike the tab and node-click paths, which pass False, so the
            ' grid is reloaded for the selected node after the rebuild.
            NodeClicked(Me, True, ReportDate, ReportStatus, True)
        End If

        ' Done on every activation, not only after a rebuild, so later calls from this form act on
        ' the Domains section.
        SetDataHandler(Me, C_DomainsSection)
        SetStatus()
        ' Enables the main form's View Tree menu item while this window is active.
        My.Forms.MainForm.MnuViewTree.Enabled = True
    End Sub

    Private Sub DomainsForm2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Short = e.KeyCode
        ' Keys modifier flags are &H10000 (Shift), &H20000 (Control) and &H40000 (Alt), so integer
        ' division by &H10000 yields 1, 2 or 4; for example Ctrl+F5, &H20074, gives 2.
        Dim Shift As Short = e.KeyData \ &H10000

        Select Case KeyCode
            Case System.Windows.Forms.Keys.F5
                RefreshData(KeyCode, NTFSManagerCommon.SourceControlEnum.SourceControlNothing)
        End Select

        ' Uses the same trimmed text and grid as the Find button, so pressing Enter in the box and
        ' clicking Find search alike.
        If KeyCode = System.Windows.Forms.Keys.Enter And txtFind.Focused() Then
            SearchData(txtFind.Text.Trim, Grd1)
        End If

    End Sub

    ''' <summary>
    ''' The order of steps matters: the data handler is set before the database check uses
    ''' GObj_DataHandler, and the tree is filled before the tab change is replayed so NodeClicked
    ''' has a node to work on. The status-panel check reads SelectedNode.ImageKey without a null
    ''' test, so it relies on the fill leaving a node selected.
    ''' </summary>
    Private Sub DomainsForm2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        BAddingDomains = True
        ' A temporary stamp that is replaced with TreeLastRefreshed right after the tree fill
        ' below.
        GDt_TreeLastRefresh = Now()

        lblBanner.Text = "Generated on:"
        LblStatus.Text = "Status:"
        LblFilter.Text = "Filter:"
        InitializeDataGridView(Grd1, False)

        SetDataHandler(Me, C_DomainsSection)

        ' The back-end option chosen in ADConnectionManager decides the check: MDB calls CheckDb,
        ' SQL calls CheckSQLDBTables, and any other value runs neither.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            GObj_DataHandler.CheckDb(".")
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            GObj_DataHandler.CheckSQLDBTables(".")
            GObj_DataHandler.CheckSQLDBTables(".")
        End If

        Dim lIcon As Bitmap = My.Forms.MainForm.ImgToolBar.Images("domains")

        GSin_OldPannelPosition = PannelRes.Left()

        ' InStr returns 0 when the Tag lacks a T, so the marker is appended at most once; an empty
        ' Tag becomes "T".
        If InStr(Me.Tag, "T") = 0 Then
            Me.Tag = Me.Tag & "T"
        End If

        'Set the connectors for the tree
        SetImages(Me, My.Forms.MainForm.ImageList16x16Bmp)

        SetToolBarButtonsImage(tbrTools, My.Forms.MainForm.img16by16)

        'Refresh and set up grid
        Grd1.ColumnCount = 0    'Reset any previous selections
        ' Uses the same arguments as Activated and the refresh handlers, then records
        ' TreeLastRefreshed so the first Activated after load skips the refill.
        FillTreeWithDomainsEX(tvwEnterprise, True, True, "computers", False)
        GDt_TreeLastRefresh = TreeLastRefreshed


        ' Only a non-empty SelectedTabNameFromAP overrides the tab the designer selects.
        If Not ISEmpty(mListSelectedTab) Then
            tabMode.SelectedTab = tabMode.TabPages(mListSelectedTab)
        End If

        ' Called directly because keeping the current tab raises no SelectedIndexChanged, so this
        ' makes sure SetTabSel and NodeClicked run once at load.
        tabMode_SelectedIndexChanged(tabMode, New EventArgs())

        GI_ActiveWindows = GI_ActiveWindows + 1

        If My.Forms.MainForm.tmrAction.Enabled Then
            ' Width is five sixths of the MDI client area, adjusted by the action pane when its
            ' timer runs. For example, a client area 1200 wide gives 1200 - 200 = 1000, plus
            ' fraActionPane.Width - tbAction.Width - 3 when tmrAction is enabled.
            Me.Width = Me.Parent.DisplayRectangle.Width - (Me.Parent.DisplayRectangle.Width / 6) + My.Forms.MainForm.fraActionPane.Width - My.Forms.MainForm.tbAction.Width - 3
        Else
            Me.Width = Me.Parent.DisplayRectangle.Width - Me.Parent.DisplayRectangle.Width / 6
        End If
        'Form Height

        Me.Height = Me.Parent.DisplayRectangle.Height - Me.Parent.DisplayRectangle.Height / 3

        ' Here the status panel follows the node's image key, "computers" or "domainerror"; later
        ' node clicks decide it by whether the grid has rows.
        If tvwEnterprise.SelectedNode.ImageKey = "computers" Or tvwEnterprise.SelectedNode.ImageKey = "domainerror" Then
            PnlStatus.Visible = True
        Else
            PnlStatus.Visible = False
        End If
        Me.Refresh()


        ' The Add Domain button and its strip appear only in Active Directory enumeration mode;
        ' cmdAddDomain_Click2 checks the mode again when clicked.
        If NTFSManagerCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
            CmdAddDomain.Visible = True
            PnlStrip.Visible = True
        Else
            CmdAddDomain.Visible = False
            PnlStrip.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Cancels any close, whatever the reason, while Processing is set; otherwise it keeps the
    ''' cancel value already in e.
    ''' </summary>
    Private Sub DomainsForm2_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim Cancel As Boolean = e.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = e.CloseReason

        If Processing Then
            Cancel = True
        End If
        e.Cancel = Cancel
    End Sub

    Private Sub DomainsForm2_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If BAddingDomains = True Then

        End If
    End Sub

    ''' <summary>
    ''' FormClosed fires only when FormClosing did not cancel, so FormUnLoad never runs while
    ''' Processing blocked the close.
    ''' </summary>
    Private Sub DomainsForm2_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        FormUnLoad()
    End Sub


    Private Sub lblGenerate_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs)
    End Sub

    Private Sub lblReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)


    End Sub

    Private Sub ResizeControl(ByRef M_Controls As System.Windows.Forms.Control, ByRef M_TotWidth As Single, ByRef M_TotHeight As Single)

    End Sub

    ''' <summary>
    ''' Runs on each tab switch and once from Load. SetTabSel records the tab for the Domains
    ''' section, and the grid is reloaded through NodeClicked only when a tree node is selected, so
    ''' an empty tree leaves the grid as it is.
    ''' </summary>
    Private Sub tabMode_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabMode.SelectedIndexChanged
        ReleaseCapture()

        SetTabSel(Me, C_DomainsSection, False)

        If Not tvwEnterprise.SelectedNode Is Nothing Then
            NodeClicked(Me, False, ReportDate, ReportStatus, False)
        End If

    End Sub

#End Region

#Region " Tool strip controls "

    Private Sub ResizeControlSpace(ByRef M_Control As System.Windows.Forms.Control, ByRef M_SpaceWidth As Single, ByRef M_SpaceHeight As Single)

    End Sub

    Private Sub MoveControl(ByRef M_Control As System.Windows.Forms.Control, ByRef M_Left As Single, ByRef M_Top As Single)

    End Sub

#End Region


#Region "Tree View"
    Private Sub tvwEnterprise_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwEnterprise.MouseDown
        ' MouseButtons.Right is &H200000, so dividing by &H100000 gives 2; Left (&H100000) gives 1
        ' and Middle (&H400000) gives 4.
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = Control.ModifierKeys \ &H10000
        'If you right-clicked, open the context menu on the screen position you clicked.
        'Note that we are using the e.X and e.Y coordinates here because
        'e is in the coordinates of the TreeView and Me.MousePosition is
        'in screen coordinates.
        If Button = 2 Then
            'setting focus to tvwEnterprise
            tvwEnterprise.Focus()
            ' "Tv" mode keeps Refresh enabled even when the grid is empty and hides the grid-only
            ' items.
            SetContextMenuFor("Tv")

            '*** Mouse Position of Tree ***
            tvwEnterprise.ContextMenuStrip = MnuContextMenu
            tvwEnterprise.ContextMenuStrip.Show(tvwEnterprise, New Point(eventArgs.X, eventArgs.Y))


        End If

    End Sub

    ''' <summary>
    ''' Sets SelectedNode to the clicked node before NodeClicked reads the selection, then shows the
    ''' status panel only if the reload left rows in the grid.
    ''' </summary>
    Private Sub tvwEnterprise_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick

        Dim Node As System.Windows.Forms.TreeNode

        Node = e.Node

        'set selected context menu
        tvwEnterprise.SelectedNode = Node
        SetNodeSel(Node)

        NodeClicked(Me, False, ReportDate, ReportStatus, False)


        If Grd1.Rows.Count > 0 Then
            PnlStatus.Visible = True
        Else
            PnlStatus.Visible = False
        End If

    End Sub

    Private Sub tvwEnterprise_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwEnterprise.KeyDown
        If e.KeyData = System.Windows.Forms.Keys.Return Then
            ' Return replays a left single click on the selected node, so the keyboard takes the
            ' same path as the mouse.
            tvwEnterprise_NodeMouseClick(sender, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.SelectedNode, System.Windows.Forms.MouseButtons.Left, 1, 0, 0))
        End If
    End Sub

#End Region

    Private Sub cmdFind_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles find.Click

        SearchData(txtFind.Text.Trim, Grd1)

    End Sub

    ''' <summary>
    ''' One handler serves toolbar buttons, separators and context menu items, and it branches on
    ''' the sender's Name, so a renamed control no longer matches any case. Senders such as print or
    ''' the numbered buttons and separators fall through with no action. Errors jump to ErrHandler,
    ''' which logs them and restores the toolbar if a refresh had disabled it.
    ''' </summary>
    Private Sub tbrTools_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles refreshex.Click, _tbrTools_Button2.Click, preview.Click, _tbrTools_Button4.Click, print.Click, _tbrTools_Button6.Click, export.Click, _tbrTools_Button8.Click, filter.Click, _tbrTools_Button10.Click, customize.Click, email.Click, ToolStripSeparator4.Click, ToolStripSeparator3.Click, ToolStripButton2.Click, ToolStripSeparator2.Click, ToolStripButton1.Click, MnuPopupRefresh.Click, MnuPopupPreview.Click, MnuPopupCustomize.Click, MnuPopupFilter.Click, MnuPopupExport.Click

        Dim bl_IsTypeGrid As Boolean
        Dim bl_ToolsDisabled As Boolean
        ' Every sender in the Handles list is a ToolStripItem, so the cast holds for all of them.
        Dim tempObj As ToolStripItem = CType(sender, ToolStripItem)

        On Error GoTo ErrHandler

        Dim lObjResult As Object
        Dim lStrRemoteNode As String = String.Empty
        Dim lStrGrandParentNode As String = String.Empty

        Select Case tempObj.Name
            Case "refreshex", "MnuPopupRefresh"
                ' The toolbar is disabled for the refresh; bl_ToolsDisabled records this so the
                ' error path can restore it.
                DisableToolBarIcons(GObj_DataHandler.GStr_Resource, tbrTools, False)
                bl_ToolsDisabled = True

                ' Refreshes from the grid side when the tree lacks focus and tabMode is visible
                ' and enabled; otherwise it refreshes from the tree. For example, with the tree
                ' focused the else branch runs with SourceControlTreeView, and with the tree
                ' hidden or disabled there no refresh runs at all.
                If Not (tvwEnterprise.Focused OrElse tabMode.Visible = False) And tabMode.Enabled Then
                    tabMode.Focus()
                    bl_IsTypeGrid = True

                    If bl_IsTypeGrid Then
                        RefreshData(Windows.Forms.Keys.F5, NTFSManagerCommon.SourceControlEnum.SourceControlNothing)
                    End If

                Else
                    'Refresh from List
                    If tvwEnterprise.Visible And tvwEnterprise.Enabled Then
                        tvwEnterprise.Focus()
                        bl_IsTypeGrid = True
                    End If
                    If bl_IsTypeGrid Then
                        RefreshData(Windows.Forms.Keys.F5, NTFSManagerCommon.SourceControlEnum.SourceControlTreeView)
                    End If

                End If
                ' Passes True only when the grid has rows, the same value the error path uses.
                DisableToolBarIcons(GObj_DataHandler.GStr_Resource, tbrTools, IIf(Grd1.Rows.Count > 0, True, False))

            Case "export", "MnuPopupExport"
                ' GetDomainHost is given the tree, the current resource and both strings, which
                ' start empty, before they go to the viewer.
                GetDomainHost(tvwEnterprise, GObj_DataHandler.GStr_Resource, lStrRemoteNode, lStrGrandParentNode)
                ShowReportViewerEX(Me, ReportViewerSQLQuery, ReportDBName, NTFSManagerCommon.ReportViewerShowTypeEnum.ShowExportDialog, "", lStrRemoteNode, lStrGrandParentNode, False, ReportDate)

            ' The same call as export except for the window show type, with
            ' ShowEvalMessageForPrint run first.
            Case "preview", "MnuPopupPreview"
                ShowEvalMessageForPrint()
                GetDomainHost(tvwEnterprise, GObj_DataHandler.GStr_Resource, lStrRemoteNode, lStrGrandParentNode)
                ShowReportViewerEX(Me, ReportViewerSQLQuery, ReportDBName, NTFSManagerCommon.ReportViewerShowTypeEnum.ShowReportViewWindow, "", lStrRemoteNode, lStrGrandParentNode, False, ReportDate)

            Case "print"

            Case "filter", "MnuPopupFilter"

                Dim lFrmFilter As New FilterForm

                ' Modal, and disposed as soon as it closes, so each click builds a new FilterForm.
                lFrmFilter.ShowDialog(Me)

                lFrmFilter.Dispose()
                lFrmFilter = Nothing

            Case "customize", "MnuPopupCustomize"
                My.Forms.CustomViewForm.ShowDialog()
                ' Setting a My.Forms default instance to Nothing disposes it, so the next click
                ' creates a new CustomViewForm.
                My.Forms.CustomViewForm = Nothing
            Case "email"

                ' Same host lookup as preview and export, but the report goes to
                ' EmailReportViewerDataEX instead of the viewer.
                GetDomainHost(tvwEnterprise, GObj_DataHandler.GStr_Resource, lStrRemoteNode, lStrGrandParentNode)
                EmailReportViewerDataEX(Me, ReportViewerSQLQuery, ReportDBName, "", lStrRemoteNode, lStrGrandParentNode, False, False, ReportDate)

        End Select

ExitHandler:
        lObjResult = Nothing
        Exit Sub

ErrHandler:
        WriteToLog(Err.Number, Err.Description, C_Module, "tbrTools_ButtonClick")
        If bl_ToolsDisabled Then DisableToolBarIcons(GObj_DataHandler.GStr_Resource, tbrTools, IIf(Grd1.Rows.Count > 0, True, False))
        ' Resume clears the error state and leaves through the normal exit.
        Resume ExitHandler
    End Sub

    ''' <summary>
    ''' Runs for every cell painted. Column 0 is always merged, and columns 1 and 2 are merged only
    ''' on the Domains-Shares tab outside the Reports resource; for example, that tab with three
    ''' columns merges columns 0, 1 and 2. sender.ColumnCount is late-bound, which Option Strict Off
    ''' allows.
    ''' </summary>
    Private Sub Grd1_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles Grd1.CellPainting

        If Grd1.Rows.Count > 0 Then
            PnlStatus.Visible = True
        Else
            PnlStatus.Visible = False
        End If

        MergeSelectedRow(sender, 0, e)
        If sender.ColumnCount > 1 Then
            If GObj_DataHandler.GStr_Resource <> "Reports" Then
                If sender.ColumnCount > 1 Then
                    If GObj_DataHandler.GStr_Tab = "Domains-Shares" Then
                        MergeSelectedRow(sender, 1, e)
                    End If
                End If

                If sender.ColumnCount > 2 Then
                    If GObj_DataHandler.GStr_Tab = "Domains-Shares" Then
                        MergeSelectedRow(sender, 2, e)
                    End If
                End If
            Else
                If sender.ColumnCount >= 1 Then
                End If
            End If
        End If
        ' The last column fills the remaining width but never shrinks below 100 pixels.
        Grd1.Columns(Grd1.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Grd1.Columns(Grd1.Columns.Count - 1).MinimumWidth = 100

    End Sub

    Private Sub Grd1_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Grd1.MouseDown
        'If you right-clicked, open the context menu on the screen position you clicked.
        'Note that we are using the e.X and e.Y coordinates here because
        'e is in the coordinates of the DataGridView and Me.MousePosition is
        'in screen coordinates.
        If eventArgs.Button = System.Windows.Forms.MouseButtons.Right Then
            'setting focus to grd1
            Grd1.Focus()
            ' Grid mode shows all grid items: Preview and Export need at least one row, Customize
            ' and Filter at least one column.
            SetContextMenuFor("Grid")
            '*** Mouse Position of Grid ***
            Grd1.ContextMenuStrip = MnuContextMenu
            Grd1.ContextMenuStrip.Show(Grd1, New Point(eventArgs.X, eventArgs.Y))
            Me.Grd1.ContextMenuStrip.Close()
        End If
    End Sub


    Private Sub ResetFilterToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' For the Domains resource the whole tree is refilled. For any other resource with a
    ''' ScanProfileName, only that profile's domains are loaded; with no profile it falls back to
    ''' the full fill with False.
    ''' </summary>
    Private Sub RefreshTreeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim lBlnIsDomainResource As Boolean
        Dim lStrProfileName As String = String.Empty
        lBlnIsDomainResource = False

        If GObj_DataHandler.GStr_Resource = C_DomainsSection Then
            lBlnIsDomainResource = True
        Else
            lBlnIsDomainResource = False
        End If

        ' Reset to Nothing so the Domains resource always takes the full-fill path, because the
        ' profile name is copied only for other resources.
        lStrProfileName = Nothing
        If Not lBlnIsDomainResource Then lStrProfileName = ScanProfileName

        If ISEmpty(lStrProfileName) Then
            FillTreeWithDomainsEX(tvwEnterprise, lBlnIsDomainResource, True, "computers", True)
        Else
            LoadDomainsForProfile(lStrProfileName, tvwEnterprise, lBlnIsDomainResource, True, "computers")
        End If

    End Sub

    ''' <summary>
    ''' Sets the visible and enabled state of each popup item from the caller type: "Tv" for the
    ''' tree, "Grid", or "Main", which also hides Refresh and its separator. On Error Resume Next
    ''' lets the remaining items still be set if one assignment fails.
    ''' </summary>
    Public Sub SetContextMenuFor(ByVal AStr_Type As String, Optional ByVal x As Single = 0, Optional ByVal Y As Single = 0)
        On Error Resume Next

        Dim Id_RowCount As Boolean = Grd1.RowCount >= 1
        Dim Id_ColumnCount As Boolean = Grd1.ColumnCount > 0
        'Main Page
        MnuPopupRefresh.Visible = AStr_Type <> "Main"
        ' For example, with a grid that has no columns, Refresh is enabled for "Tv" and disabled
        ' for "Grid".
        MnuPopupRefresh.Enabled = IIf(AStr_Type = "Tv", True, Id_ColumnCount)

        MnuPopupSep1.Visible = AStr_Type <> "Main"

        MnuPopupPreview.Visible = AStr_Type = "Grid"
        MnuPopupPreview.Enabled = Id_RowCount
        MnuPopupSep2.Visible = AStr_Type = "Grid"

        MnuPopupCustomize.Visible = AStr_Type = "Grid"
        MnuPopupCustomize.Enabled = Id_ColumnCount

        MnuPopupFilter.Visible = AStr_Type = "Grid"
        MnuPopupFilter.Enabled = Id_ColumnCount

        MnuPopupSep3.Visible = AStr_Type = "Grid"


        MnuPopupExport.Visible = AStr_Type = "Grid"
        MnuPopupExport.Enabled = Id_RowCount

        MnuPopupSep4.Visible = AStr_Type = "Grid"

    End Sub

    Private Sub MnuPopupPowerExport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuPopupPowerExport.Click
        ' Opens the scheduled tasks dialog modally through its My.Forms default instance.
        My.Forms.ScheduledTasksForm.ShowDialog()
    End Sub

    Private Sub fraBanner_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

    End Sub

    Private Sub cmdAddDomain_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs)

        Try
            ' Refills the tree only when EnumerateDomainsInForest returns True, then updates the
            ' stamp so Activated does not rebuild it again.
            If EnumerateDomainsInForest() = True Then
                FillTreeWithDomainsEX(tvwEnterprise, True, True, "computers", False)
                GDt_TreeLastRefresh = TreeLastRefreshed
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_Module, "tsbAddDomain.Click")

        End Try

    End Sub

    Private Sub ApplyProfileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            Dim lStrProfileName As String = String.Empty
            ' Passes an empty profile name with False to ApplyDomainProfile.
            ApplyDomainProfile(lStrProfileName, False)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_Module, "ApplyProfileToolStripMenuItem_Click")

        End Try

    End Sub

    Private Sub ClearProfileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ClearDomainProfile(False)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_Module, "ClearProfileToolStripMenuItem_Click")

        End Try

    End Sub

    Private Sub RefreshToolStripMenuItem_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        FillTreeWithDomainsEX(tvwEnterprise, True, True, "computers", False)
        GDt_TreeLastRefresh = TreeLastRefreshed

    End Sub

    Private Sub RefreshToolStripMenuItem_Click2(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim lStrHost As String = ""
        Dim lBlnIPMode As Boolean = False
        ' Reads the binding options before refreshing with the tree as the source.
        NTFSManagerCommon.ADConnectionManager.GetBindingOptions(lStrHost, lBlnIPMode, Nothing)

        'Refresh the data
        RefreshData(Keys.F5, NTFSManagerCommon.SourceControlEnum.SourceControlTreeView)

    End Sub


    ''' <summary>
    ''' In Active Directory mode it reads the binding options and refreshes with the tree as the
    ''' source; in any other mode it only shows an information message.
    ''' </summary>
    Private Sub cmdAddDomain_Click2(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdAddDomain.Click
        Try
            If NTFSManagerCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                Dim lStrHost As String = ""
                Dim lBlnIPMode As Boolean = False
                NTFSManagerCommon.ADConnectionManager.GetBindingOptions(lStrHost, lBlnIPMode, Nothing)

                'Refresh the data
                RefreshData(Keys.F5, NTFSManagerCommon.SourceControlEnum.SourceControlTreeView)
            Else
                MessageBox.Show("This option is applicable for enumerating computers in a domain using Active Directory Services.", NTFSManagerCommon.mGlob.PRODUCT_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_Module, "cmdAddDomain_Click")
        End Try

    End Sub

    Private Sub DomainsForm2_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown

    End Sub
End Class
End Namespace
