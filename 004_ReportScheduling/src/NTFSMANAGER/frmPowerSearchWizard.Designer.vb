Namespace NTFSMANAGER
Partial Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPowerSearchWizard))
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Full Control")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Modify")
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read and Execute (List Folder Contents)")
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read,Write and Execute")
        Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read")
        Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write")
        Dim TreeNode7 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Traverse Folder / Execute File")
        Dim TreeNode8 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List Folder / Read Data")
        Dim TreeNode9 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Attributes")
        Dim TreeNode10 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Extended Attributes")
        Dim TreeNode11 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Files / Write Data")
        Dim TreeNode12 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Folders / Append Data")
        Dim TreeNode13 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Attributes")
        Dim TreeNode14 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Extended Attributes")
        Dim TreeNode15 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete Subfolders and Files")
        Dim TreeNode16 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete")
        Dim TreeNode17 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Permissions")
        Dim TreeNode18 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Change Permissions")
        Dim TreeNode19 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Take Ownership")
        Me.LabelStatus = New System.Windows.Forms.Label
        Me.lblBanner = New System.Windows.Forms.Label
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.LayoutButtons = New System.Windows.Forms.TableLayoutPanel
        Me.pnlFolders = New System.Windows.Forms.Panel
        Me._cmdHelp = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me._cboSortOrder = New System.Windows.Forms.ComboBox
        Me._cmdSaveReport = New System.Windows.Forms.Button
        Me._chkIncludeSubfolders = New System.Windows.Forms.CheckBox
        Me.AddServer = New System.Windows.Forms.Button
        Me.cmdImportFolderUNCPathFromFile = New System.Windows.Forms.Button
        Me.chkHideIdenticalPermissions = New System.Windows.Forms.CheckBox
        Me.chkSelectAllFolders = New System.Windows.Forms.CheckBox
        Me.cmdEditFolderSettings = New System.Windows.Forms.Button
        Me.txtFolderPath = New System.Windows.Forms.TextBox
        Me.cmdAddFolder = New System.Windows.Forms.Button
        Me.lvwFolders = New System.Windows.Forms.ListView
        Me.Label1 = New System.Windows.Forms.Label
        Me.ToolTipHelp = New System.Windows.Forms.ToolTip(Me._components)
        Me.ToolTipInfo = New System.Windows.Forms.ToolTip(Me._components)
        Me._pnlOptions = New System.Windows.Forms.Panel
        Me._grpOutput = New System.Windows.Forms.GroupBox
        Me._treeSearchScope = New System.Windows.Forms.TreeView
        Me._treeAccounts = New System.Windows.Forms.TreeView
        Me._rbAllFolders = New System.Windows.Forms.RadioButton
        Me._rbSelectedFolders = New System.Windows.Forms.RadioButton
        Me._chkMatchWholeWord = New System.Windows.Forms.CheckBox
        Me._chkMatchCase = New System.Windows.Forms.CheckBox
        Me._grpSearchScope = New System.Windows.Forms.GroupBox
        Me._rbIncludeNone = New System.Windows.Forms.RadioButton
        Me._rbShowAll = New System.Windows.Forms.RadioButton
        Me._rbShowDifferences = New System.Windows.Forms.RadioButton
        Me._chkSearchSubfolders = New System.Windows.Forms.CheckBox
        Me._chkIncludeHidden = New System.Windows.Forms.CheckBox
        Me._chkIncludeSystem = New System.Windows.Forms.CheckBox
        Me._pnlSearchOptions = New System.Windows.Forms.Panel
        Me._txtSearchFilter = New System.Windows.Forms.TextBox
        Me._txtSearchPattern = New System.Windows.Forms.TextBox
        Me._lblSearchHint = New System.Windows.Forms.Label
        Me._lblProgress = New System.Windows.Forms.Label
        Me.LayoutResults = New System.Windows.Forms.TableLayoutPanel
        Me.pnlAccountsSelection = New System.Windows.Forms.Panel
        Me._cmdPrint = New System.Windows.Forms.Button
        Me._lblFooter = New System.Windows.Forms.Label
        Me._lblStatus = New System.Windows.Forms.Label
        Me._lblDetails = New System.Windows.Forms.Label
        Me._cmdExportCsv = New System.Windows.Forms.Button
        Me._cmdSelectAccounts = New System.Windows.Forms.Button
        Me._cboFilter = New System.Windows.Forms.ComboBox
        Me._cmdStop = New System.Windows.Forms.Button
        Me._cmdStartSearch = New System.Windows.Forms.Button
        Me._cmdReset = New System.Windows.Forms.Button
        Me._cmdCreate = New System.Windows.Forms.Button
        Me._txtAccountFilter = New System.Windows.Forms.TextBox
        Me.lvwSelectedAccounts = New System.Windows.Forms.ListView
        Me.ListView3 = New System.Windows.Forms.ListView
        Me.Label4 = New System.Windows.Forms.Label
        Me._cmdRemove = New System.Windows.Forms.Button
        Me.ToolTipGeneral = New System.Windows.Forms.ToolTip(Me._components)
        Me.PictureBoxWarningIcon = New System.Windows.Forms.PictureBox
        Me.PictureBoxSearchIcon = New System.Windows.Forms.PictureBox
        Me.pnlFolders.SuspendLayout()
        Me._pnlOptions.SuspendLayout()
        Me._grpOutput.SuspendLayout()
        Me._grpSearchScope.SuspendLayout()
        Me._pnlSearchOptions.SuspendLayout()
        Me.pnlAccountsSelection.SuspendLayout()
        CType(Me.PictureBoxWarningIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxSearchIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblDescription
        '
        Me.LabelStatus.BackColor = System.Drawing.Color.White
        Me.LabelStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelStatus.Location = New System.Drawing.Point(20, 18)
        Me.LabelStatus.Name = "lblDescription"
        Me.LabelStatus.Size = New System.Drawing.Size(612, 57)
        Me.LabelStatus.TabIndex = 15
        Me.LabelStatus.Text = "Label2"
        '
        'lblBanner
        '
        Me.lblBanner.BackColor = System.Drawing.Color.White
        Me.lblBanner.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBanner.Location = New System.Drawing.Point(5, 0)
        Me.lblBanner.Name = "lblBanner"
        Me.lblBanner.Size = New System.Drawing.Size(530, 18)
        Me.lblBanner.TabIndex = 14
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
        Me.cmdClose.TabIndex = 20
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
        Me.cmdOK.TabIndex = 19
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
        Me.cmdCancel.TabIndex = 18
        Me.cmdCancel.Text = "&Next"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'Sep2
        '
        Me.LayoutButtons.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.LayoutButtons.ColumnCount = 1
        Me.LayoutButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutButtons.Location = New System.Drawing.Point(0, 419)
        Me.LayoutButtons.Name = "Sep2"
        Me.LayoutButtons.RowCount = 1
        Me.LayoutButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutButtons.Size = New System.Drawing.Size(697, 3)
        Me.LayoutButtons.TabIndex = 17
        '
        'pnlFolders
        '
        Me.pnlFolders.BackColor = System.Drawing.SystemColors.Control
        Me.pnlFolders.Controls.Add(Me._cmdHelp)
        Me.pnlFolders.Controls.Add(Me.Label2)
        Me.pnlFolders.Controls.Add(Me._cboSortOrder)
        Me.pnlFolders.Controls.Add(Me._cmdSaveReport)
        Me.pnlFolders.Controls.Add(Me._chkIncludeSubfolders)
        Me.pnlFolders.Controls.Add(Me.AddServer)
        Me.pnlFolders.Controls.Add(Me.cmdImportFolderUNCPathFromFile)
        Me.pnlFolders.Controls.Add(Me.chkHideIdenticalPermissions)
        Me.pnlFolders.Controls.Add(Me.chkSelectAllFolders)
        Me.pnlFolders.Controls.Add(Me.cmdEditFolderSettings)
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
        Me.pnlFolders.Size = New System.Drawing.Size(674, 328)
        Me.pnlFolders.TabIndex = 87
        Me.pnlFolders.Text = "Domains/Servers: "
        '
        'cmdShareProfileInfo
        '
        Me._cmdHelp.AutoSize = True
        Me._cmdHelp.BackColor = System.Drawing.SystemColors.Control
        Me._cmdHelp.Cursor = System.Windows.Forms.Cursors.Hand
        Me._cmdHelp.FlatAppearance.BorderSize = 0
        Me._cmdHelp.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me._cmdHelp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._cmdHelp.Image = CType(resources.GetObject("cmdShareProfileInfo.Image"), System.Drawing.Image)
        Me._cmdHelp.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._cmdHelp.Location = New System.Drawing.Point(430, 32)
        Me._cmdHelp.Name = "cmdShareProfileInfo"
        Me._cmdHelp.Size = New System.Drawing.Size(22, 22)
        Me._cmdHelp.TabIndex = 171
        Me._cmdHelp.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(23, 35)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(111, 13)
        Me.Label2.TabIndex = 170
        Me.Label2.Text = "Scan Profile (Shares):"
        '
        'cboSavedShareProfiles
        '
        Me._cboSortOrder.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cboSortOrder.FormattingEnabled = True
        Me._cboSortOrder.Location = New System.Drawing.Point(140, 32)
        Me._cboSortOrder.Name = "cboSavedShareProfiles"
        Me._cboSortOrder.Size = New System.Drawing.Size(281, 22)
        Me._cboSortOrder.TabIndex = 169
        '
        'cmdRemove
        '
        Me._cmdSaveReport.Location = New System.Drawing.Point(607, 150)
        Me._cmdSaveReport.Name = "cmdRemove"
        Me._cmdSaveReport.Size = New System.Drawing.Size(64, 23)
        Me._cmdSaveReport.TabIndex = 77
        Me._cmdSaveReport.Text = "Re&move"
        Me._cmdSaveReport.UseVisualStyleBackColor = True
        '
        'chkFiles
        '
        Me._chkIncludeSubfolders.AutoSize = True
        Me._chkIncludeSubfolders.Location = New System.Drawing.Point(13, 301)
        Me._chkIncludeSubfolders.Name = "chkFiles"
        Me._chkIncludeSubfolders.Size = New System.Drawing.Size(191, 18)
        Me._chkIncludeSubfolders.TabIndex = 76
        Me._chkIncludeSubfolders.Text = "I&nclude files present inside folders"
        Me._chkIncludeSubfolders.UseVisualStyleBackColor = True
        '
        'AddServer
        '
        Me.AddServer.BackColor = System.Drawing.SystemColors.ControlLight
        Me.AddServer.Location = New System.Drawing.Point(607, 68)
        Me.AddServer.Name = "AddServer"
        Me.AddServer.Size = New System.Drawing.Size(63, 25)
        Me.AddServer.TabIndex = 75
        Me.AddServer.Text = "&Add From"
        Me.AddServer.UseVisualStyleBackColor = False
        '
        'cmdImportFolderUNCPathFromFile
        '
        Me.cmdImportFolderUNCPathFromFile.BackColor = System.Drawing.SystemColors.Control
        Me.cmdImportFolderUNCPathFromFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdImportFolderUNCPathFromFile.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdImportFolderUNCPathFromFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdImportFolderUNCPathFromFile.Location = New System.Drawing.Point(607, 110)
        Me.cmdImportFolderUNCPathFromFile.Name = "cmdImportFolderUNCPathFromFile"
        Me.cmdImportFolderUNCPathFromFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdImportFolderUNCPathFromFile.Size = New System.Drawing.Size(63, 25)
        Me.cmdImportFolderUNCPathFromFile.TabIndex = 38
        Me.cmdImportFolderUNCPathFromFile.Text = "&Import"
        Me.cmdImportFolderUNCPathFromFile.UseVisualStyleBackColor = False
        '
        'chkHideIdenticalPermissions
        '
        Me.chkHideIdenticalPermissions.AutoSize = True
        Me.chkHideIdenticalPermissions.BackColor = System.Drawing.SystemColors.Control
        Me.chkHideIdenticalPermissions.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkHideIdenticalPermissions.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkHideIdenticalPermissions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkHideIdenticalPermissions.Location = New System.Drawing.Point(13, 280)
        Me.chkHideIdenticalPermissions.Name = "chkHideIdenticalPermissions"
        Me.chkHideIdenticalPermissions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkHideIdenticalPermissions.Size = New System.Drawing.Size(370, 17)
        Me.chkHideIdenticalPermissions.TabIndex = 40
        Me.chkHideIdenticalPermissions.Text = "&Do not display files that have the same permissions as the parent folder"
        Me.chkHideIdenticalPermissions.UseVisualStyleBackColor = False
        '
        'chkSelectAllFolders
        '
        Me.chkSelectAllFolders.BackColor = System.Drawing.SystemColors.Control
        Me.chkSelectAllFolders.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSelectAllFolders.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSelectAllFolders.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSelectAllFolders.Location = New System.Drawing.Point(383, 292)
        Me.chkSelectAllFolders.Name = "chkSelectAllFolders"
        Me.chkSelectAllFolders.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSelectAllFolders.Size = New System.Drawing.Size(10, 10)
        Me.chkSelectAllFolders.TabIndex = 39
        Me.chkSelectAllFolders.Text = "&Select All"
        Me.chkSelectAllFolders.UseVisualStyleBackColor = False
        Me.chkSelectAllFolders.Visible = False
        '
        'cmdEditFolderSettings
        '
        Me.cmdEditFolderSettings.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEditFolderSettings.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEditFolderSettings.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEditFolderSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEditFolderSettings.Location = New System.Drawing.Point(494, 271)
        Me.cmdEditFolderSettings.Name = "cmdEditFolderSettings"
        Me.cmdEditFolderSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEditFolderSettings.Size = New System.Drawing.Size(107, 26)
        Me.cmdEditFolderSettings.TabIndex = 41
        Me.cmdEditFolderSettings.Text = "&Edit Folder Options"
        Me.cmdEditFolderSettings.UseVisualStyleBackColor = False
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
        Me.txtFolderPath.Size = New System.Drawing.Size(395, 21)
        Me.txtFolderPath.TabIndex = 35
        '
        'cmdAddFolder
        '
        Me.cmdAddFolder.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddFolder.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddFolder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddFolder.Location = New System.Drawing.Point(541, 3)
        Me.cmdAddFolder.Name = "cmdAddFolder"
        Me.cmdAddFolder.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAddFolder.Size = New System.Drawing.Size(60, 23)
        Me.cmdAddFolder.TabIndex = 36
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
        Me.lvwFolders.Location = New System.Drawing.Point(14, 68)
        Me.lvwFolders.Name = "lvwFolders"
        Me.lvwFolders.Size = New System.Drawing.Size(587, 197)
        Me.lvwFolders.TabIndex = 37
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
        'pnlPermissions
        '
        Me._pnlOptions.Controls.Add(Me._grpOutput)
        Me._pnlOptions.Controls.Add(Me._chkMatchWholeWord)
        Me._pnlOptions.Controls.Add(Me._chkMatchCase)
        Me._pnlOptions.Controls.Add(Me._grpSearchScope)
        Me._pnlOptions.Controls.Add(Me._chkIncludeSystem)
        Me._pnlOptions.Location = New System.Drawing.Point(0, 87)
        Me._pnlOptions.Name = "pnlPermissions"
        Me._pnlOptions.Size = New System.Drawing.Size(674, 328)
        Me._pnlOptions.TabIndex = 163
        Me._pnlOptions.Tag = "permissions"
        '
        'GroupBox1
        '
        Me._grpOutput.Controls.Add(Me._treeSearchScope)
        Me._grpOutput.Controls.Add(Me._treeAccounts)
        Me._grpOutput.Controls.Add(Me._rbAllFolders)
        Me._grpOutput.Controls.Add(Me._rbSelectedFolders)
        Me._grpOutput.ForeColor = System.Drawing.SystemColors.ControlText
        Me._grpOutput.Location = New System.Drawing.Point(24, 81)
        Me._grpOutput.Name = "GroupBox1"
        Me._grpOutput.Size = New System.Drawing.Size(614, 206)
        Me._grpOutput.TabIndex = 20
        Me._grpOutput.TabStop = False
        Me._grpOutput.Text = "Permissions"
        '
        'trvBasicPermissions
        '
        Me._treeSearchScope.CheckBoxes = True
        Me._treeSearchScope.Location = New System.Drawing.Point(19, 40)
        Me._treeSearchScope.Name = "trvBasicPermissions"
        TreeNode1.Name = "Node0"
        TreeNode1.Tag = "F1"
        TreeNode1.Text = "Full Control"
        TreeNode2.Name = "Node2"
        TreeNode2.Tag = "b2"
        TreeNode2.Text = "Modify"
        TreeNode3.Name = "Node3"
        TreeNode3.Tag = "b3"
        TreeNode3.Text = "Read and Execute (List Folder Contents)"
        TreeNode4.Name = "Node4"
        TreeNode4.Tag = "b4"
        TreeNode4.Text = "Read,Write and Execute"
        TreeNode5.Name = "Node7"
        TreeNode5.Tag = "b6"
        TreeNode5.Text = "Read"
        TreeNode6.Name = "Node8"
        TreeNode6.Tag = "b7"
        TreeNode6.Text = "Write"
        Me._treeSearchScope.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3, TreeNode4, TreeNode5, TreeNode6})
        Me._treeSearchScope.Size = New System.Drawing.Size(249, 157)
        Me._treeSearchScope.TabIndex = 15
        '
        'trvAdvancedPermissions
        '
        Me._treeAccounts.CheckBoxes = True
        Me._treeAccounts.Location = New System.Drawing.Point(309, 40)
        Me._treeAccounts.Name = "trvAdvancedPermissions"
        TreeNode7.Name = "Node11"
        TreeNode7.Tag = "a2"
        TreeNode7.Text = "Traverse Folder / Execute File"
        TreeNode8.Name = "Node12"
        TreeNode8.Tag = "a3"
        TreeNode8.Text = "List Folder / Read Data"
        TreeNode9.Name = "Node13"
        TreeNode9.Tag = "a4"
        TreeNode9.Text = "Read Attributes"
        TreeNode10.Name = "Node14"
        TreeNode10.Tag = "a5"
        TreeNode10.Text = "Read Extended Attributes"
        TreeNode11.Name = "Node15"
        TreeNode11.Tag = "a6"
        TreeNode11.Text = "Create Files / Write Data"
        TreeNode12.Name = "Node16"
        TreeNode12.Tag = "a7"
        TreeNode12.Text = "Create Folders / Append Data"
        TreeNode13.Name = "Node17"
        TreeNode13.Tag = "a8"
        TreeNode13.Text = "Write Attributes"
        TreeNode14.Name = "Node18"
        TreeNode14.Tag = "a9"
        TreeNode14.Text = "Write Extended Attributes"
        TreeNode15.Name = "Node19"
        TreeNode15.Tag = "a10"
        TreeNode15.Text = "Delete Subfolders and Files"
        TreeNode16.Name = "Node20"
        TreeNode16.Tag = "a11"
        TreeNode16.Text = "Delete"
        TreeNode17.Name = "Node21"
        TreeNode17.Tag = "a12"
        TreeNode17.Text = "Read Permissions"
        TreeNode18.Name = "Node22"
        TreeNode18.Tag = "a13"
        TreeNode18.Text = "Change Permissions"
        TreeNode19.Name = "Node23"
        TreeNode19.Tag = "a14"
        TreeNode19.Text = "Take Ownership"
        Me._treeAccounts.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode7, TreeNode8, TreeNode9, TreeNode10, TreeNode11, TreeNode12, TreeNode13, TreeNode14, TreeNode15, TreeNode16, TreeNode17, TreeNode18, TreeNode19})
        Me._treeAccounts.Size = New System.Drawing.Size(272, 159)
        Me._treeAccounts.TabIndex = 15
        '
        'optAdvPermission
        '
        Me._rbAllFolders.AutoSize = True
        Me._rbAllFolders.Location = New System.Drawing.Point(291, 17)
        Me._rbAllFolders.Name = "optAdvPermission"
        Me._rbAllFolders.Size = New System.Drawing.Size(118, 17)
        Me._rbAllFolders.TabIndex = 19
        Me._rbAllFolders.TabStop = True
        Me._rbAllFolders.Text = "Special Permissions"
        Me._rbAllFolders.UseVisualStyleBackColor = True
        '
        'optBasicPermission
        '
        Me._rbSelectedFolders.AutoSize = True
        Me._rbSelectedFolders.Location = New System.Drawing.Point(4, 17)
        Me._rbSelectedFolders.Name = "optBasicPermission"
        Me._rbSelectedFolders.Size = New System.Drawing.Size(109, 17)
        Me._rbSelectedFolders.TabIndex = 18
        Me._rbSelectedFolders.TabStop = True
        Me._rbSelectedFolders.Text = "Basic Permissions"
        Me._rbSelectedFolders.UseVisualStyleBackColor = True
        '
        'chkDenyInherited
        '
        Me._chkMatchWholeWord.Location = New System.Drawing.Point(595, 99)
        Me._chkMatchWholeWord.Name = "chkDenyInherited"
        Me._chkMatchWholeWord.Size = New System.Drawing.Size(10, 10)
        Me._chkMatchWholeWord.TabIndex = 7
        Me._chkMatchWholeWord.Text = "Deny(Inherited)"
        Me._chkMatchWholeWord.UseVisualStyleBackColor = True
        Me._chkMatchWholeWord.Visible = False
        '
        'chkAllowInherited
        '
        Me._chkMatchCase.Location = New System.Drawing.Point(591, 140)
        Me._chkMatchCase.Name = "chkAllowInherited"
        Me._chkMatchCase.Size = New System.Drawing.Size(10, 10)
        Me._chkMatchCase.TabIndex = 6
        Me._chkMatchCase.Text = "Allow(Inherited)"
        Me._chkMatchCase.UseVisualStyleBackColor = True
        Me._chkMatchCase.Visible = False
        '
        'GroupBox3
        '
        Me._grpSearchScope.Controls.Add(Me._rbIncludeNone)
        Me._grpSearchScope.Controls.Add(Me._rbShowAll)
        Me._grpSearchScope.Controls.Add(Me._rbShowDifferences)
        Me._grpSearchScope.Controls.Add(Me._chkSearchSubfolders)
        Me._grpSearchScope.Controls.Add(Me._chkIncludeHidden)
        Me._grpSearchScope.ForeColor = System.Drawing.SystemColors.ControlText
        Me._grpSearchScope.Location = New System.Drawing.Point(24, 8)
        Me._grpSearchScope.Name = "GroupBox3"
        Me._grpSearchScope.Size = New System.Drawing.Size(614, 67)
        Me._grpSearchScope.TabIndex = 14
        Me._grpSearchScope.TabStop = False
        Me._grpSearchScope.Text = "ACE Type"
        '
        'optShowExplicit
        '
        Me._rbIncludeNone.AutoSize = True
        Me._rbIncludeNone.Location = New System.Drawing.Point(377, 42)
        Me._rbIncludeNone.Name = "optShowExplicit"
        Me._rbIncludeNone.Size = New System.Drawing.Size(109, 17)
        Me._rbIncludeNone.TabIndex = 10
        Me._rbIncludeNone.TabStop = True
        Me._rbIncludeNone.Text = "Show explicit only"
        Me._rbIncludeNone.UseVisualStyleBackColor = True
        '
        'optShowInherited
        '
        Me._rbShowAll.AutoSize = True
        Me._rbShowAll.Location = New System.Drawing.Point(252, 42)
        Me._rbShowAll.Name = "optShowInherited"
        Me._rbShowAll.Size = New System.Drawing.Size(117, 17)
        Me._rbShowAll.TabIndex = 9
        Me._rbShowAll.TabStop = True
        Me._rbShowAll.Text = "Show inherited only"
        Me._rbShowAll.UseVisualStyleBackColor = True
        '
        'optShowBoth
        '
        Me._rbShowDifferences.AutoSize = True
        Me._rbShowDifferences.Location = New System.Drawing.Point(15, 42)
        Me._rbShowDifferences.Name = "optShowBoth"
        Me._rbShowDifferences.Size = New System.Drawing.Size(227, 17)
        Me._rbShowDifferences.TabIndex = 8
        Me._rbShowDifferences.TabStop = True
        Me._rbShowDifferences.Text = "Show both inherited and explicitly assigned"
        Me._rbShowDifferences.UseVisualStyleBackColor = True
        '
        'chkAllow
        '
        Me._chkSearchSubfolders.AutoSize = True
        Me._chkSearchSubfolders.Location = New System.Drawing.Point(15, 17)
        Me._chkSearchSubfolders.Name = "chkAllow"
        Me._chkSearchSubfolders.Size = New System.Drawing.Size(51, 17)
        Me._chkSearchSubfolders.TabIndex = 4
        Me._chkSearchSubfolders.Text = "Allow"
        Me._chkSearchSubfolders.UseVisualStyleBackColor = True
        '
        'chkDeny
        '
        Me._chkIncludeHidden.AutoSize = True
        Me._chkIncludeHidden.Location = New System.Drawing.Point(87, 17)
        Me._chkIncludeHidden.Name = "chkDeny"
        Me._chkIncludeHidden.Size = New System.Drawing.Size(51, 17)
        Me._chkIncludeHidden.TabIndex = 5
        Me._chkIncludeHidden.Text = "Deny"
        Me._chkIncludeHidden.UseVisualStyleBackColor = True
        '
        'chkExactPerms
        '
        Me._chkIncludeSystem.AutoSize = True
        Me._chkIncludeSystem.Location = New System.Drawing.Point(23, 309)
        Me._chkIncludeSystem.Name = "chkExactPerms"
        Me._chkIncludeSystem.Size = New System.Drawing.Size(347, 17)
        Me._chkIncludeSystem.TabIndex = 3
        Me._chkIncludeSystem.Text = "Show exact match (folders/files that have exactly these permissions)"
        Me._chkIncludeSystem.UseVisualStyleBackColor = True
        '
        'pnlReportName
        '
        Me._pnlSearchOptions.Controls.Add(Me._txtSearchFilter)
        Me._pnlSearchOptions.Controls.Add(Me._txtSearchPattern)
        Me._pnlSearchOptions.Controls.Add(Me._lblSearchHint)
        Me._pnlSearchOptions.Controls.Add(Me._lblProgress)
        Me._pnlSearchOptions.Location = New System.Drawing.Point(0, 87)
        Me._pnlSearchOptions.Name = "pnlReportName"
        Me._pnlSearchOptions.Size = New System.Drawing.Size(674, 328)
        Me._pnlSearchOptions.TabIndex = 15
        '
        'txtReportDecription
        '
        Me._txtSearchFilter.Location = New System.Drawing.Point(152, 64)
        Me._txtSearchFilter.Name = "txtReportDecription"
        Me._txtSearchFilter.Size = New System.Drawing.Size(371, 20)
        Me._txtSearchFilter.TabIndex = 3
        '
        'txtReportName
        '
        Me._txtSearchPattern.Location = New System.Drawing.Point(152, 30)
        Me._txtSearchPattern.Name = "txtReportName"
        Me._txtSearchPattern.Size = New System.Drawing.Size(241, 20)
        Me._txtSearchPattern.TabIndex = 2
        '
        'Label10
        '
        Me._lblSearchHint.AutoSize = True
        Me._lblSearchHint.Location = New System.Drawing.Point(41, 67)
        Me._lblSearchHint.Name = "Label10"
        Me._lblSearchHint.Size = New System.Drawing.Size(100, 13)
        Me._lblSearchHint.TabIndex = 1
        Me._lblSearchHint.Text = "Search Description:"
        Me._lblSearchHint.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Me._lblProgress.AutoSize = True
        Me._lblProgress.Location = New System.Drawing.Point(41, 33)
        Me._lblProgress.Name = "Label11"
        Me._lblProgress.Size = New System.Drawing.Size(75, 13)
        Me._lblProgress.TabIndex = 0
        Me._lblProgress.Text = "Search Name:"
        Me._lblProgress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TableLayoutPanel1
        '
        Me.LayoutResults.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.LayoutResults.ColumnCount = 1
        Me.LayoutResults.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutResults.Location = New System.Drawing.Point(0, 78)
        Me.LayoutResults.Name = "TableLayoutPanel1"
        Me.LayoutResults.RowCount = 1
        Me.LayoutResults.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutResults.Size = New System.Drawing.Size(693, 3)
        Me.LayoutResults.TabIndex = 164
        '
        'pnlAccountsSelection
        '
        Me.pnlAccountsSelection.BackColor = System.Drawing.SystemColors.Control
        Me.pnlAccountsSelection.Controls.Add(Me._cmdPrint)
        Me.pnlAccountsSelection.Controls.Add(Me._lblFooter)
        Me.pnlAccountsSelection.Controls.Add(Me._lblStatus)
        Me.pnlAccountsSelection.Controls.Add(Me._lblDetails)
        Me.pnlAccountsSelection.Controls.Add(Me._cmdExportCsv)
        Me.pnlAccountsSelection.Controls.Add(Me._cmdSelectAccounts)
        Me.pnlAccountsSelection.Controls.Add(Me._cboFilter)
        Me.pnlAccountsSelection.Controls.Add(Me._cmdStop)
        Me.pnlAccountsSelection.Controls.Add(Me._cmdStartSearch)
        Me.pnlAccountsSelection.Controls.Add(Me._cmdReset)
        Me.pnlAccountsSelection.Controls.Add(Me._cmdCreate)
        Me.pnlAccountsSelection.Controls.Add(Me._txtAccountFilter)
        Me.pnlAccountsSelection.Controls.Add(Me.lvwSelectedAccounts)
        Me.pnlAccountsSelection.Controls.Add(Me.ListView3)
        Me.pnlAccountsSelection.Controls.Add(Me.Label4)
        Me.pnlAccountsSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.pnlAccountsSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlAccountsSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlAccountsSelection.Location = New System.Drawing.Point(0, 87)
        Me.pnlAccountsSelection.Name = "pnlAccountsSelection"
        Me.pnlAccountsSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnlAccountsSelection.Size = New System.Drawing.Size(674, 328)
        Me.pnlAccountsSelection.TabIndex = 165
        Me.pnlAccountsSelection.Tag = "usersel"
        '
        'Button1
        '
        Me._cmdPrint.AutoSize = True
        Me._cmdPrint.BackColor = System.Drawing.SystemColors.Control
        Me._cmdPrint.Cursor = System.Windows.Forms.Cursors.Hand
        Me._cmdPrint.FlatAppearance.BorderSize = 0
        Me._cmdPrint.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me._cmdPrint.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._cmdPrint.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me._cmdPrint.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._cmdPrint.Location = New System.Drawing.Point(480, 66)
        Me._cmdPrint.Name = "Button1"
        Me._cmdPrint.Size = New System.Drawing.Size(22, 22)
        Me._cmdPrint.TabIndex = 171
        Me._cmdPrint.UseVisualStyleBackColor = False
        '
        'Label5
        '
        Me._lblFooter.AutoSize = True
        Me._lblFooter.Location = New System.Drawing.Point(92, 40)
        Me._lblFooter.Name = "Label5"
        Me._lblFooter.Size = New System.Drawing.Size(154, 14)
        Me._lblFooter.TabIndex = 170
        Me._lblFooter.Text = "Accounts from domain\server:"
        '
        'Label7
        '
        Me._lblStatus.AutoSize = True
        Me._lblStatus.Location = New System.Drawing.Point(137, 9)
        Me._lblStatus.Name = "Label7"
        Me._lblStatus.Size = New System.Drawing.Size(109, 14)
        Me._lblStatus.TabIndex = 169
        Me._lblStatus.Text = "Enter account name :"
        '
        'lblSpecifyAccountName
        '
        Me._lblDetails.AutoSize = True
        Me._lblDetails.Location = New System.Drawing.Point(21, 70)
        Me._lblDetails.Name = "lblSpecifyAccountName"
        Me._lblDetails.Size = New System.Drawing.Size(228, 14)
        Me._lblDetails.TabIndex = 168
        Me._lblDetails.Text = "Accounts from Scan Profiles (Users/Groups):"
        '
        'cmdReset
        '
        Me._cmdExportCsv.Location = New System.Drawing.Point(573, 144)
        Me._cmdExportCsv.Name = "cmdReset"
        Me._cmdExportCsv.Size = New System.Drawing.Size(92, 23)
        Me._cmdExportCsv.TabIndex = 167
        Me._cmdExportCsv.Text = "Re&set"
        Me._cmdExportCsv.UseVisualStyleBackColor = True
        '
        'cmdBrowse
        '
        Me._cmdSelectAccounts.Location = New System.Drawing.Point(255, 36)
        Me._cmdSelectAccounts.Name = "cmdBrowse"
        Me._cmdSelectAccounts.Size = New System.Drawing.Size(214, 22)
        Me._cmdSelectAccounts.TabIndex = 165
        Me._cmdSelectAccounts.Text = "B&rowse and Select"
        Me._cmdSelectAccounts.UseVisualStyleBackColor = True
        '
        'cboSavedUserProfiiles
        '
        Me._cboFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cboFilter.FormattingEnabled = True
        Me._cboFilter.Location = New System.Drawing.Point(255, 66)
        Me._cboFilter.Name = "cboSavedUserProfiiles"
        Me._cboFilter.Size = New System.Drawing.Size(214, 22)
        Me._cboFilter.TabIndex = 158
        '
        'cmdRemoveAccounts
        '
        Me._cmdStop.Location = New System.Drawing.Point(573, 115)
        Me._cmdStop.Name = "cmdRemoveAccounts"
        Me._cmdStop.Size = New System.Drawing.Size(92, 23)
        Me._cmdStop.TabIndex = 164
        Me._cmdStop.Text = " Rem&ove"
        Me._cmdStop.UseVisualStyleBackColor = True
        '
        'cmdLoadLocalAccounts
        '
        Me._cmdStartSearch.Location = New System.Drawing.Point(661, 309)
        Me._cmdStartSearch.Name = "cmdLoadLocalAccounts"
        Me._cmdStartSearch.Size = New System.Drawing.Size(10, 23)
        Me._cmdStartSearch.TabIndex = 163
        Me._cmdStartSearch.Text = " &Local Accounts..."
        Me._cmdStartSearch.UseVisualStyleBackColor = True
        Me._cmdStartSearch.Visible = False
        '
        'cmdUserAcctInfo
        '
        Me._cmdReset.AutoSize = True
        Me._cmdReset.BackColor = System.Drawing.SystemColors.Control
        Me._cmdReset.Cursor = System.Windows.Forms.Cursors.Hand
        Me._cmdReset.FlatAppearance.BorderSize = 0
        Me._cmdReset.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me._cmdReset.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._cmdReset.Image = CType(resources.GetObject("cmdUserAcctInfo.Image"), System.Drawing.Image)
        Me._cmdReset.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._cmdReset.Location = New System.Drawing.Point(579, 7)
        Me._cmdReset.Name = "cmdUserAcctInfo"
        Me._cmdReset.Size = New System.Drawing.Size(22, 22)
        Me._cmdReset.TabIndex = 152
        Me._cmdReset.UseVisualStyleBackColor = False
        '
        'cmdAdUserAccounts
        '
        Me._cmdCreate.Image = CType(resources.GetObject("cmdAdUserAccounts.Image"), System.Drawing.Image)
        Me._cmdCreate.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._cmdCreate.Location = New System.Drawing.Point(480, 4)
        Me._cmdCreate.Name = "cmdAdUserAccounts"
        Me._cmdCreate.Size = New System.Drawing.Size(93, 23)
        Me._cmdCreate.TabIndex = 151
        Me._cmdCreate.Text = "A&dd to list"
        Me._cmdCreate.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me._cmdCreate.UseVisualStyleBackColor = True
        '
        'txtSpecifyAccountName
        '
        Me._txtAccountFilter.Location = New System.Drawing.Point(255, 7)
        Me._txtAccountFilter.Name = "txtSpecifyAccountName"
        Me._txtAccountFilter.Size = New System.Drawing.Size(214, 20)
        Me._txtAccountFilter.TabIndex = 150
        '
        'lvwSelectedAccounts
        '
        Me.lvwSelectedAccounts.BackColor = System.Drawing.SystemColors.Window
        Me.lvwSelectedAccounts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSelectedAccounts.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwSelectedAccounts.HideSelection = False
        Me.lvwSelectedAccounts.LabelEdit = True
        Me.lvwSelectedAccounts.Location = New System.Drawing.Point(23, 115)
        Me.lvwSelectedAccounts.Name = "lvwSelectedAccounts"
        Me.lvwSelectedAccounts.Size = New System.Drawing.Size(539, 191)
        Me.lvwSelectedAccounts.TabIndex = 60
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
        Me.Label4.Location = New System.Drawing.Point(20, 97)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(207, 15)
        Me.Label4.TabIndex = 135
        Me.Label4.Text = "Selected Accounts"
        '
        'cmdLoadDomainAccounts
        '
        Me._cmdRemove.Location = New System.Drawing.Point(282, 433)
        Me._cmdRemove.Name = "cmdLoadDomainAccounts"
        Me._cmdRemove.Size = New System.Drawing.Size(10, 10)
        Me._cmdRemove.TabIndex = 153
        Me._cmdRemove.Text = "&Domain Accounts..."
        Me._cmdRemove.UseVisualStyleBackColor = True
        Me._cmdRemove.Visible = False
        '
        'PictureBox2
        '
        Me.PictureBoxWarningIcon.BackColor = System.Drawing.Color.White
        Me.PictureBoxWarningIcon.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBoxWarningIcon.Location = New System.Drawing.Point(625, 18)
        Me.PictureBoxWarningIcon.Name = "PictureBox2"
        Me.PictureBoxWarningIcon.Size = New System.Drawing.Size(49, 54)
        Me.PictureBoxWarningIcon.TabIndex = 16
        Me.PictureBoxWarningIcon.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBoxSearchIcon.BackColor = System.Drawing.Color.White
        Me.PictureBoxSearchIcon.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBoxSearchIcon.Location = New System.Drawing.Point(0, 0)
        Me.PictureBoxSearchIcon.Name = "PictureBox1"
        Me.PictureBoxSearchIcon.Size = New System.Drawing.Size(677, 76)
        Me.PictureBoxSearchIcon.TabIndex = 12
        Me.PictureBoxSearchIcon.TabStop = False
        '
        'frmPowerSearchWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(677, 453)
        Me.Controls.Add(Me.pnlFolders)
        Me.Controls.Add(Me._pnlOptions)
        Me.Controls.Add(Me.pnlAccountsSelection)
        Me.Controls.Add(Me._pnlSearchOptions)
        Me.Controls.Add(Me.LayoutResults)
        Me.Controls.Add(Me.lblBanner)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me._cmdRemove)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.LayoutButtons)
        Me.Controls.Add(Me.PictureBoxWarningIcon)
        Me.Controls.Add(Me.LabelStatus)
        Me.Controls.Add(Me.PictureBoxSearchIcon)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPowerSearchWizard"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmBRWizardForPermission"
        Me.pnlFolders.ResumeLayout(False)
        Me.pnlFolders.PerformLayout()
        Me._pnlOptions.ResumeLayout(False)
        Me._pnlOptions.PerformLayout()
        Me._grpOutput.ResumeLayout(False)
        Me._grpOutput.PerformLayout()
        Me._grpSearchScope.ResumeLayout(False)
        Me._grpSearchScope.PerformLayout()
        Me._pnlSearchOptions.ResumeLayout(False)
        Me._pnlSearchOptions.PerformLayout()
        Me.pnlAccountsSelection.ResumeLayout(False)
        Me.pnlAccountsSelection.PerformLayout()
        CType(Me.PictureBoxWarningIcon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxSearchIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
End Namespace
