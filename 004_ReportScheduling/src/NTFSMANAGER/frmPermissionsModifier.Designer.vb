Namespace NTFSMANAGER
Partial Class frmPermissionsModifier
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPermissionsModifier))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.MainSplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.SecondaryPanel = New System.Windows.Forms.Panel()
        Me.FolderTree = New System.Windows.Forms.TreeView()
        Me.ContextMenu = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.MnuPopupRefresh = New System.Windows.Forms.ToolStripMenuItem()
        Me.IconImageList = New System.Windows.Forms.ImageList(Me._components)
        Me.tbrTools = New System.Windows.Forms.ToolStrip()
        Me.ToolbarButtonTwo = New System.Windows.Forms.ToolStripButton()
        Me.ToolbarSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolbarButtonThree = New System.Windows.Forms.ToolStripButton()
        Me.AuxiliaryButtonSix = New System.Windows.Forms.Button()
        Me.AuxiliaryButtonThree = New System.Windows.Forms.Button()
        Me.RightsPanel = New System.Windows.Forms.Panel()
        Me.AuxiliaryButtonFive = New System.Windows.Forms.Button()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.LayoutGridThree = New System.Windows.Forms.TableLayoutPanel()
        Me.InnerSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.DetailPanel = New System.Windows.Forms.Panel()
        Me.RightSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.SecondaryGrid = New System.Windows.Forms.DataGridView()
        Me.TypeColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NameColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ContentPanel = New System.Windows.Forms.Panel()
        Me.RefreshButton = New System.Windows.Forms.Button()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.MainLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.AuxiliaryButtonFour = New System.Windows.Forms.Button()
        Me.ButtonLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.SearchPanel = New System.Windows.Forms.Panel()
        Me.SplitContainer7 = New System.Windows.Forms.SplitContainer()
        Me.ResultsGrid = New System.Windows.Forms.DataGridView()
        Me.AccountColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RightsColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.InheritColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PathColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TypeColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ProgressPanel = New System.Windows.Forms.Panel()
        Me.MessageLabel = New System.Windows.Forms.Label()
        Me.ListPanel = New System.Windows.Forms.Panel()
        Me.StatusLabel2 = New System.Windows.Forms.Label()
        Me.SearchButton = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.LayoutGridFive = New System.Windows.Forms.TableLayoutPanel()
        Me.CancelButton2 = New System.Windows.Forms.Button()
        Me.SubfolderCheckBox = New System.Windows.Forms.CheckBox()
        Me.LayoutGridSix = New System.Windows.Forms.TableLayoutPanel()
        Me.LineContainer = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.SeparatorLine2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.ContainerPanel = New System.Windows.Forms.Panel()
        Me.LayoutGridFour = New System.Windows.Forms.TableLayoutPanel()
        Me.HintLabel = New System.Windows.Forms.Label()
        Me.TopPanel = New System.Windows.Forms.Panel()
        Me.FilterPanel = New System.Windows.Forms.Panel()
        Me.ListSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.ThirdGrid = New System.Windows.Forms.DataGridView()
        Me.DescriptionColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.StateColumn = New System.Windows.Forms.DataGridViewImageColumn()
        Me.ActionColumn = New System.Windows.Forms.DataGridViewImageColumn()
        Me.SizeColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DateColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ButtonsPanel = New System.Windows.Forms.Panel()
        Me.LayoutGridTwo = New System.Windows.Forms.TableLayoutPanel()
        Me.cmboxRightsOption = New System.Windows.Forms.ComboBox()
        Me.FirstActionButton = New System.Windows.Forms.Button()
        Me.SecondActionButton = New System.Windows.Forms.Button()
        Me.OptionCheckBox = New System.Windows.Forms.CheckBox()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.BottomPanel = New System.Windows.Forms.Panel()
        Me.TreeSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.GrantsGrid = New System.Windows.Forms.DataGridView()
        Me.NameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LockColumn = New System.Windows.Forms.DataGridViewImageColumn()
        Me.AccessColumn = New System.Windows.Forms.DataGridViewImageColumn()
        Me.PathColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.OwnerColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GrantsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ToolbarPanel = New System.Windows.Forms.Panel()
        Me.AuxiliaryButtonTwo = New System.Windows.Forms.Button()
        Me.AuxiliaryButtonOne = New System.Windows.Forms.Button()
        Me.FolderBrowser2 = New System.Windows.Forms.FolderBrowserDialog()
        Me.HelpToolTip2 = New System.Windows.Forms.ToolTip(Me._components)
        Me.AddDomains = New System.Windows.Forms.ToolStripButton()
        Me.Refresh = New System.Windows.Forms.ToolStripButton()
        Me.tsbAddBasicAccount = New System.Windows.Forms.ToolStripButton()
        Me.IconColumn = New System.Windows.Forms.DataGridViewImageColumn()
        Me.StatusIconColumn = New System.Windows.Forms.DataGridViewImageColumn()
        Me.PreviewColumn = New System.Windows.Forms.DataGridViewImageColumn()
        Me.WarningColumn = New System.Windows.Forms.DataGridViewImageColumn()
        Me.MainPanel.SuspendLayout()
        CType(Me.MainSplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainSplitContainer2.Panel1.SuspendLayout()
        Me.MainSplitContainer2.Panel2.SuspendLayout()
        Me.MainSplitContainer2.SuspendLayout()
        Me.SecondaryPanel.SuspendLayout()
        Me.ContextMenu.SuspendLayout()
        Me.tbrTools.SuspendLayout()
        Me.RightsPanel.SuspendLayout()
        CType(Me.InnerSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.InnerSplitContainer.Panel1.SuspendLayout()
        Me.InnerSplitContainer.Panel2.SuspendLayout()
        Me.InnerSplitContainer.SuspendLayout()
        Me.DetailPanel.SuspendLayout()
        CType(Me.RightSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RightSplitContainer.Panel1.SuspendLayout()
        Me.RightSplitContainer.Panel2.SuspendLayout()
        Me.RightSplitContainer.SuspendLayout()
        CType(Me.SecondaryGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContentPanel.SuspendLayout()
        Me.SearchPanel.SuspendLayout()
        CType(Me.SplitContainer7, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer7.Panel1.SuspendLayout()
        Me.SplitContainer7.Panel2.SuspendLayout()
        Me.SplitContainer7.SuspendLayout()
        CType(Me.ResultsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ProgressPanel.SuspendLayout()
        Me.ListPanel.SuspendLayout()
        Me.ContainerPanel.SuspendLayout()
        Me.TopPanel.SuspendLayout()
        Me.FilterPanel.SuspendLayout()
        CType(Me.ListSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ListSplitContainer.Panel1.SuspendLayout()
        Me.ListSplitContainer.Panel2.SuspendLayout()
        Me.ListSplitContainer.SuspendLayout()
        CType(Me.ThirdGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ButtonsPanel.SuspendLayout()
        Me.BottomPanel.SuspendLayout()
        CType(Me.TreeSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TreeSplitContainer.Panel1.SuspendLayout()
        Me.TreeSplitContainer.Panel2.SuspendLayout()
        Me.TreeSplitContainer.SuspendLayout()
        CType(Me.GrantsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolbarPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlModifier
        '
        Me.MainPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MainPanel.Controls.Add(Me.MainSplitContainer2)
        Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanel.Location = New System.Drawing.Point(0, 0)
        Me.MainPanel.Name = "pnlModifier"
        Me.MainPanel.Size = New System.Drawing.Size(795, 528)
        Me.MainPanel.TabIndex = 4
        '
        'SplitContainer1
        '
        Me.MainSplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.MainSplitContainer2.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.MainSplitContainer2.Panel1.Controls.Add(Me.SecondaryPanel)
        '
        'SplitContainer1.Panel2
        '
        Me.MainSplitContainer2.Panel2.Controls.Add(Me.InnerSplitContainer)
        Me.MainSplitContainer2.Size = New System.Drawing.Size(793, 526)
        Me.MainSplitContainer2.SplitterDistance = 235
        Me.MainSplitContainer2.SplitterWidth = 1
        Me.MainSplitContainer2.TabIndex = 2
        '
        'PnlDirectory
        '
        Me.SecondaryPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SecondaryPanel.Controls.Add(Me.FolderTree)
        Me.SecondaryPanel.Controls.Add(Me.tbrTools)
        Me.SecondaryPanel.Controls.Add(Me.AuxiliaryButtonSix)
        Me.SecondaryPanel.Controls.Add(Me.AuxiliaryButtonThree)
        Me.SecondaryPanel.Controls.Add(Me.RightsPanel)
        Me.SecondaryPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SecondaryPanel.Location = New System.Drawing.Point(0, 0)
        Me.SecondaryPanel.Name = "PnlDirectory"
        Me.SecondaryPanel.Size = New System.Drawing.Size(235, 526)
        Me.SecondaryPanel.TabIndex = 3
        '
        'tvwEnterprise
        '
        Me.FolderTree.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.FolderTree.ContextMenuStrip = Me.ContextMenu
        Me.FolderTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FolderTree.HideSelection = False
        Me.FolderTree.ImageIndex = 0
        Me.FolderTree.ImageList = Me.IconImageList
        Me.FolderTree.Indent = 20
        Me.FolderTree.ItemHeight = 22
        Me.FolderTree.Location = New System.Drawing.Point(0, 53)
        Me.FolderTree.Name = "tvwEnterprise"
        Me.FolderTree.SelectedImageIndex = 0
        Me.FolderTree.Size = New System.Drawing.Size(233, 471)
        Me.FolderTree.TabIndex = 3
        '
        'mnuContectMenu
        '
        Me.ContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuPopupRefresh})
        Me.ContextMenu.Name = "mnuContectMenu"
        Me.ContextMenu.Size = New System.Drawing.Size(114, 26)
        '
        'MnuPopupRefresh
        '
        Me.MnuPopupRefresh.Image = CType(resources.GetObject("MnuPopupRefresh.Image"), System.Drawing.Image)
        Me.MnuPopupRefresh.Name = "MnuPopupRefresh"
        Me.MnuPopupRefresh.Size = New System.Drawing.Size(113, 22)
        Me.MnuPopupRefresh.Text = "&Refresh"
        '
        'ImgChecklist
        '
        Me.IconImageList.ImageStream = CType(resources.GetObject("ImgChecklist.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IconImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.IconImageList.Images.SetKeyName(0, "CheckNew.png")
        Me.IconImageList.Images.SetKeyName(1, "Disable.png")
        Me.IconImageList.Images.SetKeyName(2, "uncheckNew.png")
        Me.IconImageList.Images.SetKeyName(3, "AddDomains")
        Me.IconImageList.Images.SetKeyName(4, "Refresh")
        '
        'tbrTools
        '
        Me.tbrTools.BackColor = System.Drawing.SystemColors.Control
        Me.tbrTools.CanOverflow = False
        Me.tbrTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolbarButtonTwo, Me.ToolbarSeparator2, Me.ToolbarButtonThree, Me.tsbAddBasicAccount})
        Me.tbrTools.Location = New System.Drawing.Point(0, 28)
        Me.tbrTools.Name = "tbrTools"
        Me.tbrTools.Size = New System.Drawing.Size(233, EvalRestrictionvalue)
        Me.tbrTools.TabIndex = 166
        '
        'cmdAddDomains
        '
        Me.ToolbarButtonTwo.ForeColor = System.Drawing.Color.OrangeRed
        Me.ToolbarButtonTwo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolbarButtonTwo.Name = "cmdAddDomains"
        Me.ToolbarButtonTwo.Size = New System.Drawing.Size(83, 22)
        Me.ToolbarButtonTwo.Tag = "AddDomains"
        Me.ToolbarButtonTwo.Text = "Add Domains"
        '
        'ToolStripSeparator1
        '
        Me.ToolbarSeparator2.Name = "ToolStripSeparator1"
        Me.ToolbarSeparator2.Size = New System.Drawing.Size(6, EvalRestrictionvalue)
        '
        'cmdRefresh
        '
        Me.ToolbarButtonThree.ForeColor = System.Drawing.Color.OrangeRed
        Me.ToolbarButtonThree.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolbarButtonThree.Name = "cmdRefresh"
        Me.ToolbarButtonThree.Size = New System.Drawing.Size(50, 22)
        Me.ToolbarButtonThree.Tag = "Refresh"
        Me.ToolbarButtonThree.Text = "Refresh"
        Me.tsbAddBasicAccount.Name = "tsbAddBasicAccount"
        Me.tsbAddBasicAccount.Text = "Add Account"
        '
        'btnRefreshDomain
        '
        Me.AuxiliaryButtonSix.Image = CType(resources.GetObject("btnRefreshDomain.Image"), System.Drawing.Image)
        Me.AuxiliaryButtonSix.Location = New System.Drawing.Point(169, 152)
        Me.AuxiliaryButtonSix.Name = "btnRefreshDomain"
        Me.AuxiliaryButtonSix.Size = New System.Drawing.Size(71, 24)
        Me.AuxiliaryButtonSix.TabIndex = 166
        Me.AuxiliaryButtonSix.Text = "Refresh"
        Me.AuxiliaryButtonSix.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AuxiliaryButtonSix.UseVisualStyleBackColor = True
        '
        'cmdAddDomain
        '
        Me.AuxiliaryButtonThree.Image = CType(resources.GetObject("cmdAddDomain.Image"), System.Drawing.Image)
        Me.AuxiliaryButtonThree.Location = New System.Drawing.Point(120, 88)
        Me.AuxiliaryButtonThree.Name = "cmdAddDomain"
        Me.AuxiliaryButtonThree.Size = New System.Drawing.Size(106, EvalRestrictionvalue)
        Me.AuxiliaryButtonThree.TabIndex = 0
        Me.AuxiliaryButtonThree.Text = "Add Domains"
        Me.AuxiliaryButtonThree.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AuxiliaryButtonThree.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.RightsPanel.Controls.Add(Me.AuxiliaryButtonFive)
        Me.RightsPanel.Controls.Add(Me.DescriptionLabel)
        Me.RightsPanel.Controls.Add(Me.LayoutGridThree)
        Me.RightsPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.RightsPanel.Location = New System.Drawing.Point(0, 0)
        Me.RightsPanel.Name = "Panel2"
        Me.RightsPanel.Size = New System.Drawing.Size(233, 28)
        Me.RightsPanel.TabIndex = 0
        '
        'btnGrantcall
        '
        Me.AuxiliaryButtonFive.Enabled = False
        Me.AuxiliaryButtonFive.Location = New System.Drawing.Point(120, 2)
        Me.AuxiliaryButtonFive.Name = "btnGrantcall"
        Me.AuxiliaryButtonFive.Size = New System.Drawing.Size(106, 23)
        Me.AuxiliaryButtonFive.TabIndex = 186
        Me.AuxiliaryButtonFive.Tag = "Permission Manager"
        Me.AuxiliaryButtonFive.Text = "&Grant Permissions"
        Me.AuxiliaryButtonFive.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DescriptionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DescriptionLabel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionLabel.Name = "Label9"
        Me.DescriptionLabel.Size = New System.Drawing.Size(233, 27)
        Me.DescriptionLabel.TabIndex = 3
        Me.DescriptionLabel.Text = "Share\Folder path :"
        Me.DescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TableLayoutPanel1
        '
        Me.LayoutGridThree.BackColor = System.Drawing.SystemColors.Window
        Me.LayoutGridThree.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.LayoutGridThree.ColumnCount = 1
        Me.LayoutGridThree.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutGridThree.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LayoutGridThree.Location = New System.Drawing.Point(0, 27)
        Me.LayoutGridThree.Name = "TableLayoutPanel1"
        Me.LayoutGridThree.RowCount = 1
        Me.LayoutGridThree.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutGridThree.Size = New System.Drawing.Size(233, 1)
        Me.LayoutGridThree.TabIndex = 165
        '
        'SplitContainer2
        '
        Me.InnerSplitContainer.BackColor = System.Drawing.SystemColors.Control
        Me.InnerSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InnerSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.InnerSplitContainer.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        Me.InnerSplitContainer.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.InnerSplitContainer.Panel1.Controls.Add(Me.DetailPanel)
        '
        'SplitContainer2.Panel2
        '
        Me.InnerSplitContainer.Panel2.Controls.Add(Me.TopPanel)
        Me.InnerSplitContainer.Size = New System.Drawing.Size(557, 526)
        Me.InnerSplitContainer.SplitterDistance = 246
        Me.InnerSplitContainer.SplitterWidth = 1
        Me.InnerSplitContainer.TabIndex = 0
        '
        'PnlAllAccounts
        '
        Me.DetailPanel.BackColor = System.Drawing.SystemColors.Control
        Me.DetailPanel.Controls.Add(Me.RightSplitContainer)
        Me.DetailPanel.Controls.Add(Me.ContainerPanel)
        Me.DetailPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailPanel.Location = New System.Drawing.Point(0, 0)
        Me.DetailPanel.Name = "PnlAllAccounts"
        Me.DetailPanel.Size = New System.Drawing.Size(246, 526)
        Me.DetailPanel.TabIndex = 6
        '
        'SplitContainer6
        '
        Me.RightSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RightSplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.RightSplitContainer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RightSplitContainer.IsSplitterFixed = True
        Me.RightSplitContainer.Location = New System.Drawing.Point(0, 28)
        Me.RightSplitContainer.Name = "SplitContainer6"
        Me.RightSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer6.Panel1
        '
        Me.RightSplitContainer.Panel1.AutoScroll = True
        Me.RightSplitContainer.Panel1.Controls.Add(Me.SecondaryGrid)
        Me.RightSplitContainer.Panel1.Controls.Add(Me.ContentPanel)
        '
        'SplitContainer6.Panel2
        '
        Me.RightSplitContainer.Panel2.AutoScroll = True
        Me.RightSplitContainer.Panel2.Controls.Add(Me.SearchPanel)
        Me.RightSplitContainer.Size = New System.Drawing.Size(246, 498)
        Me.RightSplitContainer.SplitterDistance = 177
        Me.RightSplitContainer.SplitterWidth = 1
        Me.RightSplitContainer.TabIndex = 3
        '
        'grdBasicAccounts
        '
        Me.SecondaryGrid.AllowUserToAddRows = False
        Me.SecondaryGrid.AllowUserToDeleteRows = False
        Me.SecondaryGrid.AllowUserToResizeRows = False
        Me.SecondaryGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.SecondaryGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.SecondaryGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.SecondaryGrid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SecondaryGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.SecondaryGrid.ColumnHeadersHeight = 20
        Me.SecondaryGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.SecondaryGrid.ColumnHeadersVisible = False
        Me.SecondaryGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.TypeColumn2, Me.NameColumn2})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.SecondaryGrid.DefaultCellStyle = DataGridViewCellStyle2
        Me.SecondaryGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SecondaryGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.SecondaryGrid.EnableHeadersVisualStyles = False
        Me.SecondaryGrid.GridColor = System.Drawing.SystemColors.Control
        Me.SecondaryGrid.Location = New System.Drawing.Point(0, 0)
        Me.SecondaryGrid.MultiSelect = False
        Me.SecondaryGrid.Name = "grdBasicAccounts"
        Me.SecondaryGrid.ReadOnly = True
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SecondaryGrid.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.SecondaryGrid.RowHeadersVisible = False
        Me.SecondaryGrid.RowHeadersWidth = 4
        Me.SecondaryGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SecondaryGrid.RowsDefaultCellStyle = DataGridViewCellStyle4
        Me.SecondaryGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.SecondaryGrid.ShowEditingIcon = False
        Me.SecondaryGrid.Size = New System.Drawing.Size(246, 146)
        Me.SecondaryGrid.TabIndex = 4
        '
        'Basic
        '
        Me.TypeColumn2.FillWeight = 326.2267!
        Me.TypeColumn2.HeaderText = "Basic"
        Me.TypeColumn2.Name = "Basic"
        Me.TypeColumn2.ReadOnly = True
        '
        'IndexValue
        '
        Me.NameColumn2.HeaderText = "IndexValue"
        Me.NameColumn2.Name = "IndexValue"
        Me.NameColumn2.ReadOnly = True
        Me.NameColumn2.Visible = False
        '
        'pnlBasicAccoption
        '
        Me.ContentPanel.BackColor = System.Drawing.SystemColors.Control
        Me.ContentPanel.Controls.Add(Me.RefreshButton)
        Me.ContentPanel.Controls.Add(Me.BrowseButton)
        Me.ContentPanel.Controls.Add(Me.MainLayout)
        Me.ContentPanel.Controls.Add(Me.AuxiliaryButtonFour)
        Me.ContentPanel.Controls.Add(Me.ButtonLayout)
        Me.ContentPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ContentPanel.Location = New System.Drawing.Point(0, 146)
        Me.ContentPanel.Name = "pnlBasicAccoption"
        Me.ContentPanel.Size = New System.Drawing.Size(246, 31)
        Me.ContentPanel.TabIndex = 11
        '
        'btnReplace
        '
        Me.RefreshButton.Enabled = False
        Me.RefreshButton.Location = New System.Drawing.Point(83, 4)
        Me.RefreshButton.Name = "btnReplace"
        Me.RefreshButton.Size = New System.Drawing.Size(75, 23)
        Me.RefreshButton.TabIndex = 188
        Me.RefreshButton.Text = "R&eplace"
        Me.RefreshButton.UseVisualStyleBackColor = True
        '
        'btnAddBasicAccount
        '
        Me.BrowseButton.Enabled = False
        Me.BrowseButton.Location = New System.Drawing.Point(19, 4)
        Me.BrowseButton.Name = "btnAddBasicAccount"
        Me.BrowseButton.Size = New System.Drawing.Size(56, 23)
        Me.BrowseButton.TabIndex = 187
        Me.BrowseButton.Tag = "Permission Manager"
        Me.BrowseButton.Text = "&Add"
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel7
        '
        Me.MainLayout.BackColor = System.Drawing.SystemColors.Window
        Me.MainLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.MainLayout.ColumnCount = 1
        Me.MainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.MainLayout.Location = New System.Drawing.Point(0, 0)
        Me.MainLayout.Name = "TableLayoutPanel7"
        Me.MainLayout.RowCount = 2
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.MainLayout.Size = New System.Drawing.Size(246, 1)
        Me.MainLayout.TabIndex = 184
        Me.MainLayout.Visible = False
        '
        'btnRemoveAccount
        '
        Me.AuxiliaryButtonFour.Enabled = False
        Me.AuxiliaryButtonFour.Location = New System.Drawing.Point(164, 4)
        Me.AuxiliaryButtonFour.Name = "btnRemoveAccount"
        Me.AuxiliaryButtonFour.Size = New System.Drawing.Size(68, 23)
        Me.AuxiliaryButtonFour.TabIndex = 182
        Me.AuxiliaryButtonFour.Text = "&Remove"
        Me.AuxiliaryButtonFour.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel8
        '
        Me.ButtonLayout.BackColor = System.Drawing.SystemColors.Window
        Me.ButtonLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.ButtonLayout.ColumnCount = 1
        Me.ButtonLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayout.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ButtonLayout.Location = New System.Drawing.Point(0, 30)
        Me.ButtonLayout.Name = "TableLayoutPanel8"
        Me.ButtonLayout.RowCount = 2
        Me.ButtonLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.ButtonLayout.Size = New System.Drawing.Size(246, 1)
        Me.ButtonLayout.TabIndex = 185
        '
        'PnlAdvancedAccounts
        '
        Me.SearchPanel.BackColor = System.Drawing.SystemColors.Control
        Me.SearchPanel.Controls.Add(Me.SplitContainer7)
        Me.SearchPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchPanel.Location = New System.Drawing.Point(0, 0)
        Me.SearchPanel.Name = "PnlAdvancedAccounts"
        Me.SearchPanel.Size = New System.Drawing.Size(246, 320)
        Me.SearchPanel.TabIndex = 4
        '
        'SplitContainer7
        '
        Me.SplitContainer7.BackColor = System.Drawing.SystemColors.Control
        Me.SplitContainer7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer7.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer7.IsSplitterFixed = True
        Me.SplitContainer7.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer7.Name = "SplitContainer7"
        Me.SplitContainer7.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer7.Panel1
        '
        Me.SplitContainer7.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.SplitContainer7.Panel1.Controls.Add(Me.ResultsGrid)
        Me.SplitContainer7.Panel1.Controls.Add(Me.ProgressPanel)
        '
        'SplitContainer7.Panel2
        '
        Me.SplitContainer7.Panel2.BackColor = System.Drawing.SystemColors.Control
        Me.SplitContainer7.Panel2.Controls.Add(Me.ListPanel)
        Me.SplitContainer7.Size = New System.Drawing.Size(246, 320)
        Me.SplitContainer7.SplitterDistance = 215
        Me.SplitContainer7.SplitterWidth = 1
        Me.SplitContainer7.TabIndex = 6
        '
        'grdAdvancedAccounts
        '
        Me.ResultsGrid.AllowUserToAddRows = False
        Me.ResultsGrid.AllowUserToDeleteRows = False
        Me.ResultsGrid.AllowUserToResizeRows = False
        Me.ResultsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ResultsGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.ResultsGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ResultsGrid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ResultsGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.ResultsGrid.ColumnHeadersHeight = 20
        Me.ResultsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.ResultsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.AccountColumn, Me.RightsColumn, Me.InheritColumn, Me.PathColumn2, Me.TypeColumn})
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ResultsGrid.DefaultCellStyle = DataGridViewCellStyle6
        Me.ResultsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResultsGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.ResultsGrid.GridColor = System.Drawing.SystemColors.Control
        Me.ResultsGrid.Location = New System.Drawing.Point(0, 19)
        Me.ResultsGrid.MultiSelect = False
        Me.ResultsGrid.Name = "grdAdvancedAccounts"
        Me.ResultsGrid.ReadOnly = True
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ResultsGrid.RowHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.ResultsGrid.RowHeadersVisible = False
        Me.ResultsGrid.RowHeadersWidth = 4
        Me.ResultsGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ResultsGrid.RowsDefaultCellStyle = DataGridViewCellStyle8
        Me.ResultsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ResultsGrid.Size = New System.Drawing.Size(246, 196)
        Me.ResultsGrid.TabIndex = 5
        '
        'AccountColumn
        '
        Me.AccountColumn.FillWeight = 208.2197!
        Me.AccountColumn.HeaderText = "AccountName"
        Me.AccountColumn.Name = "AccountColumn"
        Me.AccountColumn.ReadOnly = True
        '
        'ACEType
        '
        Me.RightsColumn.FillWeight = 80.83736!
        Me.RightsColumn.HeaderText = "ACEType"
        Me.RightsColumn.Name = "ACEType"
        Me.RightsColumn.ReadOnly = True
        '
        'InheritenceType
        '
        Me.InheritColumn.FillWeight = 80.48602!
        Me.InheritColumn.HeaderText = "Inherited"
        Me.InheritColumn.Name = "InheritenceType"
        Me.InheritColumn.ReadOnly = True
        '
        'IndexBasic
        '
        Me.PathColumn2.HeaderText = "IndexBasic"
        Me.PathColumn2.Name = "IndexBasic"
        Me.PathColumn2.ReadOnly = True
        Me.PathColumn2.Visible = False
        '
        'Sidvalue
        '
        Me.TypeColumn.HeaderText = "Sidval"
        Me.TypeColumn.Name = "Sidvalue"
        Me.TypeColumn.ReadOnly = True
        Me.TypeColumn.Visible = False
        '
        'pnlAdvancedAccountlbl
        '
        Me.ProgressPanel.BackColor = System.Drawing.SystemColors.Control
        Me.ProgressPanel.Controls.Add(Me.MessageLabel)
        Me.ProgressPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ProgressPanel.Location = New System.Drawing.Point(0, 0)
        Me.ProgressPanel.Name = "pnlAdvancedAccountlbl"
        Me.ProgressPanel.Size = New System.Drawing.Size(246, 19)
        Me.ProgressPanel.TabIndex = 4
        '
        'Label2
        '
        Me.MessageLabel.BackColor = System.Drawing.SystemColors.Control
        Me.MessageLabel.Dock = System.Windows.Forms.DockStyle.Left
        Me.MessageLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MessageLabel.Location = New System.Drawing.Point(0, 0)
        Me.MessageLabel.Name = "Label2"
        Me.MessageLabel.Size = New System.Drawing.Size(199, 19)
        Me.MessageLabel.TabIndex = 3
        Me.MessageLabel.Text = "Accounts:(Advanced Permissions)"
        Me.MessageLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel1
        '
        Me.ListPanel.Controls.Add(Me.StatusLabel2)
        Me.ListPanel.Controls.Add(Me.SearchButton)
        Me.ListPanel.Controls.Add(Me.OkButton)
        Me.ListPanel.Controls.Add(Me.LayoutGridFive)
        Me.ListPanel.Controls.Add(Me.CancelButton2)
        Me.ListPanel.Controls.Add(Me.SubfolderCheckBox)
        Me.ListPanel.Controls.Add(Me.LayoutGridSix)
        Me.ListPanel.Controls.Add(Me.LineContainer)
        Me.ListPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListPanel.Location = New System.Drawing.Point(0, 0)
        Me.ListPanel.Name = "Panel1"
        Me.ListPanel.Size = New System.Drawing.Size(246, 104)
        Me.ListPanel.TabIndex = 4
        '
        'lblOwnerName
        '
        Me.StatusLabel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StatusLabel2.AutoSize = True
        Me.StatusLabel2.Enabled = False
        Me.StatusLabel2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabel2.Location = New System.Drawing.Point(5, 6)
        Me.StatusLabel2.Name = "lblOwnerName"
        Me.StatusLabel2.Size = New System.Drawing.Size(76, 13)
        Me.StatusLabel2.TabIndex = 0
        Me.StatusLabel2.Text = "Current owner:"
        '
        'btnReplaceAdvance
        '
        Me.SearchButton.Enabled = False
        Me.SearchButton.Location = New System.Drawing.Point(83, 68)
        Me.SearchButton.Name = "btnReplaceAdvance"
        Me.SearchButton.Size = New System.Drawing.Size(75, 23)
        Me.SearchButton.TabIndex = 187
        Me.SearchButton.Text = "Rep&lace"
        Me.SearchButton.UseVisualStyleBackColor = True
        '
        'btnaddAdvanceAccount
        '
        Me.OkButton.Enabled = False
        Me.OkButton.Location = New System.Drawing.Point(19, 68)
        Me.OkButton.Name = "btnaddAdvanceAccount"
        Me.OkButton.Size = New System.Drawing.Size(56, 23)
        Me.OkButton.TabIndex = 186
        Me.OkButton.Tag = "Permission Manager"
        Me.OkButton.Text = "A&dd"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel5
        '
        Me.LayoutGridFive.BackColor = System.Drawing.SystemColors.Window
        Me.LayoutGridFive.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.LayoutGridFive.ColumnCount = 1
        Me.LayoutGridFive.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutGridFive.Dock = System.Windows.Forms.DockStyle.Top
        Me.LayoutGridFive.Location = New System.Drawing.Point(0, 0)
        Me.LayoutGridFive.Name = "TableLayoutPanel5"
        Me.LayoutGridFive.RowCount = 2
        Me.LayoutGridFive.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutGridFive.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.LayoutGridFive.Size = New System.Drawing.Size(246, 1)
        Me.LayoutGridFive.TabIndex = 184
        '
        'btnRemoveAdvanceAccount
        '
        Me.CancelButton2.Enabled = False
        Me.CancelButton2.Location = New System.Drawing.Point(164, 68)
        Me.CancelButton2.Name = "btnRemoveAdvanceAccount"
        Me.CancelButton2.Size = New System.Drawing.Size(68, 23)
        Me.CancelButton2.TabIndex = 182
        Me.CancelButton2.Text = "Re&move"
        Me.CancelButton2.UseVisualStyleBackColor = True
        '
        'chkAllowinheritance
        '
        Me.SubfolderCheckBox.AutoSize = True
        Me.SubfolderCheckBox.Enabled = False
        Me.SubfolderCheckBox.Location = New System.Drawing.Point(5, 31)
        Me.SubfolderCheckBox.Name = "chkAllowinheritance"
        Me.SubfolderCheckBox.Size = New System.Drawing.Size(229, 30)
        Me.SubfolderCheckBox.TabIndex = 183
        Me.SubfolderCheckBox.Text = "Allow Inherited permissions from the parent " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "to propagate to this object." & _
    ""
        Me.SubfolderCheckBox.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel6
        '
        Me.LayoutGridSix.BackColor = System.Drawing.SystemColors.Window
        Me.LayoutGridSix.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.LayoutGridSix.ColumnCount = 1
        Me.LayoutGridSix.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutGridSix.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LayoutGridSix.Location = New System.Drawing.Point(0, 103)
        Me.LayoutGridSix.Name = "TableLayoutPanel6"
        Me.LayoutGridSix.RowCount = 2
        Me.LayoutGridSix.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutGridSix.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.LayoutGridSix.Size = New System.Drawing.Size(246, 1)
        Me.LayoutGridSix.TabIndex = 185
        '
        'ShapeContainer1
        '
        Me.LineContainer.Location = New System.Drawing.Point(0, 0)
        Me.LineContainer.Margin = New System.Windows.Forms.Padding(0)
        Me.LineContainer.Name = "ShapeContainer1"
        Me.LineContainer.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.SeparatorLine2})
        Me.LineContainer.Size = New System.Drawing.Size(246, 104)
        Me.LineContainer.TabIndex = 188
        Me.LineContainer.TabStop = False
        '
        'LineShape1
        '
        Me.SeparatorLine2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SeparatorLine2.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.SeparatorLine2.Name = "LineShape1"
        Me.SeparatorLine2.X1 = 0
        Me.SeparatorLine2.X2 = 246
        Me.SeparatorLine2.Y1 = EvalRestrictionvalue
        Me.SeparatorLine2.Y2 = EvalRestrictionvalue
        '
        'Panel3
        '
        Me.ContainerPanel.Controls.Add(Me.LayoutGridFour)
        Me.ContainerPanel.Controls.Add(Me.HintLabel)
        Me.ContainerPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ContainerPanel.Location = New System.Drawing.Point(0, 0)
        Me.ContainerPanel.Name = "Panel3"
        Me.ContainerPanel.Size = New System.Drawing.Size(246, 28)
        Me.ContainerPanel.TabIndex = 7
        '
        'TableLayoutPanel2
        '
        Me.LayoutGridFour.BackColor = System.Drawing.SystemColors.Window
        Me.LayoutGridFour.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.LayoutGridFour.ColumnCount = 1
        Me.LayoutGridFour.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutGridFour.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LayoutGridFour.Location = New System.Drawing.Point(0, 27)
        Me.LayoutGridFour.Name = "TableLayoutPanel2"
        Me.LayoutGridFour.RowCount = 1
        Me.LayoutGridFour.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutGridFour.Size = New System.Drawing.Size(246, 1)
        Me.LayoutGridFour.TabIndex = 165
        Me.LayoutGridFour.Visible = False
        '
        'Label4
        '
        Me.HintLabel.BackColor = System.Drawing.SystemColors.Control
        Me.HintLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HintLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HintLabel.Location = New System.Drawing.Point(0, 0)
        Me.HintLabel.Name = "Label4"
        Me.HintLabel.Size = New System.Drawing.Size(246, 28)
        Me.HintLabel.TabIndex = 3
        Me.HintLabel.Text = "Accounts:(Basic Permissions)"
        Me.HintLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PnlAllpermissions
        '
        Me.TopPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TopPanel.Controls.Add(Me.FilterPanel)
        Me.TopPanel.Controls.Add(Me.BottomPanel)
        Me.TopPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TopPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TopPanel.Location = New System.Drawing.Point(0, 0)
        Me.TopPanel.Name = "PnlAllpermissions"
        Me.TopPanel.Size = New System.Drawing.Size(310, 526)
        Me.TopPanel.TabIndex = 134
        '
        'PnlAdvancedPermission
        '
        Me.FilterPanel.Controls.Add(Me.ListSplitContainer)
        Me.FilterPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilterPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FilterPanel.Location = New System.Drawing.Point(0, 0)
        Me.FilterPanel.Name = "PnlAdvancedPermission"
        Me.FilterPanel.Size = New System.Drawing.Size(308, 524)
        Me.FilterPanel.TabIndex = 133
        '
        'SplitContainer3
        '
        Me.ListSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListSplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.ListSplitContainer.IsSplitterFixed = True
        Me.ListSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.ListSplitContainer.Name = "SplitContainer3"
        Me.ListSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer3.Panel1
        '
        Me.ListSplitContainer.Panel1.Controls.Add(Me.ThirdGrid)
        '
        'SplitContainer3.Panel2
        '
        Me.ListSplitContainer.Panel2.Controls.Add(Me.ButtonsPanel)
        Me.ListSplitContainer.Size = New System.Drawing.Size(308, 524)
        Me.ListSplitContainer.SplitterDistance = 411
        Me.ListSplitContainer.TabIndex = 3
        '
        'grdAdvancedpermissions
        '
        Me.ThirdGrid.AllowUserToAddRows = False
        Me.ThirdGrid.AllowUserToDeleteRows = False
        Me.ThirdGrid.AllowUserToOrderColumns = True
        Me.ThirdGrid.AllowUserToResizeRows = False
        Me.ThirdGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ThirdGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.ThirdGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ThirdGrid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.ThirdGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        DataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ThirdGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle14
        Me.ThirdGrid.ColumnHeadersHeight = 28
        Me.ThirdGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.ThirdGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DescriptionColumn, Me.StateColumn, Me.ActionColumn, Me.SizeColumn, Me.DateColumn})
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ThirdGrid.DefaultCellStyle = DataGridViewCellStyle9
        Me.ThirdGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ThirdGrid.GridColor = System.Drawing.SystemColors.Control
        Me.ThirdGrid.Location = New System.Drawing.Point(0, 0)
        Me.ThirdGrid.Name = "grdAdvancedpermissions"
        Me.ThirdGrid.ReadOnly = True
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.ControlLightLight
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ThirdGrid.RowHeadersDefaultCellStyle = DataGridViewCellStyle10
        Me.ThirdGrid.RowHeadersVisible = False
        Me.ThirdGrid.RowHeadersWidth = 4
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ThirdGrid.RowsDefaultCellStyle = DataGridViewCellStyle11
        Me.ThirdGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.ThirdGrid.Size = New System.Drawing.Size(308, 411)
        Me.ThirdGrid.TabIndex = 2
        '
        'PermissionText
        '
        Me.DescriptionColumn.FillWeight = 152.2843!
        Me.DescriptionColumn.HeaderText = "Permissions"
        Me.DescriptionColumn.Name = "PermissionText"
        Me.DescriptionColumn.ReadOnly = True
        Me.DescriptionColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Allow
        '
        Me.StateColumn.FillWeight = 45.98249!
        Me.StateColumn.HeaderText = "Allow"
        Me.StateColumn.Image = CType(resources.GetObject("Allow.Image"), System.Drawing.Image)
        Me.StateColumn.Name = "Allow"
        Me.StateColumn.ReadOnly = True
        Me.StateColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'Deny
        '
        Me.ActionColumn.FillWeight = 51.73324!
        Me.ActionColumn.HeaderText = "Deny"
        Me.ActionColumn.Image = CType(resources.GetObject("Deny.Image"), System.Drawing.Image)
        Me.ActionColumn.Name = "Deny"
        Me.ActionColumn.ReadOnly = True
        Me.ActionColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'AllowTag
        '
        Me.SizeColumn.HeaderText = "AllowTag"
        Me.SizeColumn.Name = "AllowTag"
        Me.SizeColumn.ReadOnly = True
        Me.SizeColumn.Visible = False
        '
        'DenyTag
        '
        Me.DateColumn.HeaderText = "DenyTag"
        Me.DateColumn.Name = "DenyTag"
        Me.DateColumn.ReadOnly = True
        Me.DateColumn.Visible = False
        '
        'PnlExtraPermission
        '
        Me.ButtonsPanel.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonsPanel.Controls.Add(Me.LayoutGridTwo)
        Me.ButtonsPanel.Controls.Add(Me.cmboxRightsOption)
        Me.ButtonsPanel.Controls.Add(Me.FirstActionButton)
        Me.ButtonsPanel.Controls.Add(Me.SecondActionButton)
        Me.ButtonsPanel.Controls.Add(Me.OptionCheckBox)
        Me.ButtonsPanel.Controls.Add(Me.StatusLabel)
        Me.ButtonsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonsPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonsPanel.Location = New System.Drawing.Point(0, 0)
        Me.ButtonsPanel.Name = "PnlExtraPermission"
        Me.ButtonsPanel.Size = New System.Drawing.Size(308, 109)
        Me.ButtonsPanel.TabIndex = 2
        '
        'TableLayoutPanel4
        '
        Me.LayoutGridTwo.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.LayoutGridTwo.ColumnCount = 1
        Me.LayoutGridTwo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutGridTwo.Dock = System.Windows.Forms.DockStyle.Top
        Me.LayoutGridTwo.Location = New System.Drawing.Point(0, 0)
        Me.LayoutGridTwo.Name = "TableLayoutPanel4"
        Me.LayoutGridTwo.RowCount = 1
        Me.LayoutGridTwo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutGridTwo.Size = New System.Drawing.Size(308, 1)
        Me.LayoutGridTwo.TabIndex = 179
        '
        'cmboxRightsOption
        '
        Me.cmboxRightsOption.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmboxRightsOption.FormattingEnabled = True
        Me.cmboxRightsOption.Items.AddRange(New Object() {"--Select Applyonto option--", "This folder only", "This folder, subfolders and files", "This folder and subfolders", "This folder and files", "Subfolders and files only", "Subfolders only", "Files only"})
        Me.cmboxRightsOption.Location = New System.Drawing.Point(80, 8)
        Me.cmboxRightsOption.Name = "cmboxRightsOption"
        Me.cmboxRightsOption.Size = New System.Drawing.Size(188, 21)
        Me.cmboxRightsOption.TabIndex = 133
        '
        'btnCancel
        '
        Me.FirstActionButton.Location = New System.Drawing.Point(171, 70)
        Me.FirstActionButton.Name = "btnCancel"
        Me.FirstActionButton.Size = New System.Drawing.Size(75, 23)
        Me.FirstActionButton.TabIndex = 178
        Me.FirstActionButton.Text = "&Cancel"
        Me.FirstActionButton.UseVisualStyleBackColor = True
        '
        'btnUpdate
        '
        Me.SecondActionButton.Location = New System.Drawing.Point(82, 70)
        Me.SecondActionButton.Name = "btnUpdate"
        Me.SecondActionButton.Size = New System.Drawing.Size(75, 23)
        Me.SecondActionButton.TabIndex = 177
        Me.SecondActionButton.Text = "A&pply"
        Me.SecondActionButton.UseVisualStyleBackColor = True
        '
        'chkImmediateDir
        '
        Me.OptionCheckBox.AutoSize = True
        Me.OptionCheckBox.Location = New System.Drawing.Point(16, 35)
        Me.OptionCheckBox.Name = "chkImmediateDir"
        Me.OptionCheckBox.Size = New System.Drawing.Size(225, 30)
        Me.OptionCheckBox.TabIndex = 135
        Me.OptionCheckBox.Text = "Apply these permissions to objects and/or " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "containers within this conta" & _
    "iner only."
        Me.OptionCheckBox.UseVisualStyleBackColor = True
        '
        'lblApplyonto
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(17, 11)
        Me.StatusLabel.Name = "lblApplyonto"
        Me.StatusLabel.Size = New System.Drawing.Size(60, 13)
        Me.StatusLabel.TabIndex = 134
        Me.StatusLabel.Text = "Apply onto:"
        '
        'PnlBasicpermissions
        '
        Me.BottomPanel.Controls.Add(Me.TreeSplitContainer)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BottomPanel.Location = New System.Drawing.Point(0, 0)
        Me.BottomPanel.Name = "PnlBasicpermissions"
        Me.BottomPanel.Size = New System.Drawing.Size(308, 524)
        Me.BottomPanel.TabIndex = 2
        Me.BottomPanel.Visible = False
        '
        'SplitContainer8
        '
        Me.TreeSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeSplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.TreeSplitContainer.IsSplitterFixed = True
        Me.TreeSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.TreeSplitContainer.Name = "SplitContainer8"
        Me.TreeSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer8.Panel1
        '
        Me.TreeSplitContainer.Panel1.Controls.Add(Me.GrantsGrid)
        '
        'SplitContainer8.Panel2
        '
        Me.TreeSplitContainer.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.TreeSplitContainer.Panel2.Controls.Add(Me.GrantsLayout)
        Me.TreeSplitContainer.Panel2.Controls.Add(Me.ToolbarPanel)
        Me.TreeSplitContainer.Size = New System.Drawing.Size(308, 524)
        Me.TreeSplitContainer.SplitterDistance = 162
        Me.TreeSplitContainer.TabIndex = 2
        '
        'grdBasicpermission
        '
        Me.GrantsGrid.AllowUserToAddRows = False
        Me.GrantsGrid.AllowUserToOrderColumns = True
        Me.GrantsGrid.AllowUserToResizeColumns = False
        Me.GrantsGrid.AllowUserToResizeRows = False
        Me.GrantsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.GrantsGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.GrantsGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.GrantsGrid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.GrantsGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        DataGridViewCellStyle15.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle15.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle15.SelectionBackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle15.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.GrantsGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle15
        Me.GrantsGrid.ColumnHeadersHeight = 28
        Me.GrantsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.GrantsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.NameColumn, Me.LockColumn, Me.AccessColumn, Me.PathColumn, Me.OwnerColumn})
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.GrantsGrid.DefaultCellStyle = DataGridViewCellStyle12
        Me.GrantsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GrantsGrid.Location = New System.Drawing.Point(0, 0)
        Me.GrantsGrid.Name = "grdBasicpermission"
        Me.GrantsGrid.ReadOnly = True
        Me.GrantsGrid.RowHeadersVisible = False
        Me.GrantsGrid.RowHeadersWidth = 4
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GrantsGrid.RowsDefaultCellStyle = DataGridViewCellStyle13
        Me.GrantsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.GrantsGrid.Size = New System.Drawing.Size(308, 162)
        Me.GrantsGrid.TabIndex = 2
        '
        'Basicpermissiontext
        '
        Me.NameColumn.FillWeight = 151.1001!
        Me.NameColumn.HeaderText = "Permissions"
        Me.NameColumn.Name = "Basicpermissiontext"
        Me.NameColumn.ReadOnly = True
        Me.NameColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.NameColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'BasicAllow
        '
        Me.LockColumn.FillWeight = 54.48361!
        Me.LockColumn.HeaderText = "Allow"
        Me.LockColumn.Image = CType(resources.GetObject("BasicAllow.Image"), System.Drawing.Image)
        Me.LockColumn.Name = "BasicAllow"
        Me.LockColumn.ReadOnly = True
        Me.LockColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'BasicDeny
        '
        Me.AccessColumn.FillWeight = 44.41624!
        Me.AccessColumn.HeaderText = "Deny"
        Me.AccessColumn.Image = CType(resources.GetObject("BasicDeny.Image"), System.Drawing.Image)
        Me.AccessColumn.Name = "BasicDeny"
        Me.AccessColumn.ReadOnly = True
        Me.AccessColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'BasicAllowTag
        '
        Me.PathColumn.HeaderText = "BasicAllowTag"
        Me.PathColumn.Name = "BasicAllowTag"
        Me.PathColumn.ReadOnly = True
        Me.PathColumn.Visible = False
        '
        'BasicDenyTag
        '
        Me.OwnerColumn.HeaderText = "BasicDenyTag"
        Me.OwnerColumn.Name = "BasicDenyTag"
        Me.OwnerColumn.ReadOnly = True
        Me.OwnerColumn.Visible = False
        '
        'TableLayoutPanel3
        '
        Me.GrantsLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.GrantsLayout.ColumnCount = 1
        Me.GrantsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.GrantsLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.GrantsLayout.Location = New System.Drawing.Point(0, 0)
        Me.GrantsLayout.Name = "TableLayoutPanel3"
        Me.GrantsLayout.RowCount = 1
        Me.GrantsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.GrantsLayout.Size = New System.Drawing.Size(308, 1)
        Me.GrantsLayout.TabIndex = 166
        '
        'PnlBasiccontrol
        '
        Me.ToolbarPanel.BackColor = System.Drawing.SystemColors.Control
        Me.ToolbarPanel.Controls.Add(Me.AuxiliaryButtonTwo)
        Me.ToolbarPanel.Controls.Add(Me.AuxiliaryButtonOne)
        Me.ToolbarPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToolbarPanel.Location = New System.Drawing.Point(0, 0)
        Me.ToolbarPanel.Name = "PnlBasiccontrol"
        Me.ToolbarPanel.Size = New System.Drawing.Size(308, 358)
        Me.ToolbarPanel.TabIndex = 2
        '
        'btnUpdateBasic
        '
        Me.AuxiliaryButtonTwo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AuxiliaryButtonTwo.Location = New System.Drawing.Point(83, 11)
        Me.AuxiliaryButtonTwo.Name = "btnUpdateBasic"
        Me.AuxiliaryButtonTwo.Size = New System.Drawing.Size(75, 23)
        Me.AuxiliaryButtonTwo.TabIndex = 0
        Me.AuxiliaryButtonTwo.Text = "A&pply"
        Me.AuxiliaryButtonTwo.UseVisualStyleBackColor = True
        '
        'btnBasicCancel
        '
        Me.AuxiliaryButtonOne.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AuxiliaryButtonOne.Location = New System.Drawing.Point(193, 11)
        Me.AuxiliaryButtonOne.Name = "btnBasicCancel"
        Me.AuxiliaryButtonOne.Size = New System.Drawing.Size(75, 23)
        Me.AuxiliaryButtonOne.TabIndex = 1
        Me.AuxiliaryButtonOne.Text = "&Cancel"
        Me.AuxiliaryButtonOne.UseVisualStyleBackColor = True
        '
        'AddDomains
        '
        Me.AddDomains.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.AddDomains.ForeColor = System.Drawing.Color.Red
        Me.AddDomains.Name = "AddDomains"
        Me.AddDomains.Size = New System.Drawing.Size(83, 22)
        Me.AddDomains.Tag = ""
        Me.AddDomains.Text = "Add Domains"
        Me.AddDomains.Visible = False
        '
        'Refresh
        '
        Me.Refresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Refresh.ForeColor = System.Drawing.Color.Red
        Me.Refresh.Name = "Refresh"
        Me.Refresh.Size = New System.Drawing.Size(50, 22)
        Me.Refresh.Tag = "filter"
        Me.Refresh.Text = "Refresh"
        Me.Refresh.Visible = False
        '
        'DataGridViewImageColumn1
        '
        Me.IconColumn.FillWeight = 75.0!
        Me.IconColumn.HeaderText = "Allow"
        Me.IconColumn.Image = CType(resources.GetObject("DataGridViewImageColumn1.Image"), System.Drawing.Image)
        Me.IconColumn.Name = "DataGridViewImageColumn1"
        Me.IconColumn.ReadOnly = True
        Me.IconColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.IconColumn.Width = 95
        '
        'DataGridViewImageColumn2
        '
        Me.StatusIconColumn.FillWeight = 75.0!
        Me.StatusIconColumn.HeaderText = "Deny"
        Me.StatusIconColumn.Image = CType(resources.GetObject("DataGridViewImageColumn2.Image"), System.Drawing.Image)
        Me.StatusIconColumn.Name = "DataGridViewImageColumn2"
        Me.StatusIconColumn.ReadOnly = True
        Me.StatusIconColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.StatusIconColumn.Width = 95
        '
        'DataGridViewImageColumn3
        '
        Me.PreviewColumn.FillWeight = 75.0!
        Me.PreviewColumn.HeaderText = "Allow"
        Me.PreviewColumn.Image = CType(resources.GetObject("DataGridViewImageColumn3.Image"), System.Drawing.Image)
        Me.PreviewColumn.Name = "DataGridViewImageColumn3"
        Me.PreviewColumn.ReadOnly = True
        Me.PreviewColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.PreviewColumn.Width = 95
        '
        'DataGridViewImageColumn4
        '
        Me.WarningColumn.FillWeight = 75.0!
        Me.WarningColumn.HeaderText = "Deny"
        Me.WarningColumn.Image = CType(resources.GetObject("DataGridViewImageColumn4.Image"), System.Drawing.Image)
        Me.WarningColumn.Name = "DataGridViewImageColumn4"
        Me.WarningColumn.ReadOnly = True
        Me.WarningColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.WarningColumn.Width = 95
        '
        'frmPermissionsModifier
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(795, 528)
        Me.Controls.Add(Me.MainPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmPermissionsModifier"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Permissions Modifier"
        Me.MainPanel.ResumeLayout(False)
        Me.MainSplitContainer2.Panel1.ResumeLayout(False)
        Me.MainSplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.MainSplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainSplitContainer2.ResumeLayout(False)
        Me.SecondaryPanel.ResumeLayout(False)
        Me.SecondaryPanel.PerformLayout()
        Me.ContextMenu.ResumeLayout(False)
        Me.tbrTools.ResumeLayout(False)
        Me.tbrTools.PerformLayout()
        Me.RightsPanel.ResumeLayout(False)
        Me.InnerSplitContainer.Panel1.ResumeLayout(False)
        Me.InnerSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.InnerSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.InnerSplitContainer.ResumeLayout(False)
        Me.DetailPanel.ResumeLayout(False)
        Me.RightSplitContainer.Panel1.ResumeLayout(False)
        Me.RightSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.RightSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RightSplitContainer.ResumeLayout(False)
        CType(Me.SecondaryGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContentPanel.ResumeLayout(False)
        Me.SearchPanel.ResumeLayout(False)
        Me.SplitContainer7.Panel1.ResumeLayout(False)
        Me.SplitContainer7.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer7, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer7.ResumeLayout(False)
        CType(Me.ResultsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ProgressPanel.ResumeLayout(False)
        Me.ListPanel.ResumeLayout(False)
        Me.ListPanel.PerformLayout()
        Me.ContainerPanel.ResumeLayout(False)
        Me.TopPanel.ResumeLayout(False)
        Me.FilterPanel.ResumeLayout(False)
        Me.ListSplitContainer.Panel1.ResumeLayout(False)
        Me.ListSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.ListSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ListSplitContainer.ResumeLayout(False)
        CType(Me.ThirdGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ButtonsPanel.ResumeLayout(False)
        Me.ButtonsPanel.PerformLayout()
        Me.BottomPanel.ResumeLayout(False)
        Me.TreeSplitContainer.Panel1.ResumeLayout(False)
        Me.TreeSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.TreeSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TreeSplitContainer.ResumeLayout(False)
        CType(Me.GrantsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolbarPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
