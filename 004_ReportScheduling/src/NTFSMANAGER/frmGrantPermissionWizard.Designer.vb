Namespace NTFSMANAGER
Partial Class frmGrantPermissionWizard
    Inherits System.Windows.Forms.Form

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGrantPermissionWizard))
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Full Control")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Modify")
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read and Execute (List folder contents)")
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read")
        Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write")
        Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Traverse Folder/Execute File")
        Dim TreeNode7 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List Folder/Read Data")
        Dim TreeNode8 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Attributes")
        Dim TreeNode9 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Extended Attributes")
        Dim TreeNode10 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Files/Write Data")
        Dim TreeNode11 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Folders/Append Data")
        Dim TreeNode12 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Attributes")
        Dim TreeNode13 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Extended Attributes")
        Dim TreeNode14 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete Subfolders and Files")
        Dim TreeNode15 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete")
        Dim TreeNode16 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Permissions")
        Dim TreeNode17 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Change Permissions")
        Dim TreeNode18 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Take Ownership")
        Dim TreeNode19 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Advanced Permissions", New System.Windows.Forms.TreeNode() {TreeNode6, TreeNode7, TreeNode8, TreeNode9, TreeNode10, TreeNode11, TreeNode12, TreeNode13, TreeNode14, TreeNode15, TreeNode16, TreeNode17, TreeNode18})
        Dim TreeNode20 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Full Control")
        Dim TreeNode21 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Modify")
        Dim TreeNode22 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read and Execute (List folder contents)")
        Dim TreeNode23 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read")
        Dim TreeNode24 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write")
        Dim TreeNode25 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Traverse Folder/Execute File")
        Dim TreeNode26 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List Folder/Read Data")
        Dim TreeNode27 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Attributes")
        Dim TreeNode28 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Extended Attributes")
        Dim TreeNode29 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Files/Write Data")
        Dim TreeNode30 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Folders/Append Data")
        Dim TreeNode31 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Attributes")
        Dim TreeNode32 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Extended Attributes")
        Dim TreeNode33 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete Subfolders and Files")
        Dim TreeNode34 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete")
        Dim TreeNode35 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Permissions")
        Dim TreeNode36 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Change Permissions")
        Dim TreeNode37 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Take Ownership")
        Dim TreeNode38 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Advanced Permissions", New System.Windows.Forms.TreeNode() {TreeNode25, TreeNode26, TreeNode27, TreeNode28, TreeNode29, TreeNode30, TreeNode31, TreeNode32, TreeNode33, TreeNode34, TreeNode35, TreeNode36, TreeNode37})
        Me.SubtitleLabel = New System.Windows.Forms.Label
        Me.lblBanner = New System.Windows.Forms.Label
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.ButtonLayoutPanel = New System.Windows.Forms.TableLayoutPanel
        Me.pnlFolders = New System.Windows.Forms.Panel
        Me._cmdSkip = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.SelectionComboBox = New System.Windows.Forms.ComboBox
        Me._cmdReset = New System.Windows.Forms.Button
        Me._cmdPreview = New System.Windows.Forms.Button
        Me._cmdAddAccount = New System.Windows.Forms.Button
        Me.AddServer = New System.Windows.Forms.Button
        Me.cmdImportFolderUNCPathFromFile = New System.Windows.Forms.Button
        Me.txtFolderPath = New System.Windows.Forms.TextBox
        Me.cmdAddFolder = New System.Windows.Forms.Button
        Me.lvwFolders = New System.Windows.Forms.ListView
        Me.Label1 = New System.Windows.Forms.Label
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.ErrorToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.DetailsPanel = New System.Windows.Forms.Panel
        Me._txtAccountName = New System.Windows.Forms.TextBox
        Me._txtAccountFilter = New System.Windows.Forms.TextBox
        Me._lblFolderPath = New System.Windows.Forms.Label
        Me._lblPageTitle = New System.Windows.Forms.Label
        Me.FolderLayoutPanel = New System.Windows.Forms.TableLayoutPanel
        Me.pnlAccountsSelection = New System.Windows.Forms.Panel
        Me._cmdRefresh = New System.Windows.Forms.Button
        Me._lblAccountCount = New System.Windows.Forms.Label
        Me._lblFolderCount = New System.Windows.Forms.Label
        Me._lblStatus = New System.Windows.Forms.Label
        Me._cmdEditAccount = New System.Windows.Forms.Button
        Me._cmdRemoveSelected = New System.Windows.Forms.Button
        Me._cboAccountType = New System.Windows.Forms.ComboBox
        Me._cmdDeselectAll = New System.Windows.Forms.Button
        Me._cmdSelectAll = New System.Windows.Forms.Button
        Me._cmdRemoveAccount = New System.Windows.Forms.Button
        Me._cmdMoveUp = New System.Windows.Forms.Button
        Me._txtAccountSearch = New System.Windows.Forms.TextBox
        Me.lvwSelectedAccounts = New System.Windows.Forms.ListView
        Me.ListView3 = New System.Windows.Forms.ListView
        Me.Label4 = New System.Windows.Forms.Label
        Me.ToolTipInfo = New System.Windows.Forms.ToolTip(Me._components)
        Me.OptionsPanel = New System.Windows.Forms.Panel
        Me.BrowseFolderButton = New System.Windows.Forms.Button
        Me.InheritCheckBox = New System.Windows.Forms.CheckBox
        Me.OptionsPanel2 = New System.Windows.Forms.Panel
        Me.BrowseButton2 = New System.Windows.Forms.Button
        Me.SecondaryButton = New System.Windows.Forms.Button
        Me.AllowRadioButton = New System.Windows.Forms.RadioButton
        Me.DenyRadioButton2 = New System.Windows.Forms.RadioButton
        Me.ReplaceCheckBox = New System.Windows.Forms.CheckBox
        Me._cmdNext = New System.Windows.Forms.Button
        Me.ValueLabel = New System.Windows.Forms.Label
        Me.TitleLabel = New System.Windows.Forms.Label
        Me._cmdFinish = New System.Windows.Forms.Button
        Me._cmdBack = New System.Windows.Forms.Button
        Me._optDeny = New System.Windows.Forms.RadioButton
        Me.SummaryPanel = New System.Windows.Forms.Panel
        Me._optFullControl = New System.Windows.Forms.RadioButton
        Me._optReadWrite = New System.Windows.Forms.RadioButton
        Me.SearchPanel = New System.Windows.Forms.Panel
        Me.AddButton = New System.Windows.Forms.Button
        Me.InheritRadioButton = New System.Windows.Forms.RadioButton
        Me.ThisFolderRadioButton = New System.Windows.Forms.RadioButton
        Me.RemoveButton2 = New System.Windows.Forms.Button
        Me._cmdHelp = New System.Windows.Forms.Button
        Me._chkInheritPermissions = New System.Windows.Forms.CheckBox
        Me._optReadOnly = New System.Windows.Forms.RadioButton
        Me._cmdApply = New System.Windows.Forms.Button
        Me.RadioPanel = New System.Windows.Forms.Panel
        Me._chkApplyToSubfolders = New System.Windows.Forms.CheckBox
        Me._lblPermissionLevel = New System.Windows.Forms.Label
        Me._cboPermissionLevel = New System.Windows.Forms.ComboBox
        Me._grpInheritance = New System.Windows.Forms.GroupBox
        Me._optThisFolderOnly = New System.Windows.Forms.RadioButton
        Me._optSubfoldersOnly = New System.Windows.Forms.RadioButton
        Me._grpAccessType = New System.Windows.Forms.GroupBox
        Me.FolderTreeView = New Treeviewandcheckbox(Me._components)
        Me._folderTree = New System.Windows.Forms.TreeView
        Me.WizardIcon = New System.Windows.Forms.PictureBox
        Me.ToolTipNavigation = New System.Windows.Forms.ToolTip(Me._components)
        Me.PermissionPanel = New System.Windows.Forms.Panel
        Me.DetailLabel = New System.Windows.Forms.Label
        Me.DescriptionTextBox = New System.Windows.Forms.RichTextBox
        Me.pnlFolders.SuspendLayout()
        Me.DetailsPanel.SuspendLayout()
        Me.pnlAccountsSelection.SuspendLayout()
        Me.OptionsPanel.SuspendLayout()
        Me.OptionsPanel2.SuspendLayout()
        Me.SummaryPanel.SuspendLayout()
        Me.SearchPanel.SuspendLayout()
        Me.RadioPanel.SuspendLayout()
        Me._grpInheritance.SuspendLayout()
        Me._grpAccessType.SuspendLayout()
        CType(Me.WizardIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PermissionPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'SubtitleLabel
        '
        Me.SubtitleLabel.BackColor = System.Drawing.Color.White
        Me.SubtitleLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SubtitleLabel.Location = New System.Drawing.Point(19, 22)
        Me.SubtitleLabel.Name = "lblDescription"
        Me.SubtitleLabel.Size = New System.Drawing.Size(612, 50)
        Me.SubtitleLabel.TabIndex = 12
        Me.SubtitleLabel.Text = "Label2"
        '
        'lblBanner
        '
        Me.lblBanner.BackColor = System.Drawing.Color.White
        Me.lblBanner.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBanner.Location = New System.Drawing.Point(5, 0)
        Me.lblBanner.Name = "lblBanner"
        Me.lblBanner.Size = New System.Drawing.Size(530, 18)
        Me.lblBanner.TabIndex = 11
        Me.lblBanner.Text = "Label1"
        Me.lblBanner.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(595, 425)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 8
        Me.cmdClose.Text = "&Cancel"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(437, 425)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 6
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(516, 425)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "&Next"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'ButtonLayoutPanel
        '
        Me.ButtonLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.ButtonLayoutPanel.ColumnCount = 1
        Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.Location = New System.Drawing.Point(0, 419)
        Me.ButtonLayoutPanel.Name = "Sep2"
        Me.ButtonLayoutPanel.RowCount = 1
        Me.ButtonLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.Size = New System.Drawing.Size(697, 3)
        Me.ButtonLayoutPanel.TabIndex = 17
        '
        'pnlFolders
        '
        Me.pnlFolders.BackColor = System.Drawing.SystemColors.Control
        Me.pnlFolders.Controls.Add(Me._cmdSkip)
        Me.pnlFolders.Controls.Add(Me.Label3)
        Me.pnlFolders.Controls.Add(Me.SelectionComboBox)
        Me.pnlFolders.Controls.Add(Me._cmdReset)
        Me.pnlFolders.Controls.Add(Me._cmdPreview)
        Me.pnlFolders.Controls.Add(Me._cmdAddAccount)
        Me.pnlFolders.Controls.Add(Me.AddServer)
        Me.pnlFolders.Controls.Add(Me.cmdImportFolderUNCPathFromFile)
        Me.pnlFolders.Controls.Add(Me.txtFolderPath)
        Me.pnlFolders.Controls.Add(Me.cmdAddFolder)
        Me.pnlFolders.Controls.Add(Me.lvwFolders)
        Me.pnlFolders.Controls.Add(Me.Label1)
        Me.pnlFolders.Cursor = System.Windows.Forms.Cursors.Default
        Me.pnlFolders.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlFolders.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlFolders.Location = New System.Drawing.Point(0, 86)
        Me.pnlFolders.Name = "pnlFolders"
        Me.pnlFolders.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnlFolders.Size = New System.Drawing.Size(674, 333)
        Me.pnlFolders.TabIndex = 0
        Me.pnlFolders.Text = "Domains/Servers: "
        '
        '_cmdSkip
        '
        Me._cmdSkip.AutoSize = True
        Me._cmdSkip.BackColor = System.Drawing.SystemColors.Control
        Me._cmdSkip.Cursor = System.Windows.Forms.Cursors.Hand
        Me._cmdSkip.FlatAppearance.BorderSize = 0
        Me._cmdSkip.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me._cmdSkip.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._cmdSkip.Image = CType(resources.GetObject("cmdShareProfileInfo.Image"), System.Drawing.Image)
        Me._cmdSkip.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._cmdSkip.Location = New System.Drawing.Point(427, 32)
        Me._cmdSkip.Name = "cmdShareProfileInfo"
        Me._cmdSkip.Size = New System.Drawing.Size(22, 22)
        Me._cmdSkip.TabIndex = 171
        Me._cmdSkip.UseVisualStyleBackColor = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(23, 33)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(111, 13)
        Me.Label3.TabIndex = 170
        Me.Label3.Text = "Scan Profile (Shares):"
        '
        'SelectionComboBox
        '
        Me.SelectionComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SelectionComboBox.FormattingEnabled = True
        Me.SelectionComboBox.Location = New System.Drawing.Point(140, 30)
        Me.SelectionComboBox.Name = "cboSavedShareProfiles"
        Me.SelectionComboBox.Size = New System.Drawing.Size(281, 22)
        Me.SelectionComboBox.TabIndex = 2
        '
        '_cmdReset
        '
        Me._cmdReset.AutoSize = True
        Me._cmdReset.BackColor = System.Drawing.SystemColors.Control
        Me._cmdReset.Cursor = System.Windows.Forms.Cursors.Hand
        Me._cmdReset.FlatAppearance.BorderSize = 0
        Me._cmdReset.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me._cmdReset.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._cmdReset.Image = CType(resources.GetObject("btnimportinfo.Image"), System.Drawing.Image)
        Me._cmdReset.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._cmdReset.Location = New System.Drawing.Point(649, 102)
        Me._cmdReset.Name = "btnimportinfo"
        Me._cmdReset.Size = New System.Drawing.Size(22, 22)
        Me._cmdReset.TabIndex = 154
        Me._cmdReset.UseVisualStyleBackColor = False
        '
        '_cmdPreview
        '
        Me._cmdPreview.AutoSize = True
        Me._cmdPreview.BackColor = System.Drawing.SystemColors.Control
        Me._cmdPreview.Cursor = System.Windows.Forms.Cursors.Hand
        Me._cmdPreview.FlatAppearance.BorderSize = 0
        Me._cmdPreview.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me._cmdPreview.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._cmdPreview.Image = CType(resources.GetObject("btnAddfolderinfo.Image"), System.Drawing.Image)
        Me._cmdPreview.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._cmdPreview.Location = New System.Drawing.Point(568, 6)
        Me._cmdPreview.Name = "btnAddfolderinfo"
        Me._cmdPreview.Size = New System.Drawing.Size(22, 22)
        Me._cmdPreview.TabIndex = 8
        Me._cmdPreview.UseVisualStyleBackColor = False
        '
        '_cmdAddAccount
        '
        Me._cmdAddAccount.Location = New System.Drawing.Point(583, 145)
        Me._cmdAddAccount.Name = "cmdRemove"
        Me._cmdAddAccount.Size = New System.Drawing.Size(63, 23)
        Me._cmdAddAccount.TabIndex = 5
        Me._cmdAddAccount.Text = "Re&move"
        Me._cmdAddAccount.UseVisualStyleBackColor = True
        '
        'AddServer
        '
        Me.AddServer.BackColor = System.Drawing.SystemColors.ControlLight
        Me.AddServer.Location = New System.Drawing.Point(583, 60)
        Me.AddServer.Name = "AddServer"
        Me.AddServer.Size = New System.Drawing.Size(63, 25)
        Me.AddServer.TabIndex = 3
        Me.AddServer.Text = "&Add From"
        Me.AddServer.UseVisualStyleBackColor = False
        '
        'cmdImportFolderUNCPathFromFile
        '
        Me.cmdImportFolderUNCPathFromFile.BackColor = System.Drawing.SystemColors.Control
        Me.cmdImportFolderUNCPathFromFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdImportFolderUNCPathFromFile.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdImportFolderUNCPathFromFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdImportFolderUNCPathFromFile.Location = New System.Drawing.Point(583, 100)
        Me.cmdImportFolderUNCPathFromFile.Name = "cmdImportFolderUNCPathFromFile"
        Me.cmdImportFolderUNCPathFromFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdImportFolderUNCPathFromFile.Size = New System.Drawing.Size(63, 25)
        Me.cmdImportFolderUNCPathFromFile.TabIndex = 4
        Me.cmdImportFolderUNCPathFromFile.Text = "&Import"
        Me.cmdImportFolderUNCPathFromFile.UseVisualStyleBackColor = False
        '
        'txtFolderPath
        '
        Me.txtFolderPath.AcceptsReturn = True
        Me.txtFolderPath.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtFolderPath.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystem
        Me.txtFolderPath.BackColor = System.Drawing.SystemColors.Window
        Me.txtFolderPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFolderPath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFolderPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFolderPath.Location = New System.Drawing.Point(140, 5)
        Me.txtFolderPath.MaxLength = 0
        Me.txtFolderPath.Name = "txtFolderPath"
        Me.txtFolderPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFolderPath.Size = New System.Drawing.Size(362, 21)
        Me.txtFolderPath.TabIndex = 0
        '
        'cmdAddFolder
        '
        Me.cmdAddFolder.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddFolder.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddFolder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddFolder.Location = New System.Drawing.Point(508, 3)
        Me.cmdAddFolder.Name = "cmdAddFolder"
        Me.cmdAddFolder.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAddFolder.Size = New System.Drawing.Size(60, 23)
        Me.cmdAddFolder.TabIndex = 1
        Me.cmdAddFolder.Text = "Ad&d"
        Me.cmdAddFolder.UseVisualStyleBackColor = False
        '
        'lvwFolders
        '
        Me.lvwFolders.BackColor = System.Drawing.SystemColors.Window
        Me.lvwFolders.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwFolders.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwFolders.HideSelection = False
        Me.lvwFolders.LabelEdit = True
        Me.lvwFolders.Location = New System.Drawing.Point(14, 64)
        Me.lvwFolders.Name = "lvwFolders"
        Me.lvwFolders.Size = New System.Drawing.Size(554, 236)
        Me.lvwFolders.TabIndex = 6
        Me.lvwFolders.UseCompatibleStateImageBehavior = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(14, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(122, 13)
        Me.Label1.TabIndex = 74
        Me.Label1.Text = "Share/Folder UNC Path:"
        '
        'DetailsPanel
        '
        Me.DetailsPanel.Controls.Add(Me._txtAccountName)
        Me.DetailsPanel.Controls.Add(Me._txtAccountFilter)
        Me.DetailsPanel.Controls.Add(Me._lblFolderPath)
        Me.DetailsPanel.Controls.Add(Me._lblPageTitle)
        Me.DetailsPanel.Location = New System.Drawing.Point(0, 86)
        Me.DetailsPanel.Name = "pnlReportName"
        Me.DetailsPanel.Size = New System.Drawing.Size(674, 333)
        Me.DetailsPanel.TabIndex = 15
        '
        '_txtAccountName
        '
        Me._txtAccountName.Location = New System.Drawing.Point(151, 64)
        Me._txtAccountName.Name = "txtReportDecription"
        Me._txtAccountName.Size = New System.Drawing.Size(371, 20)
        Me._txtAccountName.TabIndex = 3
        '
        '_txtAccountFilter
        '
        Me._txtAccountFilter.Location = New System.Drawing.Point(151, 25)
        Me._txtAccountFilter.Name = "txtReportName"
        Me._txtAccountFilter.Size = New System.Drawing.Size(241, 20)
        Me._txtAccountFilter.TabIndex = 2
        '
        '_lblFolderPath
        '
        Me._lblFolderPath.AutoSize = True
        Me._lblFolderPath.Location = New System.Drawing.Point(39, 67)
        Me._lblFolderPath.Name = "Label10"
        Me._lblFolderPath.Size = New System.Drawing.Size(110, 13)
        Me._lblFolderPath.TabIndex = 1
        Me._lblFolderPath.Text = "Template Description:"
        Me._lblFolderPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_lblPageTitle
        '
        Me._lblPageTitle.AutoSize = True
        Me._lblPageTitle.Location = New System.Drawing.Point(39, 28)
        Me._lblPageTitle.Name = "Label11"
        Me._lblPageTitle.Size = New System.Drawing.Size(85, 13)
        Me._lblPageTitle.TabIndex = 0
        Me._lblPageTitle.Text = "Template Name:"
        Me._lblPageTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FolderLayoutPanel
        '
        Me.FolderLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.FolderLayoutPanel.ColumnCount = 1
        Me.FolderLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FolderLayoutPanel.Location = New System.Drawing.Point(0, 78)
        Me.FolderLayoutPanel.Name = "TableLayoutPanel1"
        Me.FolderLayoutPanel.RowCount = 1
        Me.FolderLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FolderLayoutPanel.Size = New System.Drawing.Size(693, 3)
        Me.FolderLayoutPanel.TabIndex = 164
        '
        'pnlAccountsSelection
        '
        Me.pnlAccountsSelection.BackColor = System.Drawing.SystemColors.Control
        Me.pnlAccountsSelection.Controls.Add(Me._cmdRefresh)
        Me.pnlAccountsSelection.Controls.Add(Me._lblAccountCount)
        Me.pnlAccountsSelection.Controls.Add(Me._lblFolderCount)
        Me.pnlAccountsSelection.Controls.Add(Me._lblStatus)
        Me.pnlAccountsSelection.Controls.Add(Me._cmdEditAccount)
        Me.pnlAccountsSelection.Controls.Add(Me._cmdRemoveSelected)
        Me.pnlAccountsSelection.Controls.Add(Me._cboAccountType)
        Me.pnlAccountsSelection.Controls.Add(Me._cmdDeselectAll)
        Me.pnlAccountsSelection.Controls.Add(Me._cmdSelectAll)
        Me.pnlAccountsSelection.Controls.Add(Me._cmdRemoveAccount)
        Me.pnlAccountsSelection.Controls.Add(Me._cmdMoveUp)
        Me.pnlAccountsSelection.Controls.Add(Me._txtAccountSearch)
        Me.pnlAccountsSelection.Controls.Add(Me.lvwSelectedAccounts)
        Me.pnlAccountsSelection.Controls.Add(Me.ListView3)
        Me.pnlAccountsSelection.Controls.Add(Me.Label4)
        Me.pnlAccountsSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.pnlAccountsSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlAccountsSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlAccountsSelection.Location = New System.Drawing.Point(0, 86)
        Me.pnlAccountsSelection.Name = "pnlAccountsSelection"
        Me.pnlAccountsSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnlAccountsSelection.Size = New System.Drawing.Size(674, 333)
        Me.pnlAccountsSelection.TabIndex = 165
        Me.pnlAccountsSelection.Tag = "usersel"
        '
        '_cmdRefresh
        '
        Me._cmdRefresh.AutoSize = True
        Me._cmdRefresh.BackColor = System.Drawing.SystemColors.Control
        Me._cmdRefresh.Cursor = System.Windows.Forms.Cursors.Hand
        Me._cmdRefresh.FlatAppearance.BorderSize = 0
        Me._cmdRefresh.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me._cmdRefresh.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._cmdRefresh.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me._cmdRefresh.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._cmdRefresh.Location = New System.Drawing.Point(475, 67)
        Me._cmdRefresh.Name = "Button1"
        Me._cmdRefresh.Size = New System.Drawing.Size(22, 22)
        Me._cmdRefresh.TabIndex = 171
        Me._cmdRefresh.UseVisualStyleBackColor = False
        '
        '_lblAccountCount
        '
        Me._lblAccountCount.AutoSize = True
        Me._lblAccountCount.Location = New System.Drawing.Point(92, 40)
        Me._lblAccountCount.Name = "Label5"
        Me._lblAccountCount.Size = New System.Drawing.Size(154, 14)
        Me._lblAccountCount.TabIndex = 170
        Me._lblAccountCount.Text = "Accounts from domain\server:"
        '
        '_lblFolderCount
        '
        Me._lblFolderCount.AutoSize = True
        Me._lblFolderCount.Location = New System.Drawing.Point(138, 9)
        Me._lblFolderCount.Name = "Label7"
        Me._lblFolderCount.Size = New System.Drawing.Size(106, 14)
        Me._lblFolderCount.TabIndex = 169
        Me._lblFolderCount.Text = "Enter account name:"
        '
        '_lblStatus
        '
        Me._lblStatus.AutoSize = True
        Me._lblStatus.Location = New System.Drawing.Point(21, 70)
        Me._lblStatus.Name = "lblSpecifyAccountName"
        Me._lblStatus.Size = New System.Drawing.Size(228, 14)
        Me._lblStatus.TabIndex = 168
        Me._lblStatus.Text = "Accounts from Scan Profiles (Users/Groups):"
        '
        '_cmdEditAccount
        '
        Me._cmdEditAccount.Location = New System.Drawing.Point(570, 158)
        Me._cmdEditAccount.Name = "cmdReset"
        Me._cmdEditAccount.Size = New System.Drawing.Size(92, 23)
        Me._cmdEditAccount.TabIndex = 5
        Me._cmdEditAccount.Text = "Re&set"
        Me._cmdEditAccount.UseVisualStyleBackColor = True
        '
        '_cmdRemoveSelected
        '
        Me._cmdRemoveSelected.Location = New System.Drawing.Point(255, 36)
        Me._cmdRemoveSelected.Name = "cmdBrowse"
        Me._cmdRemoveSelected.Size = New System.Drawing.Size(214, 22)
        Me._cmdRemoveSelected.TabIndex = 2
        Me._cmdRemoveSelected.Text = "B&rowse and Select"
        Me._cmdRemoveSelected.UseVisualStyleBackColor = True
        '
        '_cboAccountType
        '
        Me._cboAccountType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cboAccountType.FormattingEnabled = True
        Me._cboAccountType.Location = New System.Drawing.Point(255, 66)
        Me._cboAccountType.Name = "cboSavedUserProfiiles"
        Me._cboAccountType.Size = New System.Drawing.Size(214, 22)
        Me._cboAccountType.TabIndex = 3
        '
        '_cmdDeselectAll
        '
        Me._cmdDeselectAll.Location = New System.Drawing.Point(570, 125)
        Me._cmdDeselectAll.Name = "cmdRemoveAccounts"
        Me._cmdDeselectAll.Size = New System.Drawing.Size(92, 23)
        Me._cmdDeselectAll.TabIndex = 4
        Me._cmdDeselectAll.Text = " Rem&ove"
        Me._cmdDeselectAll.UseVisualStyleBackColor = True
        '
        '_cmdSelectAll
        '
        Me._cmdSelectAll.Location = New System.Drawing.Point(661, 309)
        Me._cmdSelectAll.Name = "cmdLoadLocalAccounts"
        Me._cmdSelectAll.Size = New System.Drawing.Size(10, 23)
        Me._cmdSelectAll.TabIndex = 163
        Me._cmdSelectAll.Text = " &Local Accounts..."
        Me._cmdSelectAll.UseVisualStyleBackColor = True
        Me._cmdSelectAll.Visible = False
        '
        '_cmdRemoveAccount
        '
        Me._cmdRemoveAccount.AutoSize = True
        Me._cmdRemoveAccount.BackColor = System.Drawing.SystemColors.Control
        Me._cmdRemoveAccount.Cursor = System.Windows.Forms.Cursors.Hand
        Me._cmdRemoveAccount.FlatAppearance.BorderSize = 0
        Me._cmdRemoveAccount.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me._cmdRemoveAccount.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._cmdRemoveAccount.Image = CType(resources.GetObject("cmdUserAcctInfo.Image"), System.Drawing.Image)
        Me._cmdRemoveAccount.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._cmdRemoveAccount.Location = New System.Drawing.Point(578, 6)
        Me._cmdRemoveAccount.Name = "cmdUserAcctInfo"
        Me._cmdRemoveAccount.Size = New System.Drawing.Size(22, 22)
        Me._cmdRemoveAccount.TabIndex = 152
        Me._cmdRemoveAccount.UseVisualStyleBackColor = False
        '
        '_cmdMoveUp
        '
        Me._cmdMoveUp.Image = CType(resources.GetObject("cmdAdUserAccounts.Image"), System.Drawing.Image)
        Me._cmdMoveUp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._cmdMoveUp.Location = New System.Drawing.Point(480, 4)
        Me._cmdMoveUp.Name = "cmdAdUserAccounts"
        Me._cmdMoveUp.Size = New System.Drawing.Size(93, 23)
        Me._cmdMoveUp.TabIndex = 1
        Me._cmdMoveUp.Text = "A&dd to list"
        Me._cmdMoveUp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me._cmdMoveUp.UseVisualStyleBackColor = True
        '
        '_txtAccountSearch
        '
        Me._txtAccountSearch.Location = New System.Drawing.Point(255, 7)
        Me._txtAccountSearch.Name = "txtSpecifyAccountName"
        Me._txtAccountSearch.Size = New System.Drawing.Size(214, 20)
        Me._txtAccountSearch.TabIndex = 0
        '
        'lvwSelectedAccounts
        '
        Me.lvwSelectedAccounts.BackColor = System.Drawing.SystemColors.Window
        Me.lvwSelectedAccounts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSelectedAccounts.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwSelectedAccounts.HideSelection = False
        Me.lvwSelectedAccounts.LabelEdit = True
        Me.lvwSelectedAccounts.Location = New System.Drawing.Point(23, 125)
        Me.lvwSelectedAccounts.Name = "lvwSelectedAccounts"
        Me.lvwSelectedAccounts.Size = New System.Drawing.Size(539, 198)
        Me.lvwSelectedAccounts.TabIndex = 6
        Me.lvwSelectedAccounts.UseCompatibleStateImageBehavior = False
        Me.lvwSelectedAccounts.View = System.Windows.Forms.View.Details
        '
        'ListView3
        '
        Me.ListView3.BackColor = System.Drawing.SystemColors.Window
        Me.ListView3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListView3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ListView3.LabelEdit = True
        Me.ListView3.Location = New System.Drawing.Point(700, 285)
        Me.ListView3.Name = "ListView3"
        Me.ListView3.Size = New System.Drawing.Size(10, 10)
        Me.ListView3.TabIndex = 58
        Me.ListView3.UseCompatibleStateImageBehavior = False
        Me.ListView3.Visible = False
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(20, 98)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(207, 15)
        Me.Label4.TabIndex = 135
        Me.Label4.Text = "Selected Accounts"
        '
        'OptionsPanel
        '
        Me.OptionsPanel.Controls.Add(Me.BrowseFolderButton)
        Me.OptionsPanel.Controls.Add(Me.InheritCheckBox)
        Me.OptionsPanel.Controls.Add(Me.OptionsPanel2)
        Me.OptionsPanel.Controls.Add(Me.ReplaceCheckBox)
        Me.OptionsPanel.Controls.Add(Me._cmdNext)
        Me.OptionsPanel.Controls.Add(Me.ValueLabel)
        Me.OptionsPanel.Controls.Add(Me.TitleLabel)
        Me.OptionsPanel.Controls.Add(Me._cmdFinish)
        Me.OptionsPanel.Controls.Add(Me._cmdBack)
        Me.OptionsPanel.Controls.Add(Me._optDeny)
        Me.OptionsPanel.Controls.Add(Me.SummaryPanel)
        Me.OptionsPanel.Controls.Add(Me._chkInheritPermissions)
        Me.OptionsPanel.Controls.Add(Me._optReadOnly)
        Me.OptionsPanel.Controls.Add(Me._cmdApply)
        Me.OptionsPanel.Location = New System.Drawing.Point(0, 87)
        Me.OptionsPanel.Name = "pnlApplyRules"
        Me.OptionsPanel.Size = New System.Drawing.Size(674, 333)
        Me.OptionsPanel.TabIndex = 4
        '
        'BrowseFolderButton
        '
        Me.BrowseFolderButton.AutoSize = True
        Me.BrowseFolderButton.BackColor = System.Drawing.SystemColors.Control
        Me.BrowseFolderButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BrowseFolderButton.FlatAppearance.BorderSize = 0
        Me.BrowseFolderButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.BrowseFolderButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BrowseFolderButton.Image = CType(resources.GetObject("btnIncludeDescendantsInfo.Image"), System.Drawing.Image)
        Me.BrowseFolderButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BrowseFolderButton.Location = New System.Drawing.Point(619, 107)
        Me.BrowseFolderButton.Name = "btnIncludeDescendantsInfo"
        Me.BrowseFolderButton.Size = New System.Drawing.Size(22, 22)
        Me.BrowseFolderButton.TabIndex = 175
        Me.BrowseFolderButton.UseVisualStyleBackColor = False
        '
        'InheritCheckBox
        '
        Me.InheritCheckBox.AutoSize = True
        Me.InheritCheckBox.Location = New System.Drawing.Point(86, 109)
        Me.InheritCheckBox.Name = "ChkIncludeDescendants"
        Me.InheritCheckBox.Size = New System.Drawing.Size(529, 17)
        Me.InheritCheckBox.TabIndex = 174
        Me.InheritCheckBox.Text = "Also apply the above to subfolders and files that do not have inheritance set (no" & _
            "n-inherited folders and files)"
        Me.InheritCheckBox.UseVisualStyleBackColor = True
        '
        'OptionsPanel2
        '
        Me.OptionsPanel2.Controls.Add(Me.BrowseButton2)
        Me.OptionsPanel2.Controls.Add(Me.SecondaryButton)
        Me.OptionsPanel2.Controls.Add(Me.AllowRadioButton)
        Me.OptionsPanel2.Controls.Add(Me.DenyRadioButton2)
        Me.OptionsPanel2.Location = New System.Drawing.Point(49, 60)
        Me.OptionsPanel2.Name = "PnlexistingAccountRule"
        Me.OptionsPanel2.Size = New System.Drawing.Size(603, 47)
        Me.OptionsPanel2.TabIndex = 7
        '
        'BrowseButton2
        '
        Me.BrowseButton2.AutoSize = True
        Me.BrowseButton2.BackColor = System.Drawing.SystemColors.Control
        Me.BrowseButton2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BrowseButton2.FlatAppearance.BorderSize = 0
        Me.BrowseButton2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.BrowseButton2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BrowseButton2.Image = CType(resources.GetObject("cmdAddpermission.Image"), System.Drawing.Image)
        Me.BrowseButton2.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BrowseButton2.Location = New System.Drawing.Point(339, 1)
        Me.BrowseButton2.Name = "cmdAddpermission"
        Me.BrowseButton2.Size = New System.Drawing.Size(22, 22)
        Me.BrowseButton2.TabIndex = 155
        Me.BrowseButton2.UseVisualStyleBackColor = False
        '
        'SecondaryButton
        '
        Me.SecondaryButton.AutoSize = True
        Me.SecondaryButton.BackColor = System.Drawing.SystemColors.Control
        Me.SecondaryButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SecondaryButton.FlatAppearance.BorderSize = 0
        Me.SecondaryButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.SecondaryButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SecondaryButton.Image = CType(resources.GetObject("cmdReplaceexistAcc.Image"), System.Drawing.Image)
        Me.SecondaryButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.SecondaryButton.Location = New System.Drawing.Point(371, 24)
        Me.SecondaryButton.Name = "cmdReplaceexistAcc"
        Me.SecondaryButton.Size = New System.Drawing.Size(22, 22)
        Me.SecondaryButton.TabIndex = 154
        Me.SecondaryButton.UseVisualStyleBackColor = False
        '
        'AllowRadioButton
        '
        Me.AllowRadioButton.AutoSize = True
        Me.AllowRadioButton.Location = New System.Drawing.Point(20, 25)
        Me.AllowRadioButton.Name = "rdoResetAccount"
        Me.AllowRadioButton.Size = New System.Drawing.Size(347, 17)
        Me.AllowRadioButton.TabIndex = 2
        Me.AllowRadioButton.TabStop = True
        Me.AllowRadioButton.Text = "Replace the account's existing permissions with the new permissions"
        Me.AllowRadioButton.UseVisualStyleBackColor = True
        '
        'DenyRadioButton2
        '
        Me.DenyRadioButton2.AutoSize = True
        Me.DenyRadioButton2.Location = New System.Drawing.Point(20, 2)
        Me.DenyRadioButton2.Name = "rdoAddAccount"
        Me.DenyRadioButton2.Size = New System.Drawing.Size(316, 17)
        Me.DenyRadioButton2.TabIndex = 1
        Me.DenyRadioButton2.TabStop = True
        Me.DenyRadioButton2.Text = "Add the new permissions to the account's existing permissions"
        Me.DenyRadioButton2.UseVisualStyleBackColor = True
        '
        'ReplaceCheckBox
        '
        Me.ReplaceCheckBox.AutoSize = True
        Me.ReplaceCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReplaceCheckBox.Location = New System.Drawing.Point(15, 211)
        Me.ReplaceCheckBox.Name = "chkinheritancerule"
        Me.ReplaceCheckBox.Size = New System.Drawing.Size(128, 17)
        Me.ReplaceCheckBox.TabIndex = 12
        Me.ReplaceCheckBox.Text = "Inheritance Rule :"
        Me.ReplaceCheckBox.UseVisualStyleBackColor = True
        '
        '_cmdNext
        '
        Me._cmdNext.AutoSize = True
        Me._cmdNext.BackColor = System.Drawing.SystemColors.Control
        Me._cmdNext.Cursor = System.Windows.Forms.Cursors.Hand
        Me._cmdNext.FlatAppearance.BorderSize = 0
        Me._cmdNext.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me._cmdNext.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._cmdNext.Image = CType(resources.GetObject("cmdviewchildExplicit.Image"), System.Drawing.Image)
        Me._cmdNext.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._cmdNext.Location = New System.Drawing.Point(236, 179)
        Me._cmdNext.Name = "cmdviewchildExplicit"
        Me._cmdNext.Size = New System.Drawing.Size(22, 22)
        Me._cmdNext.TabIndex = 169
        Me._cmdNext.UseVisualStyleBackColor = False
        '
        'ValueLabel
        '
        Me.ValueLabel.AutoSize = True
        Me.ValueLabel.Location = New System.Drawing.Point(46, 42)
        Me.ValueLabel.Name = "Label8"
        Me.ValueLabel.Size = New System.Drawing.Size(289, 13)
        Me.ValueLabel.TabIndex = 157
        Me.ValueLabel.Text = "  If the selected account already exists in the permissions list"
        '
        'TitleLabel
        '
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleLabel.Location = New System.Drawing.Point(12, 4)
        Me.TitleLabel.Name = "Label6"
        Me.TitleLabel.Size = New System.Drawing.Size(105, 13)
        Me.TitleLabel.TabIndex = 156
        Me.TitleLabel.Text = "Assignment Rule:"
        '
        '_cmdFinish
        '
        Me._cmdFinish.AutoSize = True
        Me._cmdFinish.BackColor = System.Drawing.SystemColors.Control
        Me._cmdFinish.Cursor = System.Windows.Forms.Cursors.Hand
        Me._cmdFinish.FlatAppearance.BorderSize = 0
        Me._cmdFinish.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me._cmdFinish.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._cmdFinish.Image = CType(resources.GetObject("cmdremovechildexplicit.Image"), System.Drawing.Image)
        Me._cmdFinish.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._cmdFinish.Location = New System.Drawing.Point(465, 150)
        Me._cmdFinish.Name = "cmdremovechildexplicit"
        Me._cmdFinish.Size = New System.Drawing.Size(22, 22)
        Me._cmdFinish.TabIndex = 168
        Me._cmdFinish.UseVisualStyleBackColor = False
        '
        '_cmdBack
        '
        Me._cmdBack.AutoSize = True
        Me._cmdBack.BackColor = System.Drawing.SystemColors.Control
        Me._cmdBack.Cursor = System.Windows.Forms.Cursors.Hand
        Me._cmdBack.FlatAppearance.BorderSize = 0
        Me._cmdBack.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me._cmdBack.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._cmdBack.Image = CType(resources.GetObject("cmdReplaceAllAccinfo.Image"), System.Drawing.Image)
        Me._cmdBack.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._cmdBack.Location = New System.Drawing.Point(464, 129)
        Me._cmdBack.Name = "cmdReplaceAllAccinfo"
        Me._cmdBack.Size = New System.Drawing.Size(22, 22)
        Me._cmdBack.TabIndex = 153
        Me._cmdBack.UseVisualStyleBackColor = False
        '
        '_optDeny
        '
        Me._optDeny.AutoSize = True
        Me._optDeny.Location = New System.Drawing.Point(28, 21)
        Me._optDeny.Name = "rdobtnApplyRule"
        Me._optDeny.Size = New System.Drawing.Size(302, 17)
        Me._optDeny.TabIndex = 6
        Me._optDeny.TabStop = True
        Me._optDeny.Text = "Add the selected permissions to the existing permissions list"
        Me._optDeny.UseVisualStyleBackColor = True
        '
        'SummaryPanel
        '
        Me.SummaryPanel.Controls.Add(Me._optFullControl)
        Me.SummaryPanel.Controls.Add(Me._optReadWrite)
        Me.SummaryPanel.Controls.Add(Me.SearchPanel)
        Me.SummaryPanel.Controls.Add(Me._cmdHelp)
        Me.SummaryPanel.Location = New System.Drawing.Point(13, 230)
        Me.SummaryPanel.Name = "pnlAdvancedrule"
        Me.SummaryPanel.Size = New System.Drawing.Size(558, 97)
        Me.SummaryPanel.TabIndex = 13
        '
        '_optFullControl
        '
        Me._optFullControl.AutoSize = True
        Me._optFullControl.Location = New System.Drawing.Point(15, 2)
        Me._optFullControl.Name = "rdobtnAllowInheritance"
        Me._optFullControl.Size = New System.Drawing.Size(264, 17)
        Me._optFullControl.TabIndex = 14
        Me._optFullControl.TabStop = True
        Me._optFullControl.Text = "Allow inherited permissions from this object's parent"
        Me._optFullControl.UseVisualStyleBackColor = True
        '
        '_optReadWrite
        '
        Me._optReadWrite.AutoSize = True
        Me._optReadWrite.Location = New System.Drawing.Point(15, 22)
        Me._optReadWrite.Name = "rdobtnDenyInheritance"
        Me._optReadWrite.Size = New System.Drawing.Size(266, 17)
        Me._optReadWrite.TabIndex = 15
        Me._optReadWrite.TabStop = True
        Me._optReadWrite.Text = "Block inherited permissions from this object's parent"
        Me._optReadWrite.UseVisualStyleBackColor = True
        '
        'SearchPanel
        '
        Me.SearchPanel.Controls.Add(Me.AddButton)
        Me.SearchPanel.Controls.Add(Me.InheritRadioButton)
        Me.SearchPanel.Controls.Add(Me.ThisFolderRadioButton)
        Me.SearchPanel.Controls.Add(Me.RemoveButton2)
        Me.SearchPanel.Location = New System.Drawing.Point(35, 42)
        Me.SearchPanel.Name = "pnlDenyInheritance"
        Me.SearchPanel.Size = New System.Drawing.Size(450, 51)
        Me.SearchPanel.TabIndex = 16
        '
        'AddButton
        '
        Me.AddButton.AutoSize = True
        Me.AddButton.BackColor = System.Drawing.SystemColors.Control
        Me.AddButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddButton.FlatAppearance.BorderSize = 0
        Me.AddButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.AddButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.AddButton.Image = CType(resources.GetObject("cmdRemoveinherit.Image"), System.Drawing.Image)
        Me.AddButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.AddButton.Location = New System.Drawing.Point(187, 24)
        Me.AddButton.Name = "cmdRemoveinherit"
        Me.AddButton.Size = New System.Drawing.Size(22, 22)
        Me.AddButton.TabIndex = 157
        Me.AddButton.UseVisualStyleBackColor = False
        '
        'InheritRadioButton
        '
        Me.InheritRadioButton.AutoSize = True
        Me.InheritRadioButton.Location = New System.Drawing.Point(20, 26)
        Me.InheritRadioButton.Name = "rdobtnRemoveinheritance"
        Me.InheritRadioButton.Size = New System.Drawing.Size(165, 17)
        Me.InheritRadioButton.TabIndex = 2
        Me.InheritRadioButton.TabStop = True
        Me.InheritRadioButton.Text = "Remove inherited permissions"
        Me.InheritRadioButton.UseVisualStyleBackColor = True
        '
        'ThisFolderRadioButton
        '
        Me.ThisFolderRadioButton.AutoSize = True
        Me.ThisFolderRadioButton.Location = New System.Drawing.Point(21, 4)
        Me.ThisFolderRadioButton.Name = "rdobtnCopyinheritance"
        Me.ThisFolderRadioButton.Size = New System.Drawing.Size(149, 17)
        Me.ThisFolderRadioButton.TabIndex = 1
        Me.ThisFolderRadioButton.TabStop = True
        Me.ThisFolderRadioButton.Text = "Copy inherited permissions"
        Me.ThisFolderRadioButton.UseVisualStyleBackColor = True
        '
        'RemoveButton2
        '
        Me.RemoveButton2.AutoSize = True
        Me.RemoveButton2.BackColor = System.Drawing.SystemColors.Control
        Me.RemoveButton2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RemoveButton2.FlatAppearance.BorderSize = 0
        Me.RemoveButton2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.RemoveButton2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RemoveButton2.Image = CType(resources.GetObject("cmdCopyinherit.Image"), System.Drawing.Image)
        Me.RemoveButton2.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.RemoveButton2.Location = New System.Drawing.Point(173, 5)
        Me.RemoveButton2.Name = "cmdCopyinherit"
        Me.RemoveButton2.Size = New System.Drawing.Size(22, 22)
        Me.RemoveButton2.TabIndex = 156
        Me.RemoveButton2.UseVisualStyleBackColor = False
        '
        '_cmdHelp
        '
        Me._cmdHelp.AutoSize = True
        Me._cmdHelp.BackColor = System.Drawing.SystemColors.Control
        Me._cmdHelp.Cursor = System.Windows.Forms.Cursors.Hand
        Me._cmdHelp.FlatAppearance.BorderSize = 0
        Me._cmdHelp.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me._cmdHelp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._cmdHelp.Image = CType(resources.GetObject("cmdAllowinherit.Image"), System.Drawing.Image)
        Me._cmdHelp.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._cmdHelp.Location = New System.Drawing.Point(279, 1)
        Me._cmdHelp.Name = "cmdAllowinherit"
        Me._cmdHelp.Size = New System.Drawing.Size(22, 22)
        Me._cmdHelp.TabIndex = 167
        Me._cmdHelp.UseVisualStyleBackColor = False
        '
        '_chkInheritPermissions
        '
        Me._chkInheritPermissions.AutoSize = True
        Me._chkInheritPermissions.Location = New System.Drawing.Point(27, 153)
        Me._chkInheritPermissions.Name = "chkRemoveExplicity"
        Me._chkInheritPermissions.Size = New System.Drawing.Size(435, 17)
        Me._chkInheritPermissions.TabIndex = 9
        Me._chkInheritPermissions.Text = "Replace all child object existing permissions with inheritable permissions from t" & _
            "his object"
        Me._chkInheritPermissions.UseVisualStyleBackColor = True
        '
        '_optReadOnly
        '
        Me._optReadOnly.AutoSize = True
        Me._optReadOnly.Location = New System.Drawing.Point(26, 129)
        Me._optReadOnly.Name = "rdobtnRemoveallAccount"
        Me._optReadOnly.Size = New System.Drawing.Size(430, 17)
        Me._optReadOnly.TabIndex = 5
        Me._optReadOnly.TabStop = True
        Me._optReadOnly.Text = "Remove all existing accounts and replace with the selected accounts and permissio" & _
            "ns"
        Me._optReadOnly.UseVisualStyleBackColor = True
        '
        '_cmdApply
        '
        Me._cmdApply.Enabled = False
        Me._cmdApply.Location = New System.Drawing.Point(26, 176)
        Me._cmdApply.Name = "btnShowExistChildpermissions"
        Me._cmdApply.Size = New System.Drawing.Size(204, 26)
        Me._cmdApply.TabIndex = 10
        Me._cmdApply.Text = "&Export child objects existing permissions"
        Me._cmdApply.UseVisualStyleBackColor = True
        '
        'RadioPanel
        '
        Me.RadioPanel.Controls.Add(Me._chkApplyToSubfolders)
        Me.RadioPanel.Controls.Add(Me._lblPermissionLevel)
        Me.RadioPanel.Controls.Add(Me._cboPermissionLevel)
        Me.RadioPanel.Controls.Add(Me._grpInheritance)
        Me.RadioPanel.Controls.Add(Me._grpAccessType)
        Me.RadioPanel.Location = New System.Drawing.Point(0, 87)
        Me.RadioPanel.Name = "pnlPermissions"
        Me.RadioPanel.Size = New System.Drawing.Size(674, 333)
        Me.RadioPanel.TabIndex = 164
        Me.RadioPanel.Tag = "permissions"
        '
        '_chkApplyToSubfolders
        '
        Me._chkApplyToSubfolders.AutoSize = True
        Me._chkApplyToSubfolders.Location = New System.Drawing.Point(17, 306)
        Me._chkApplyToSubfolders.Name = "chkImmediateDir"
        Me._chkApplyToSubfolders.Size = New System.Drawing.Size(395, 17)
        Me._chkApplyToSubfolders.TabIndex = 129
        Me._chkApplyToSubfolders.Text = "Apply these permissions to objects and/or containers within this container only."
        Me._chkApplyToSubfolders.UseVisualStyleBackColor = True
        '
        '_lblPermissionLevel
        '
        Me._lblPermissionLevel.AutoSize = True
        Me._lblPermissionLevel.Location = New System.Drawing.Point(14, 281)
        Me._lblPermissionLevel.Name = "Label2"
        Me._lblPermissionLevel.Size = New System.Drawing.Size(60, 13)
        Me._lblPermissionLevel.TabIndex = 121
        Me._lblPermissionLevel.Text = "Apply onto:"
        '
        '_cboPermissionLevel
        '
        Me._cboPermissionLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cboPermissionLevel.FormattingEnabled = True
        Me._cboPermissionLevel.Items.AddRange(New Object() {"This folder only", "This folder, subfolders and files", "This folder and subfolders", "This folder and files", "Subfolders and files only", "Subfolders only", "Files only"})
        Me._cboPermissionLevel.Location = New System.Drawing.Point(75, 279)
        Me._cboPermissionLevel.Name = "cmboxRightsOption"
        Me._cboPermissionLevel.Size = New System.Drawing.Size(219, 21)
        Me._cboPermissionLevel.TabIndex = 120
        '
        '_grpInheritance
        '
        Me._grpInheritance.Controls.Add(Me._optThisFolderOnly)
        Me._grpInheritance.Controls.Add(Me._optSubfoldersOnly)
        Me._grpInheritance.ForeColor = System.Drawing.SystemColors.ControlText
        Me._grpInheritance.Location = New System.Drawing.Point(11, 223)
        Me._grpInheritance.Name = "GroupBox3"
        Me._grpInheritance.Size = New System.Drawing.Size(651, 42)
        Me._grpInheritance.TabIndex = 14
        Me._grpInheritance.TabStop = False
        Me._grpInheritance.Text = "Access Control Type:"
        '
        '_optThisFolderOnly
        '
        Me._optThisFolderOnly.AutoSize = True
        Me._optThisFolderOnly.Location = New System.Drawing.Point(116, 17)
        Me._optThisFolderOnly.Name = "rdobtnDeny"
        Me._optThisFolderOnly.Size = New System.Drawing.Size(50, 17)
        Me._optThisFolderOnly.TabIndex = 7
        Me._optThisFolderOnly.TabStop = True
        Me._optThisFolderOnly.Text = "Deny"
        Me._optThisFolderOnly.UseVisualStyleBackColor = True
        '
        '_optSubfoldersOnly
        '
        Me._optSubfoldersOnly.AutoSize = True
        Me._optSubfoldersOnly.Location = New System.Drawing.Point(38, 17)
        Me._optSubfoldersOnly.Name = "rdobtnAllow"
        Me._optSubfoldersOnly.Size = New System.Drawing.Size(50, 17)
        Me._optSubfoldersOnly.TabIndex = 6
        Me._optSubfoldersOnly.TabStop = True
        Me._optSubfoldersOnly.Text = "Allow"
        Me._optSubfoldersOnly.UseVisualStyleBackColor = True
        '
        '_grpAccessType
        '
        Me._grpAccessType.Controls.Add(Me.FolderTreeView)
        Me._grpAccessType.Controls.Add(Me._folderTree)
        Me._grpAccessType.ForeColor = System.Drawing.SystemColors.ControlText
        Me._grpAccessType.Location = New System.Drawing.Point(8, 6)
        Me._grpAccessType.Name = "GroupBox4"
        Me._grpAccessType.Size = New System.Drawing.Size(657, 211)
        Me._grpAccessType.TabIndex = 16
        Me._grpAccessType.TabStop = False
        Me._grpAccessType.Text = "Permissions"
        '
        'FolderTreeView
        '
        Me.FolderTreeView.CheckBoxes = True
        Me.FolderTreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FolderTreeView.Location = New System.Drawing.Point(3, 16)
        Me.FolderTreeView.Name = "trvchkPermissions"
        TreeNode1.Name = "Node0"
        TreeNode1.Text = "Full Control"
        TreeNode2.Name = "Node1"
        TreeNode2.Text = "Modify"
        TreeNode3.Name = "Node2"
        TreeNode3.Text = "Read and Execute (List folder contents)"
        TreeNode4.Name = "Node3"
        TreeNode4.Text = "Read"
        TreeNode5.Name = "Node4"
        TreeNode5.Text = "Write"
        TreeNode6.Name = "Node6"
        TreeNode6.Text = "Traverse Folder/Execute File"
        TreeNode7.Name = "Node9"
        TreeNode7.Text = "List Folder/Read Data"
        TreeNode8.Name = "Node10"
        TreeNode8.Text = "Read Attributes"
        TreeNode9.Name = "Node11"
        TreeNode9.Text = "Read Extended Attributes"
        TreeNode10.Name = "Node12"
        TreeNode10.Text = "Create Files/Write Data"
        TreeNode11.Name = "Node13"
        TreeNode11.Text = "Create Folders/Append Data"
        TreeNode12.Name = "Node14"
        TreeNode12.Text = "Write Attributes"
        TreeNode13.Name = "Node15"
        TreeNode13.Text = "Write Extended Attributes"
        TreeNode14.Name = "Node16"
        TreeNode14.Text = "Delete Subfolders and Files"
        TreeNode15.Name = "Node17"
        TreeNode15.Text = "Delete"
        TreeNode16.Name = "Node18"
        TreeNode16.Text = "Read Permissions"
        TreeNode17.Name = "Node19"
        TreeNode17.Text = "Change Permissions"
        TreeNode18.Name = "Node20"
        TreeNode18.Text = "Take Ownership"
        TreeNode19.Name = "Node5"
        TreeNode19.Text = "Advanced Permissions"
        Me.FolderTreeView.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3, TreeNode4, TreeNode5, TreeNode19})
        Me.FolderTreeView.Size = New System.Drawing.Size(651, 192)
        Me.FolderTreeView.TabIndex = 16
        '
        '_folderTree
        '
        Me._folderTree.CheckBoxes = True
        Me._folderTree.Location = New System.Drawing.Point(0, 201)
        Me._folderTree.Name = "trvPermissions"
        TreeNode20.Name = "Node0"
        TreeNode20.Tag = "F1"
        TreeNode20.Text = "Full Control"
        TreeNode21.Name = "Node2"
        TreeNode21.Tag = "b2"
        TreeNode21.Text = "Modify"
        TreeNode22.Name = "Node3"
        TreeNode22.Tag = "b3"
        TreeNode22.Text = "Read and Execute (List folder contents)"
        TreeNode23.Name = "Node7"
        TreeNode23.Tag = "b6"
        TreeNode23.Text = "Read"
        TreeNode24.Name = "Node8"
        TreeNode24.Tag = "b7"
        TreeNode24.Text = "Write"
        TreeNode25.Name = "Node11"
        TreeNode25.Tag = "a2"
        TreeNode25.Text = "Traverse Folder/Execute File"
        TreeNode26.Name = "Node12"
        TreeNode26.Tag = "a3"
        TreeNode26.Text = "List Folder/Read Data"
        TreeNode27.Name = "Node13"
        TreeNode27.Tag = "a4"
        TreeNode27.Text = "Read Attributes"
        TreeNode28.Name = "Node14"
        TreeNode28.Tag = "a5"
        TreeNode28.Text = "Read Extended Attributes"
        TreeNode29.Name = "Node15"
        TreeNode29.Tag = "a6"
        TreeNode29.Text = "Create Files/Write Data"
        TreeNode30.Name = "Node16"
        TreeNode30.Tag = "a7"
        TreeNode30.Text = "Create Folders/Append Data"
        TreeNode31.Name = "Node17"
        TreeNode31.Tag = "a8"
        TreeNode31.Text = "Write Attributes"
        TreeNode32.Name = "Node18"
        TreeNode32.Tag = "a9"
        TreeNode32.Text = "Write Extended Attributes"
        TreeNode33.Name = "Node19"
        TreeNode33.Tag = "a10"
        TreeNode33.Text = "Delete Subfolders and Files"
        TreeNode34.Name = "Node20"
        TreeNode34.Tag = "a11"
        TreeNode34.Text = "Delete"
        TreeNode35.Name = "Node21"
        TreeNode35.Tag = "a12"
        TreeNode35.Text = "Read Permissions"
        TreeNode36.Name = "Node22"
        TreeNode36.Tag = "a13"
        TreeNode36.Text = "Change Permissions"
        TreeNode37.Name = "Node23"
        TreeNode37.Tag = "a14"
        TreeNode37.Text = "Take Ownership"
        TreeNode38.Name = "AdvPermNode"
        TreeNode38.Tag = "RootNode2"
        TreeNode38.Text = "Advanced Permissions"
        Me._folderTree.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode20, TreeNode21, TreeNode22, TreeNode23, TreeNode24, TreeNode38})
        Me._folderTree.Size = New System.Drawing.Size(28, 10)
        Me._folderTree.TabIndex = 15
        Me._folderTree.Visible = False
        '
        'WizardIcon
        '
        Me.WizardIcon.BackColor = System.Drawing.Color.White
        Me.WizardIcon.Dock = System.Windows.Forms.DockStyle.Top
        Me.WizardIcon.Location = New System.Drawing.Point(0, 0)
        Me.WizardIcon.Name = "PictureBox1"
        Me.WizardIcon.Size = New System.Drawing.Size(677, 76)
        Me.WizardIcon.TabIndex = 12
        Me.WizardIcon.TabStop = False
        '
        'ToolTipNavigation
        '
        Me.ToolTipNavigation.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        '
        'PermissionPanel
        '
        Me.PermissionPanel.Controls.Add(Me.DetailLabel)
        Me.PermissionPanel.Controls.Add(Me.DescriptionTextBox)
        Me.PermissionPanel.Location = New System.Drawing.Point(0, 88)
        Me.PermissionPanel.Name = "PnlshowReport"
        Me.PermissionPanel.Size = New System.Drawing.Size(674, 333)
        Me.PermissionPanel.TabIndex = 167
        '
        'DetailLabel
        '
        Me.DetailLabel.AutoSize = True
        Me.DetailLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DetailLabel.Location = New System.Drawing.Point(6, 8)
        Me.DetailLabel.Name = "Label9"
        Me.DetailLabel.Size = New System.Drawing.Size(118, 13)
        Me.DetailLabel.TabIndex = 165
        Me.DetailLabel.Text = "Selection Summary:"
        '
        'DescriptionTextBox
        '
        Me.DescriptionTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.DescriptionTextBox.Location = New System.Drawing.Point(9, 24)
        Me.DescriptionTextBox.Name = "SummaryRichTextBox"
        Me.DescriptionTextBox.ReadOnly = True
        Me.DescriptionTextBox.Size = New System.Drawing.Size(660, 299)
        Me.DescriptionTextBox.TabIndex = 164
        Me.DescriptionTextBox.Text = ""
        '
        'frmGrantPermissionWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(677, 453)
        Me.Controls.Add(Me.pnlAccountsSelection)
        Me.Controls.Add(Me.PermissionPanel)
        Me.Controls.Add(Me.OptionsPanel)
        Me.Controls.Add(Me.pnlFolders)
        Me.Controls.Add(Me.RadioPanel)
        Me.Controls.Add(Me.DetailsPanel)
        Me.Controls.Add(Me.FolderLayoutPanel)
        Me.Controls.Add(Me.lblBanner)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.ButtonLayoutPanel)
        Me.Controls.Add(Me.SubtitleLabel)
        Me.Controls.Add(Me.WizardIcon)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGrantPermissionWizard"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Grant Permissions Wizard"
        Me.pnlFolders.ResumeLayout(False)
        Me.pnlFolders.PerformLayout()
        Me.DetailsPanel.ResumeLayout(False)
        Me.DetailsPanel.PerformLayout()
        Me.pnlAccountsSelection.ResumeLayout(False)
        Me.pnlAccountsSelection.PerformLayout()
        Me.OptionsPanel.ResumeLayout(False)
        Me.OptionsPanel.PerformLayout()
        Me.OptionsPanel2.ResumeLayout(False)
        Me.OptionsPanel2.PerformLayout()
        Me.SummaryPanel.ResumeLayout(False)
        Me.SummaryPanel.PerformLayout()
        Me.SearchPanel.ResumeLayout(False)
        Me.SearchPanel.PerformLayout()
        Me.RadioPanel.ResumeLayout(False)
        Me.RadioPanel.PerformLayout()
        Me._grpInheritance.ResumeLayout(False)
        Me._grpInheritance.PerformLayout()
        Me._grpAccessType.ResumeLayout(False)
        CType(Me.WizardIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PermissionPanel.ResumeLayout(False)
        Me.PermissionPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
