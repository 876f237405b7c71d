Namespace NTFSMANAGER
Partial Class frmRevokePermissionWizard
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRevokePermissionWizard))
        Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Full Control")
        Dim TreeNode7 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Modify")
        Dim TreeNode19 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read and Execute (List folder contents)")
        Dim TreeNode23 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read")
        Dim TreeNode24 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write")
        Dim TreeNode61 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Traverse Folder/Execute File")
        Dim TreeNode62 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List Folder/Read Data")
        Dim TreeNode63 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Attributes")
        Dim TreeNode64 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Extended Attributes")
        Dim TreeNode66 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Files/Write Data")
        Dim TreeNode67 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Folders/Append Data")
        Dim TreeNode68 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Attributes")
        Dim TreeNode69 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Extended Attributes")
        Dim TreeNode70 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete Subfolders and Files")
        Dim TreeNode71 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete")
        Dim TreeNode72 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Permissions")
        Dim TreeNode73 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Change Permissions")
        Dim TreeNode74 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Take Ownership")
        Dim TreeNode75 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Advanced Permissions", New System.Windows.Forms.TreeNode() {TreeNode61, TreeNode62, TreeNode63, TreeNode64, TreeNode66, TreeNode67, TreeNode68, TreeNode69, TreeNode70, TreeNode71, TreeNode72, TreeNode73, TreeNode74})
        Dim TreeNode46 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Full Control")
        Dim TreeNode47 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Modify")
        Dim TreeNode48 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read and Execute (List folder contents)")
        Dim TreeNode49 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read")
        Dim TreeNode50 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write")
        Dim TreeNode51 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Traverse Folder/Execute File")
        Dim TreeNode52 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List Folder/Read Data")
        Dim TreeNode53 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Attributes")
        Dim TreeNode54 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Extended Attributes")
        Dim TreeNode55 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Files/Write Data")
        Dim TreeNode56 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Folders/Append Data")
        Dim TreeNode57 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Attributes")
        Dim TreeNode58 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Extended Attributes")
        Dim TreeNode59 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete Subfolders and Files")
        Dim TreeNode60 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete")
        Dim TreeNode61_1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Permissions")
        Dim TreeNode62_1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Change Permissions")
        Dim TreeNode63_1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Take Ownership")
        Dim TreeNode64_1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Advanced Permissions", New System.Windows.Forms.TreeNode() {TreeNode51, TreeNode52, TreeNode53, TreeNode54, TreeNode55, TreeNode56, TreeNode57, TreeNode58, TreeNode59, TreeNode60, TreeNode61_1, TreeNode62_1, TreeNode63_1})
        Me.DescriptionLabel2 = New System.Windows.Forms.Label()
        Me.lblBanner = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.MainLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlFolders = New System.Windows.Forms.Panel()
        Me.FilesCheckBox2 = New System.Windows.Forms.CheckBox()
        Me.ApplySubdirsCheckBox = New System.Windows.Forms.CheckBox()
        Me.PreviewButton = New System.Windows.Forms.Button()
        Me.ViewButton = New System.Windows.Forms.Button()
        Me.ApplyButton = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PermissionComboBox = New System.Windows.Forms.ComboBox()
        Me.ClearButton = New System.Windows.Forms.Button()
        Me.AddServer = New System.Windows.Forms.Button()
        Me.cmdImportFolderUNCPathFromFile = New System.Windows.Forms.Button()
        Me.txtFolderPath = New System.Windows.Forms.TextBox()
        Me.cmdAddFolder = New System.Windows.Forms.Button()
        Me.lvwFolders = New System.Windows.Forms.ListView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.FolderToolTip2 = New System.Windows.Forms.ToolTip(Me._components)
        Me.AccountToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.DetailsPanel = New System.Windows.Forms.Panel()
        Me.SearchTextBox = New System.Windows.Forms.TextBox()
        Me.NameTextBox = New System.Windows.Forms.TextBox()
        Me.CaptionLabel = New System.Windows.Forms.Label()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.AccountLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlSelectAccount = New System.Windows.Forms.Panel()
        Me.ScopeGroupBox = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lvwSelectedAccounts = New System.Windows.Forms.ListView()
        Me.AccountSearchTextBox = New System.Windows.Forms.TextBox()
        Me.BrowseButton2 = New System.Windows.Forms.Button()
        Me.RemoveAccountButton = New System.Windows.Forms.Button()
        Me.BackButton = New System.Windows.Forms.Button()
        Me.AccountComboBox = New System.Windows.Forms.ComboBox()
        Me.RemoveFolderButton = New System.Windows.Forms.Button()
        Me.SelectAllButton = New System.Windows.Forms.Button()
        Me.InstructionLabel = New System.Windows.Forms.Label()
        Me.DetailLabel = New System.Windows.Forms.Label()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.DeselectAllButton = New System.Windows.Forms.Button()
        Me.NextButton = New System.Windows.Forms.Button()
        Me.ListView3 = New System.Windows.Forms.ListView()
        Me.AddAccountButton = New System.Windows.Forms.Button()
        Me.IconPictureBox = New System.Windows.Forms.PictureBox()
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.OptionsPanel = New System.Windows.Forms.Panel()
        Me.RevokeSelectedButton = New System.Windows.Forms.Button()
        Me.RevokeAllButton = New System.Windows.Forms.Button()
        Me.ApplyToFolderRadio = New System.Windows.Forms.RadioButton()
        Me.ApplyToFilesRadio = New System.Windows.Forms.RadioButton()
        Me.OptionsDetailPanel = New System.Windows.Forms.Panel()
        Me.NoteLabel = New System.Windows.Forms.Label()
        Me.NotesTextBox = New System.Windows.Forms.RichTextBox()
        Me.FinishButton = New System.Windows.Forms.Button()
        Me.HelpButton = New System.Windows.Forms.Button()
        Me.FolderTreeView = New System.Windows.Forms.TreeView()
        Me.PermissionsGroupBox = New System.Windows.Forms.GroupBox()
        Me.InheritCheckBox = New System.Windows.Forms.CheckBox()
        Me.DenyCheckBox = New System.Windows.Forms.CheckBox()
        Me.PermissionsPanel2 = New System.Windows.Forms.Panel()
        Me.ApplyToAllRadio = New System.Windows.Forms.RadioButton()
        Me.ApplyToSubfoldersRadio = New System.Windows.Forms.RadioButton()
        Me.SummaryPanel = New System.Windows.Forms.Panel()
        Me.TreeViewPermissions = New Treeviewandcheckbox(Me._components)
        Me.ReplaceCheckBox = New System.Windows.Forms.CheckBox()
        Me.ConfirmPanel = New System.Windows.Forms.Panel()
        Me.InheritRadio = New System.Windows.Forms.RadioButton()
        Me.ReplaceRadio = New System.Windows.Forms.RadioButton()
        Me.pnlFolders.SuspendLayout()
        Me.DetailsPanel.SuspendLayout()
        Me.pnlSelectAccount.SuspendLayout()
        Me.ScopeGroupBox.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.OptionsPanel.SuspendLayout()
        Me.OptionsDetailPanel.SuspendLayout()
        Me.PermissionsGroupBox.SuspendLayout()
        Me.PermissionsPanel2.SuspendLayout()
        Me.SummaryPanel.SuspendLayout()
        Me.ConfirmPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDescription
        '
        Me.DescriptionLabel2.BackColor = System.Drawing.Color.White
        Me.DescriptionLabel2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DescriptionLabel2.Location = New System.Drawing.Point(20, 18)
        Me.DescriptionLabel2.Name = "lblDescription"
        Me.DescriptionLabel2.Size = New System.Drawing.Size(612, 57)
        Me.DescriptionLabel2.TabIndex = 15
        Me.DescriptionLabel2.Text = "Label2"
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
        Me.MainLayoutPanel2.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.MainLayoutPanel2.ColumnCount = 1
        Me.MainLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainLayoutPanel2.Location = New System.Drawing.Point(0, 419)
        Me.MainLayoutPanel2.Name = "Sep2"
        Me.MainLayoutPanel2.RowCount = 1
        Me.MainLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainLayoutPanel2.Size = New System.Drawing.Size(697, 3)
        Me.MainLayoutPanel2.TabIndex = 17
        '
        'pnlFolders
        '
        Me.pnlFolders.BackColor = System.Drawing.SystemColors.Control
        Me.pnlFolders.Controls.Add(Me.FilesCheckBox2)
        Me.pnlFolders.Controls.Add(Me.ApplySubdirsCheckBox)
        Me.pnlFolders.Controls.Add(Me.PreviewButton)
        Me.pnlFolders.Controls.Add(Me.ViewButton)
        Me.pnlFolders.Controls.Add(Me.ApplyButton)
        Me.pnlFolders.Controls.Add(Me.Label2)
        Me.pnlFolders.Controls.Add(Me.PermissionComboBox)
        Me.pnlFolders.Controls.Add(Me.ClearButton)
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
        Me.pnlFolders.Size = New System.Drawing.Size(674, 331)
        Me.pnlFolders.TabIndex = 87
        Me.pnlFolders.Text = "Domains/Servers: "
        '
        'chkFiles
        '
        Me.FilesCheckBox2.AutoSize = True
        Me.FilesCheckBox2.Location = New System.Drawing.Point(14, 298)
        Me.FilesCheckBox2.Name = "chkFiles"
        Me.FilesCheckBox2.Size = New System.Drawing.Size(191, 18)
        Me.FilesCheckBox2.TabIndex = 178
        Me.FilesCheckBox2.Text = "Include files present inside folders"
        Me.FilesCheckBox2.UseVisualStyleBackColor = True
        '
        'chkApplysubdirs
        '
        Me.ApplySubdirsCheckBox.AutoSize = True
        Me.ApplySubdirsCheckBox.Location = New System.Drawing.Point(14, 274)
        Me.ApplySubdirsCheckBox.Name = "chkApplysubdirs"
        Me.ApplySubdirsCheckBox.Size = New System.Drawing.Size(156, 18)
        Me.ApplySubdirsCheckBox.TabIndex = 177
        Me.ApplySubdirsCheckBox.Text = "Apply to all the sub-folders"
        Me.ApplySubdirsCheckBox.UseVisualStyleBackColor = True
        '
        'btnAddfolderinfo
        '
        Me.PreviewButton.AutoSize = True
        Me.PreviewButton.BackColor = System.Drawing.SystemColors.Control
        Me.PreviewButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PreviewButton.FlatAppearance.BorderSize = 0
        Me.PreviewButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.PreviewButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.PreviewButton.Image = CType(resources.GetObject("btnAddfolderinfo.Image"), System.Drawing.Image)
        Me.PreviewButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.PreviewButton.Location = New System.Drawing.Point(628, 3)
        Me.PreviewButton.Name = "btnAddfolderinfo"
        Me.PreviewButton.Size = New System.Drawing.Size(22, 22)
        Me.PreviewButton.TabIndex = 176
        Me.PreviewButton.UseVisualStyleBackColor = False
        '
        'btnimportinfo
        '
        Me.ViewButton.AutoSize = True
        Me.ViewButton.BackColor = System.Drawing.SystemColors.Control
        Me.ViewButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ViewButton.FlatAppearance.BorderSize = 0
        Me.ViewButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ViewButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ViewButton.Image = CType(resources.GetObject("btnimportinfo.Image"), System.Drawing.Image)
        Me.ViewButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ViewButton.Location = New System.Drawing.Point(646, 110)
        Me.ViewButton.Name = "btnimportinfo"
        Me.ViewButton.Size = New System.Drawing.Size(22, 22)
        Me.ViewButton.TabIndex = 175
        Me.ViewButton.UseVisualStyleBackColor = False
        '
        'cmdShareProfileInfo
        '
        Me.ApplyButton.AutoSize = True
        Me.ApplyButton.BackColor = System.Drawing.SystemColors.Control
        Me.ApplyButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ApplyButton.FlatAppearance.BorderSize = 0
        Me.ApplyButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ApplyButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ApplyButton.Image = CType(resources.GetObject("cmdShareProfileInfo.Image"), System.Drawing.Image)
        Me.ApplyButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ApplyButton.Location = New System.Drawing.Point(442, 36)
        Me.ApplyButton.Name = "cmdShareProfileInfo"
        Me.ApplyButton.Size = New System.Drawing.Size(22, 22)
        Me.ApplyButton.TabIndex = 174
        Me.ApplyButton.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(34, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(114, 13)
        Me.Label2.TabIndex = 173
        Me.Label2.Text = "Scan Profile (Shares) :"
        '
        'cboSavedShareProfiles
        '
        Me.PermissionComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PermissionComboBox.FormattingEnabled = True
        Me.PermissionComboBox.Location = New System.Drawing.Point(152, 36)
        Me.PermissionComboBox.Name = "cboSavedShareProfiles"
        Me.PermissionComboBox.Size = New System.Drawing.Size(281, 22)
        Me.PermissionComboBox.TabIndex = 2
        '
        'cmdRemove
        '
        Me.ClearButton.Location = New System.Drawing.Point(577, 154)
        Me.ClearButton.Name = "cmdRemove"
        Me.ClearButton.Size = New System.Drawing.Size(64, 23)
        Me.ClearButton.TabIndex = 6
        Me.ClearButton.Text = "Re&move"
        Me.ClearButton.UseVisualStyleBackColor = True
        '
        'AddServer
        '
        Me.AddServer.BackColor = System.Drawing.SystemColors.ControlLight
        Me.AddServer.Location = New System.Drawing.Point(576, 68)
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
        Me.cmdImportFolderUNCPathFromFile.Location = New System.Drawing.Point(577, 110)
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
        Me.txtFolderPath.Location = New System.Drawing.Point(153, 5)
        Me.txtFolderPath.MaxLength = 0
        Me.txtFolderPath.Name = "txtFolderPath"
        Me.txtFolderPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFolderPath.Size = New System.Drawing.Size(404, 21)
        Me.txtFolderPath.TabIndex = 0
        '
        'cmdAddFolder
        '
        Me.cmdAddFolder.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddFolder.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddFolder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddFolder.Location = New System.Drawing.Point(562, 3)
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
        Me.lvwFolders.Location = New System.Drawing.Point(14, 67)
        Me.lvwFolders.Name = "lvwFolders"
        Me.lvwFolders.Size = New System.Drawing.Size(551, 199)
        Me.lvwFolders.TabIndex = 5
        Me.lvwFolders.UseCompatibleStateImageBehavior = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(2, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(146, 13)
        Me.Label1.TabIndex = 74
        Me.Label1.Text = "Shared folder/file UNC Path :"
        '
        'pnlReportName
        '
        Me.DetailsPanel.Controls.Add(Me.SearchTextBox)
        Me.DetailsPanel.Controls.Add(Me.NameTextBox)
        Me.DetailsPanel.Controls.Add(Me.CaptionLabel)
        Me.DetailsPanel.Controls.Add(Me.TitleLabel)
        Me.DetailsPanel.Location = New System.Drawing.Point(0, 86)
        Me.DetailsPanel.Name = "pnlReportName"
        Me.DetailsPanel.Size = New System.Drawing.Size(674, 331)
        Me.DetailsPanel.TabIndex = 15
        '
        'txtReportDecription
        '
        Me.SearchTextBox.Location = New System.Drawing.Point(149, 64)
        Me.SearchTextBox.Name = "txtReportDecription"
        Me.SearchTextBox.Size = New System.Drawing.Size(371, 20)
        Me.SearchTextBox.TabIndex = 3
        '
        'txtReportName
        '
        Me.NameTextBox.Location = New System.Drawing.Point(149, 24)
        Me.NameTextBox.Name = "txtReportName"
        Me.NameTextBox.Size = New System.Drawing.Size(241, 20)
        Me.NameTextBox.TabIndex = 2
        '
        'Label10
        '
        Me.CaptionLabel.AutoSize = True
        Me.CaptionLabel.Location = New System.Drawing.Point(41, 67)
        Me.CaptionLabel.Name = "Label10"
        Me.CaptionLabel.Size = New System.Drawing.Size(110, 13)
        Me.CaptionLabel.TabIndex = 1
        Me.CaptionLabel.Text = "Template Description:"
        Me.CaptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.Location = New System.Drawing.Point(41, 29)
        Me.TitleLabel.Name = "Label11"
        Me.TitleLabel.Size = New System.Drawing.Size(85, 13)
        Me.TitleLabel.TabIndex = 0
        Me.TitleLabel.Text = "Template Name:"
        Me.TitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TableLayoutPanel1
        '
        Me.AccountLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.AccountLayoutPanel.ColumnCount = 1
        Me.AccountLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.AccountLayoutPanel.Location = New System.Drawing.Point(0, 78)
        Me.AccountLayoutPanel.Name = "TableLayoutPanel1"
        Me.AccountLayoutPanel.RowCount = 1
        Me.AccountLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.AccountLayoutPanel.Size = New System.Drawing.Size(693, 3)
        Me.AccountLayoutPanel.TabIndex = 164
        '
        'pnlSelectAccount
        '
        Me.pnlSelectAccount.BackColor = System.Drawing.SystemColors.Control
        Me.pnlSelectAccount.Controls.Add(Me.ScopeGroupBox)
        Me.pnlSelectAccount.Cursor = System.Windows.Forms.Cursors.Default
        Me.pnlSelectAccount.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlSelectAccount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlSelectAccount.Location = New System.Drawing.Point(32, 60)
        Me.pnlSelectAccount.Name = "pnlSelectAccount"
        Me.pnlSelectAccount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnlSelectAccount.Size = New System.Drawing.Size(636, 265)
        Me.pnlSelectAccount.TabIndex = 165
        Me.pnlSelectAccount.Tag = "usersel"
        '
        'grpBoxAccountSelection
        '
        Me.ScopeGroupBox.Controls.Add(Me.Label4)
        Me.ScopeGroupBox.Controls.Add(Me.lvwSelectedAccounts)
        Me.ScopeGroupBox.Controls.Add(Me.AccountSearchTextBox)
        Me.ScopeGroupBox.Controls.Add(Me.BrowseButton2)
        Me.ScopeGroupBox.Controls.Add(Me.RemoveAccountButton)
        Me.ScopeGroupBox.Controls.Add(Me.BackButton)
        Me.ScopeGroupBox.Controls.Add(Me.AccountComboBox)
        Me.ScopeGroupBox.Controls.Add(Me.RemoveFolderButton)
        Me.ScopeGroupBox.Controls.Add(Me.SelectAllButton)
        Me.ScopeGroupBox.Controls.Add(Me.InstructionLabel)
        Me.ScopeGroupBox.Controls.Add(Me.DetailLabel)
        Me.ScopeGroupBox.Controls.Add(Me.StatusLabel)
        Me.ScopeGroupBox.Controls.Add(Me.DeselectAllButton)
        Me.ScopeGroupBox.Location = New System.Drawing.Point(3, -6)
        Me.ScopeGroupBox.Name = "grpBoxAccountSelection"
        Me.ScopeGroupBox.Size = New System.Drawing.Size(630, 271)
        Me.ScopeGroupBox.TabIndex = 0
        Me.ScopeGroupBox.TabStop = False
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(3, 106)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(207, 15)
        Me.Label4.TabIndex = 135
        Me.Label4.Text = "Selected Accounts"
        '
        'lvwSelectedAccounts
        '
        Me.lvwSelectedAccounts.BackColor = System.Drawing.SystemColors.Window
        Me.lvwSelectedAccounts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSelectedAccounts.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwSelectedAccounts.HideSelection = False
        Me.lvwSelectedAccounts.LabelEdit = True
        Me.lvwSelectedAccounts.Location = New System.Drawing.Point(6, 124)
        Me.lvwSelectedAccounts.Name = "lvwSelectedAccounts"
        Me.lvwSelectedAccounts.Size = New System.Drawing.Size(524, 143)
        Me.lvwSelectedAccounts.TabIndex = 6
        Me.lvwSelectedAccounts.UseCompatibleStateImageBehavior = False
        Me.lvwSelectedAccounts.View = System.Windows.Forms.View.Details
        '
        'txtSpecifyAccountName
        '
        Me.AccountSearchTextBox.Location = New System.Drawing.Point(236, 20)
        Me.AccountSearchTextBox.Name = "txtSpecifyAccountName"
        Me.AccountSearchTextBox.Size = New System.Drawing.Size(214, 20)
        Me.AccountSearchTextBox.TabIndex = 0
        '
        'cmdAdUserAccounts
        '
        Me.BrowseButton2.Image = CType(resources.GetObject("cmdAdUserAccounts.Image"), System.Drawing.Image)
        Me.BrowseButton2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BrowseButton2.Location = New System.Drawing.Point(463, 17)
        Me.BrowseButton2.Name = "cmdAdUserAccounts"
        Me.BrowseButton2.Size = New System.Drawing.Size(93, 23)
        Me.BrowseButton2.TabIndex = 1
        Me.BrowseButton2.Text = "A&dd to list"
        Me.BrowseButton2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BrowseButton2.UseVisualStyleBackColor = True
        '
        'cmdUserAcctInfo
        '
        Me.RemoveAccountButton.AutoSize = True
        Me.RemoveAccountButton.BackColor = System.Drawing.SystemColors.Control
        Me.RemoveAccountButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RemoveAccountButton.FlatAppearance.BorderSize = 0
        Me.RemoveAccountButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.RemoveAccountButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RemoveAccountButton.Image = CType(resources.GetObject("cmdUserAcctInfo.Image"), System.Drawing.Image)
        Me.RemoveAccountButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.RemoveAccountButton.Location = New System.Drawing.Point(562, 20)
        Me.RemoveAccountButton.Name = "cmdUserAcctInfo"
        Me.RemoveAccountButton.Size = New System.Drawing.Size(22, 22)
        Me.RemoveAccountButton.TabIndex = 152
        Me.RemoveAccountButton.UseVisualStyleBackColor = False
        '
        'cmdRemoveAccounts
        '
        Me.BackButton.Location = New System.Drawing.Point(535, 124)
        Me.BackButton.Name = "cmdRemoveAccounts"
        Me.BackButton.Size = New System.Drawing.Size(92, 23)
        Me.BackButton.TabIndex = 4
        Me.BackButton.Text = " Rem&ove"
        Me.BackButton.UseVisualStyleBackColor = True
        '
        'cboSavedUserProfiiles
        '
        Me.AccountComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.AccountComboBox.FormattingEnabled = True
        Me.AccountComboBox.Location = New System.Drawing.Point(236, 79)
        Me.AccountComboBox.Name = "cboSavedUserProfiiles"
        Me.AccountComboBox.Size = New System.Drawing.Size(214, 22)
        Me.AccountComboBox.TabIndex = 3
        '
        'cmdBrowse
        '
        Me.RemoveFolderButton.Location = New System.Drawing.Point(236, 49)
        Me.RemoveFolderButton.Name = "cmdBrowse"
        Me.RemoveFolderButton.Size = New System.Drawing.Size(214, 22)
        Me.RemoveFolderButton.TabIndex = 2
        Me.RemoveFolderButton.Text = "B&rowse and Select"
        Me.RemoveFolderButton.UseVisualStyleBackColor = True
        '
        'cmdReset
        '
        Me.SelectAllButton.Location = New System.Drawing.Point(537, 169)
        Me.SelectAllButton.Name = "cmdReset"
        Me.SelectAllButton.Size = New System.Drawing.Size(92, 23)
        Me.SelectAllButton.TabIndex = 5
        Me.SelectAllButton.Text = "Re&set"
        Me.SelectAllButton.UseVisualStyleBackColor = True
        '
        'lblSpecifyAccountName
        '
        Me.InstructionLabel.AutoSize = True
        Me.InstructionLabel.Location = New System.Drawing.Point(4, 83)
        Me.InstructionLabel.Name = "lblSpecifyAccountName"
        Me.InstructionLabel.Size = New System.Drawing.Size(228, 14)
        Me.InstructionLabel.TabIndex = 168
        Me.InstructionLabel.Text = "Accounts from Scan Profiles (Users/Groups):"
        '
        'Label7
        '
        Me.DetailLabel.AutoSize = True
        Me.DetailLabel.Location = New System.Drawing.Point(121, 22)
        Me.DetailLabel.Name = "Label7"
        Me.DetailLabel.Size = New System.Drawing.Size(106, 14)
        Me.DetailLabel.TabIndex = 169
        Me.DetailLabel.Text = "Enter account name:"
        '
        'Label5
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(75, 53)
        Me.StatusLabel.Name = "Label5"
        Me.StatusLabel.Size = New System.Drawing.Size(154, 14)
        Me.StatusLabel.TabIndex = 170
        Me.StatusLabel.Text = "Accounts from domain\server:"
        '
        'btnHelp
        '
        Me.DeselectAllButton.AutoSize = True
        Me.DeselectAllButton.BackColor = System.Drawing.SystemColors.Control
        Me.DeselectAllButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DeselectAllButton.FlatAppearance.BorderSize = 0
        Me.DeselectAllButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.DeselectAllButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.DeselectAllButton.Image = CType(resources.GetObject("btnHelp.Image"), System.Drawing.Image)
        Me.DeselectAllButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.DeselectAllButton.Location = New System.Drawing.Point(463, 79)
        Me.DeselectAllButton.Name = "btnHelp"
        Me.DeselectAllButton.Size = New System.Drawing.Size(22, 22)
        Me.DeselectAllButton.TabIndex = 171
        Me.DeselectAllButton.UseVisualStyleBackColor = False
        '
        'cmdLoadLocalAccounts
        '
        Me.NextButton.Location = New System.Drawing.Point(27, 425)
        Me.NextButton.Name = "cmdLoadLocalAccounts"
        Me.NextButton.Size = New System.Drawing.Size(10, 10)
        Me.NextButton.TabIndex = 163
        Me.NextButton.Text = " &Local Accounts..."
        Me.NextButton.UseVisualStyleBackColor = True
        Me.NextButton.Visible = False
        '
        'ListView3
        '
        Me.ListView3.BackColor = System.Drawing.SystemColors.Window
        Me.ListView3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListView3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ListView3.LabelEdit = True
        Me.ListView3.Location = New System.Drawing.Point(8, 422)
        Me.ListView3.Name = "ListView3"
        Me.ListView3.Size = New System.Drawing.Size(10, 10)
        Me.ListView3.TabIndex = 58
        Me.ListView3.UseCompatibleStateImageBehavior = False
        Me.ListView3.Visible = False
        '
        'cmdLoadDomainAccounts
        '
        Me.AddAccountButton.Location = New System.Drawing.Point(282, 433)
        Me.AddAccountButton.Name = "cmdLoadDomainAccounts"
        Me.AddAccountButton.Size = New System.Drawing.Size(10, 10)
        Me.AddAccountButton.TabIndex = 153
        Me.AddAccountButton.Text = "&Domain Accounts..."
        Me.AddAccountButton.UseVisualStyleBackColor = True
        Me.AddAccountButton.Visible = False
        '
        'PictureBox1
        '
        Me.IconPictureBox.BackColor = System.Drawing.Color.White
        Me.IconPictureBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.IconPictureBox.Location = New System.Drawing.Point(0, 0)
        Me.IconPictureBox.Name = "PictureBox1"
        Me.IconPictureBox.Size = New System.Drawing.Size(677, 76)
        Me.IconPictureBox.TabIndex = 12
        Me.IconPictureBox.TabStop = False
        '
        'pnlRevokeAccountRules
        '
        Me.OptionsPanel.Controls.Add(Me.RevokeSelectedButton)
        Me.OptionsPanel.Controls.Add(Me.RevokeAllButton)
        Me.OptionsPanel.Controls.Add(Me.ApplyToFolderRadio)
        Me.OptionsPanel.Controls.Add(Me.ApplyToFilesRadio)
        Me.OptionsPanel.Location = New System.Drawing.Point(0, 85)
        Me.OptionsPanel.Name = "pnlRevokeAccountRules"
        Me.OptionsPanel.Size = New System.Drawing.Size(674, 331)
        Me.OptionsPanel.TabIndex = 83
        '
        'cmdRevokeselected
        '
        Me.RevokeSelectedButton.AutoSize = True
        Me.RevokeSelectedButton.BackColor = System.Drawing.SystemColors.Control
        Me.RevokeSelectedButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RevokeSelectedButton.FlatAppearance.BorderSize = 0
        Me.RevokeSelectedButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.RevokeSelectedButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RevokeSelectedButton.Image = CType(resources.GetObject("cmdRevokeselected.Image"), System.Drawing.Image)
        Me.RevokeSelectedButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.RevokeSelectedButton.Location = New System.Drawing.Point(517, 163)
        Me.RevokeSelectedButton.Name = "cmdRevokeselected"
        Me.RevokeSelectedButton.Size = New System.Drawing.Size(22, 22)
        Me.RevokeSelectedButton.TabIndex = 155
        Me.RevokeSelectedButton.UseVisualStyleBackColor = False
        '
        'cmdRevokeall
        '
        Me.RevokeAllButton.AutoSize = True
        Me.RevokeAllButton.BackColor = System.Drawing.SystemColors.Control
        Me.RevokeAllButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RevokeAllButton.FlatAppearance.BorderSize = 0
        Me.RevokeAllButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.RevokeAllButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RevokeAllButton.Image = CType(resources.GetObject("cmdRevokeall.Image"), System.Drawing.Image)
        Me.RevokeAllButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.RevokeAllButton.Location = New System.Drawing.Point(491, 118)
        Me.RevokeAllButton.Name = "cmdRevokeall"
        Me.RevokeAllButton.Size = New System.Drawing.Size(22, 22)
        Me.RevokeAllButton.TabIndex = 154
        Me.RevokeAllButton.UseVisualStyleBackColor = False
        '
        'rdobtnResetFolder
        '
        Me.ApplyToFolderRadio.AutoSize = True
        Me.ApplyToFolderRadio.Location = New System.Drawing.Point(37, 121)
        Me.ApplyToFolderRadio.Name = "rdobtnResetFolder"
        Me.ApplyToFolderRadio.Size = New System.Drawing.Size(453, 17)
        Me.ApplyToFolderRadio.TabIndex = 83
        Me.ApplyToFolderRadio.TabStop = True
        Me.ApplyToFolderRadio.Text = "Revoke all existing accounts and their permissions from the selected shared folder" &
    "(s)/file(s)."
        Me.ApplyToFolderRadio.UseVisualStyleBackColor = True
        '
        'rdobtnResetaccount
        '
        Me.ApplyToFilesRadio.AutoSize = True
        Me.ApplyToFilesRadio.Location = New System.Drawing.Point(37, 165)
        Me.ApplyToFilesRadio.Name = "rdobtnResetaccount"
        Me.ApplyToFilesRadio.Size = New System.Drawing.Size(483, 17)
        Me.ApplyToFilesRadio.TabIndex = 82
        Me.ApplyToFilesRadio.TabStop = True
        Me.ApplyToFilesRadio.Text = "Revoke a selected set of accounts and their permissions from the selected shared f" &
    "older(s)/file(s)."
        Me.ApplyToFilesRadio.UseVisualStyleBackColor = True
        '
        'PnlshowReport
        '
        Me.OptionsDetailPanel.Controls.Add(Me.NoteLabel)
        Me.OptionsDetailPanel.Controls.Add(Me.NotesTextBox)
        Me.OptionsDetailPanel.Location = New System.Drawing.Point(0, 86)
        Me.OptionsDetailPanel.Name = "PnlshowReport"
        Me.OptionsDetailPanel.Size = New System.Drawing.Size(674, 331)
        Me.OptionsDetailPanel.TabIndex = 166
        '
        'Label3
        '
        Me.NoteLabel.AutoSize = True
        Me.NoteLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NoteLabel.Location = New System.Drawing.Point(6, 11)
        Me.NoteLabel.Name = "Label3"
        Me.NoteLabel.Size = New System.Drawing.Size(118, 13)
        Me.NoteLabel.TabIndex = 165
        Me.NoteLabel.Text = "Selection Summary:"
        '
        'SummaryRichTextBox
        '
        Me.NotesTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.NotesTextBox.Location = New System.Drawing.Point(9, 28)
        Me.NotesTextBox.Name = "SummaryRichTextBox"
        Me.NotesTextBox.ReadOnly = True
        Me.NotesTextBox.Size = New System.Drawing.Size(660, 293)
        Me.NotesTextBox.TabIndex = 164
        Me.NotesTextBox.Text = ""
        '
        'cmdviewselectedpermissions
        '
        Me.FinishButton.AutoSize = True
        Me.FinishButton.BackColor = System.Drawing.SystemColors.Control
        Me.FinishButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FinishButton.FlatAppearance.BorderSize = 0
        Me.FinishButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.FinishButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.FinishButton.Image = CType(resources.GetObject("cmdviewselectedpermissions.Image"), System.Drawing.Image)
        Me.FinishButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.FinishButton.Location = New System.Drawing.Point(395, 427)
        Me.FinishButton.Name = "cmdviewselectedpermissions"
        Me.FinishButton.Size = New System.Drawing.Size(22, 23)
        Me.FinishButton.TabIndex = 170
        Me.FinishButton.UseVisualStyleBackColor = False
        '
        'btnviewpermission
        '
        Me.HelpButton.Location = New System.Drawing.Point(250, 427)
        Me.HelpButton.Name = "btnviewpermission"
        Me.HelpButton.Size = New System.Drawing.Size(140, 23)
        Me.HelpButton.TabIndex = 163
        Me.HelpButton.Text = "&Export current permissions"
        Me.HelpButton.UseVisualStyleBackColor = True
        '
        'trvPermissions
        '
        Me.FolderTreeView.CheckBoxes = True
        Me.FolderTreeView.Location = New System.Drawing.Point(291, 80)
        Me.FolderTreeView.Name = "trvPermissions"
        TreeNode6.Name = "Node0"
        TreeNode6.Tag = "F1"
        TreeNode6.Text = "Full Control"
        TreeNode7.Name = "Node2"
        TreeNode7.Tag = "b2"
        TreeNode7.Text = "Modify"
        TreeNode19.Name = "Node3"
        TreeNode19.Tag = "b3"
        TreeNode19.Text = "Read and Execute (List folder contents)"
        TreeNode23.Name = "Node7"
        TreeNode23.Tag = "b6"
        TreeNode23.Text = "Read"
        TreeNode24.Name = "Node8"
        TreeNode24.Tag = "b7"
        TreeNode24.Text = "Write"
        TreeNode61.Name = "Node11"
        TreeNode61.Tag = "a2"
        TreeNode61.Text = "Traverse Folder/Execute File"
        TreeNode62.Name = "Node12"
        TreeNode62.Tag = "a3"
        TreeNode62.Text = "List Folder/Read Data"
        TreeNode63.Name = "Node13"
        TreeNode63.Tag = "a4"
        TreeNode63.Text = "Read Attributes"
        TreeNode64.Name = "Node14"
        TreeNode64.Tag = "a5"
        TreeNode64.Text = "Read Extended Attributes"
        TreeNode66.Name = "Node15"
        TreeNode66.Tag = "a6"
        TreeNode66.Text = "Create Files/Write Data"
        TreeNode67.Name = "Node16"
        TreeNode67.Tag = "a7"
        TreeNode67.Text = "Create Folders/Append Data"
        TreeNode68.Name = "Node17"
        TreeNode68.Tag = "a8"
        TreeNode68.Text = "Write Attributes"
        TreeNode69.Name = "Node18"
        TreeNode69.Tag = "a9"
        TreeNode69.Text = "Write Extended Attributes"
        TreeNode70.Name = "Node19"
        TreeNode70.Tag = "a10"
        TreeNode70.Text = "Delete Subfolders and Files"
        TreeNode71.Name = "Node20"
        TreeNode71.Tag = "a11"
        TreeNode71.Text = "Delete"
        TreeNode72.Name = "Node21"
        TreeNode72.Tag = "a12"
        TreeNode72.Text = "Read Permissions"
        TreeNode73.Name = "Node22"
        TreeNode73.Tag = "a13"
        TreeNode73.Text = "Change Permissions"
        TreeNode74.Name = "Node23"
        TreeNode74.Tag = "a14"
        TreeNode74.Text = "Take Ownership"
        TreeNode75.Name = "AdvPermNode"
        TreeNode75.Tag = "RootNode2"
        TreeNode75.Text = "Advanced Permissions"
        Me.FolderTreeView.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode6, TreeNode7, TreeNode19, TreeNode23, TreeNode24, TreeNode75})
        Me.FolderTreeView.Size = New System.Drawing.Size(10, 10)
        Me.FolderTreeView.TabIndex = 15
        '
        'grpACEtype
        '
        Me.PermissionsGroupBox.Controls.Add(Me.InheritCheckBox)
        Me.PermissionsGroupBox.Controls.Add(Me.DenyCheckBox)
        Me.PermissionsGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PermissionsGroupBox.Location = New System.Drawing.Point(3, 201)
        Me.PermissionsGroupBox.Name = "grpACEtype"
        Me.PermissionsGroupBox.Size = New System.Drawing.Size(625, 44)
        Me.PermissionsGroupBox.TabIndex = 14
        Me.PermissionsGroupBox.TabStop = False
        Me.PermissionsGroupBox.Text = "Access Control Type:"
        '
        'chkAllow
        '
        Me.InheritCheckBox.AutoSize = True
        Me.InheritCheckBox.Location = New System.Drawing.Point(17, 21)
        Me.InheritCheckBox.Name = "chkAllow"
        Me.InheritCheckBox.Size = New System.Drawing.Size(51, 17)
        Me.InheritCheckBox.TabIndex = 4
        Me.InheritCheckBox.Text = "Allow"
        Me.InheritCheckBox.UseVisualStyleBackColor = True
        '
        'chkDeny
        '
        Me.DenyCheckBox.AutoSize = True
        Me.DenyCheckBox.Location = New System.Drawing.Point(101, 21)
        Me.DenyCheckBox.Name = "chkDeny"
        Me.DenyCheckBox.Size = New System.Drawing.Size(51, 17)
        Me.DenyCheckBox.TabIndex = 5
        Me.DenyCheckBox.Text = "Deny"
        Me.DenyCheckBox.UseVisualStyleBackColor = True
        '
        'pnlPermissions
        '
        Me.PermissionsPanel2.Controls.Add(Me.ApplyToAllRadio)
        Me.PermissionsPanel2.Controls.Add(Me.ApplyToSubfoldersRadio)
        Me.PermissionsPanel2.Controls.Add(Me.SummaryPanel)
        Me.PermissionsPanel2.Location = New System.Drawing.Point(0, 86)
        Me.PermissionsPanel2.Name = "pnlPermissions"
        Me.PermissionsPanel2.Size = New System.Drawing.Size(674, 331)
        Me.PermissionsPanel2.TabIndex = 164
        Me.PermissionsPanel2.Tag = "permissions"
        '
        'rdobtnSelectedPermission
        '
        Me.ApplyToAllRadio.AutoSize = True
        Me.ApplyToAllRadio.Location = New System.Drawing.Point(8, 27)
        Me.ApplyToAllRadio.Name = "rdobtnSelectedPermission"
        Me.ApplyToAllRadio.Size = New System.Drawing.Size(124, 17)
        Me.ApplyToAllRadio.TabIndex = 138
        Me.ApplyToAllRadio.TabStop = True
        Me.ApplyToAllRadio.Text = "Selected permissions"
        Me.ApplyToAllRadio.UseVisualStyleBackColor = True
        '
        'rdobtnAllpermission
        '
        Me.ApplyToSubfoldersRadio.AutoSize = True
        Me.ApplyToSubfoldersRadio.Location = New System.Drawing.Point(8, 5)
        Me.ApplyToSubfoldersRadio.Name = "rdobtnAllpermission"
        Me.ApplyToSubfoldersRadio.Size = New System.Drawing.Size(131, 17)
        Me.ApplyToSubfoldersRadio.TabIndex = 137
        Me.ApplyToSubfoldersRadio.TabStop = True
        Me.ApplyToSubfoldersRadio.Text = "All existing permissions"
        Me.ApplyToSubfoldersRadio.UseVisualStyleBackColor = True
        '
        'pnlpermissionselection
        '
        Me.SummaryPanel.Controls.Add(Me.TreeViewPermissions)
        Me.SummaryPanel.Controls.Add(Me.ReplaceCheckBox)
        Me.SummaryPanel.Controls.Add(Me.FolderTreeView)
        Me.SummaryPanel.Controls.Add(Me.PermissionsGroupBox)
        Me.SummaryPanel.Location = New System.Drawing.Point(31, 50)
        Me.SummaryPanel.Name = "pnlpermissionselection"
        Me.SummaryPanel.Size = New System.Drawing.Size(637, 277)
        Me.SummaryPanel.TabIndex = 138
        '
        'trvchkPermissions
        '
        Me.TreeViewPermissions.CheckBoxes = True
        Me.TreeViewPermissions.Dock = System.Windows.Forms.DockStyle.Top
        Me.TreeViewPermissions.Location = New System.Drawing.Point(0, 0)
        Me.TreeViewPermissions.Name = "trvchkPermissions"
        TreeNode46.Name = "Node0"
        TreeNode46.Text = "Full Control"
        TreeNode47.Name = "Node1"
        TreeNode47.Text = "Modify"
        TreeNode48.Name = "Node2"
        TreeNode48.Text = "Read and Execute (List folder contents)"
        TreeNode49.Name = "Node3"
        TreeNode49.Text = "Read"
        TreeNode50.Name = "Node4"
        TreeNode50.Text = "Write"
        TreeNode51.Name = "Node6"
        TreeNode51.Text = "Traverse Folder/Execute File"
        TreeNode52.Name = "Node9"
        TreeNode52.Text = "List Folder/Read Data"
        TreeNode53.Name = "Node10"
        TreeNode53.Text = "Read Attributes"
        TreeNode54.Name = "Node11"
        TreeNode54.Text = "Read Extended Attributes"
        TreeNode55.Name = "Node12"
        TreeNode55.Text = "Create Files/Write Data"
        TreeNode56.Name = "Node13"
        TreeNode56.Text = "Create Folders/Append Data"
        TreeNode57.Name = "Node14"
        TreeNode57.Text = "Write Attributes"
        TreeNode58.Name = "Node15"
        TreeNode58.Text = "Write Extended Attributes"
        TreeNode59.Name = "Node16"
        TreeNode59.Text = "Delete Subfolders and Files"
        TreeNode60.Name = "Node17"
        TreeNode60.Text = "Delete"
        TreeNode61_1.Name = "Node18"
        TreeNode61_1.Text = "Read Permissions"
        TreeNode62_1.Name = "Node19"
        TreeNode62_1.Text = "Change Permissions"
        TreeNode63_1.Name = "Node20"
        TreeNode63_1.Text = "Take Ownership"
        TreeNode64_1.Name = "Node5"
        TreeNode64_1.Text = "Advanced Permissions"
        Me.TreeViewPermissions.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode46, TreeNode47, TreeNode48, TreeNode49, TreeNode50, TreeNode64_1})
        Me.TreeViewPermissions.Size = New System.Drawing.Size(637, 192)
        Me.TreeViewPermissions.TabIndex = 136
        '
        'chkExactPerms
        '
        Me.ReplaceCheckBox.AutoSize = True
        Me.ReplaceCheckBox.Location = New System.Drawing.Point(6, 254)
        Me.ReplaceCheckBox.Name = "chkExactPerms"
        Me.ReplaceCheckBox.Size = New System.Drawing.Size(423, 17)
        Me.ReplaceCheckBox.TabIndex = 135
        Me.ReplaceCheckBox.Text = "Revoke only if there is an exact match (objects that have exactly these permission" &
    "s)."
        Me.ReplaceCheckBox.UseVisualStyleBackColor = True
        '
        'pnlAccountsSelection
        '
        Me.ConfirmPanel.Controls.Add(Me.InheritRadio)
        Me.ConfirmPanel.Controls.Add(Me.ReplaceRadio)
        Me.ConfirmPanel.Controls.Add(Me.pnlSelectAccount)
        Me.ConfirmPanel.Location = New System.Drawing.Point(0, 85)
        Me.ConfirmPanel.Name = "pnlAccountsSelection"
        Me.ConfirmPanel.Size = New System.Drawing.Size(674, 331)
        Me.ConfirmPanel.TabIndex = 84
        '
        'rdobtnRemoveselectedAccounts
        '
        Me.InheritRadio.AutoSize = True
        Me.InheritRadio.Location = New System.Drawing.Point(12, 34)
        Me.InheritRadio.Name = "rdobtnRemoveselectedAccounts"
        Me.InheritRadio.Size = New System.Drawing.Size(114, 17)
        Me.InheritRadio.TabIndex = 167
        Me.InheritRadio.TabStop = True
        Me.InheritRadio.Text = "Selected accounts"
        Me.InheritRadio.UseVisualStyleBackColor = True
        '
        'rdobtnRemoveallAccounts
        '
        Me.ReplaceRadio.AutoSize = True
        Me.ReplaceRadio.Location = New System.Drawing.Point(12, 9)
        Me.ReplaceRadio.Name = "rdobtnRemoveallAccounts"
        Me.ReplaceRadio.Size = New System.Drawing.Size(333, 17)
        Me.ReplaceRadio.TabIndex = 166
        Me.ReplaceRadio.TabStop = True
        Me.ReplaceRadio.Text = "All existing accounts that have been assigned explicit permissions"
        Me.ReplaceRadio.UseVisualStyleBackColor = True
        '
        'frmRevokePermissionWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(677, 453)
        Me.Controls.Add(Me.pnlFolders)
        Me.Controls.Add(Me.OptionsPanel)
        Me.Controls.Add(Me.PermissionsPanel2)
        Me.Controls.Add(Me.ConfirmPanel)
        Me.Controls.Add(Me.OptionsDetailPanel)
        Me.Controls.Add(Me.DetailsPanel)
        Me.Controls.Add(Me.FinishButton)
        Me.Controls.Add(Me.HelpButton)
        Me.Controls.Add(Me.ListView3)
        Me.Controls.Add(Me.NextButton)
        Me.Controls.Add(Me.AccountLayoutPanel)
        Me.Controls.Add(Me.lblBanner)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.AddAccountButton)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.MainLayoutPanel2)
        Me.Controls.Add(Me.DescriptionLabel2)
        Me.Controls.Add(Me.IconPictureBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRevokePermissionWizard"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Revoke Permissions Wizard"
        Me.pnlFolders.ResumeLayout(False)
        Me.pnlFolders.PerformLayout()
        Me.DetailsPanel.ResumeLayout(False)
        Me.DetailsPanel.PerformLayout()
        Me.pnlSelectAccount.ResumeLayout(False)
        Me.ScopeGroupBox.ResumeLayout(False)
        Me.ScopeGroupBox.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OptionsPanel.ResumeLayout(False)
        Me.OptionsPanel.PerformLayout()
        Me.OptionsDetailPanel.ResumeLayout(False)
        Me.OptionsDetailPanel.PerformLayout()
        Me.PermissionsGroupBox.ResumeLayout(False)
        Me.PermissionsGroupBox.PerformLayout()
        Me.PermissionsPanel2.ResumeLayout(False)
        Me.PermissionsPanel2.PerformLayout()
        Me.SummaryPanel.ResumeLayout(False)
        Me.SummaryPanel.PerformLayout()
        Me.ConfirmPanel.ResumeLayout(False)
        Me.ConfirmPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
