Namespace NTFSMANAGER
Partial Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCopyPermissionsWizard))
        Me.MainTabs = New System.Windows.Forms.TabControl
        Me.StepOnePage = New System.Windows.Forms.TabPage
        Me.RefreshButton = New System.Windows.Forms.Button
        Me.ExportButton = New System.Windows.Forms.Button
        Me.AddButton = New System.Windows.Forms.Button
        Me.SourceDriveComboBox = New System.Windows.Forms.ComboBox
        Me.PreviousButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.StatusLabel2 = New System.Windows.Forms.Label
        Me.NextButton = New System.Windows.Forms.Button
        Me.SourcePermissionsList = New System.Windows.Forms.ListView
        Me.SourceNameColumn = New System.Windows.Forms.ColumnHeader
        Me.BrowseButton2 = New System.Windows.Forms.Button
        Me.TargetPathTextBox = New System.Windows.Forms.TextBox
        Me.TargetPathLabel = New System.Windows.Forms.Label
        Me.StepTwoPage = New System.Windows.Forms.TabPage
        Me.ResetButton2 = New System.Windows.Forms.Button
        Me.ImportButton = New System.Windows.Forms.Button
        Me.DeleteButton = New System.Windows.Forms.Button
        Me.TargetDriveComboBox = New System.Windows.Forms.ComboBox
        Me.ErrorLabel = New System.Windows.Forms.Label
        Me.RetryButton = New System.Windows.Forms.Button
        Me.ViewLogButton = New System.Windows.Forms.Button
        Me.SelectAllButton = New System.Windows.Forms.Button
        Me.TargetPermissionsList = New System.Windows.Forms.ListView
        Me.TargetNameColumn = New System.Windows.Forms.ColumnHeader
        Me.RemoveButton = New System.Windows.Forms.Button
        Me.FilterTextBox = New System.Windows.Forms.TextBox
        Me.FilterLabel = New System.Windows.Forms.Label
        Me.StepThreePage = New System.Windows.Forms.TabPage
        Me.ViewButton = New System.Windows.Forms.Button
        Me.EditButton = New System.Windows.Forms.Button
        Me.InheritCheck = New System.Windows.Forms.CheckBox
        Me.SubfoldersCheck = New System.Windows.Forms.CheckBox
        Me.SelectAllCheckBox = New System.Windows.Forms.CheckBox
        Me.ResultsList = New System.Windows.Forms.ListView
        Me.ResultsNameColumn = New System.Windows.Forms.ColumnHeader
        Me.ResultsStatusColumn = New System.Windows.Forms.ColumnHeader
        Me.ResultsDetailColumn = New System.Windows.Forms.ColumnHeader
        Me.ResultsSizeColumn = New System.Windows.Forms.ColumnHeader
        Me.ResultsOwnerColumn = New System.Windows.Forms.ColumnHeader
        Me.StepFourPage = New System.Windows.Forms.TabPage
        Me.SaveButton = New System.Windows.Forms.Button
        Me.AdvancedCheck = New System.Windows.Forms.CheckBox
        Me.OptionsPanel = New System.Windows.Forms.Panel
        Me.AllUsersRadio = New System.Windows.Forms.RadioButton
        Me.LocalGroupRadio = New System.Windows.Forms.RadioButton
        Me.GroupPanel = New System.Windows.Forms.Panel
        Me.ResetButton = New System.Windows.Forms.Button
        Me.UserRadio = New System.Windows.Forms.RadioButton
        Me.GlobalGroupRadio = New System.Windows.Forms.RadioButton
        Me.ApplyButton = New System.Windows.Forms.Button
        Me.SelectAllButton2 = New System.Windows.Forms.Button
        Me.StatusLabel = New System.Windows.Forms.Label
        Me.ContentPanel = New System.Windows.Forms.Panel
        Me.RemoveButton2 = New System.Windows.Forms.Button
        Me.ClearButton = New System.Windows.Forms.Button
        Me.ShareRadio = New System.Windows.Forms.RadioButton
        Me.FolderRadio = New System.Windows.Forms.RadioButton
        Me.HelpButton2 = New System.Windows.Forms.Button
        Me.BrowseButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.BackButton2 = New System.Windows.Forms.Button
        Me.ConfirmLabel = New System.Windows.Forms.Label
        Me.InheritPermissionsCheckBox = New System.Windows.Forms.CheckBox
        Me.ReplaceExistingCheckBox = New System.Windows.Forms.CheckBox
        Me.CopyAllRadio = New System.Windows.Forms.RadioButton
        Me.CopySelectedRadio = New System.Windows.Forms.RadioButton
        Me.SummaryLabel = New System.Windows.Forms.Label
        Me.StepFivePage = New System.Windows.Forms.TabPage
        Me.NotesTextBox = New System.Windows.Forms.TextBox
        Me.CommentTextBox = New System.Windows.Forms.TextBox
        Me.HintLabel = New System.Windows.Forms.Label
        Me.WarningLabel = New System.Windows.Forms.Label
        Me.ConfirmPage = New System.Windows.Forms.TabPage
        Me.DescriptionBox = New System.Windows.Forms.RichTextBox
        Me.TitleLabel = New System.Windows.Forms.Label
        Me.BackButton = New System.Windows.Forms.Button
        Me.FinishButton = New System.Windows.Forms.Button
        Me.HelpButton = New System.Windows.Forms.Button
        Me.ResultTabs = New System.Windows.Forms.TabControl
        Me.ProgressPage = New System.Windows.Forms.TabPage
        Me.lblDescription = New System.Windows.Forms.Label
        Me.lblStep = New System.Windows.Forms.Label
        Me.ButtonPanel = New System.Windows.Forms.Panel
        Me.SummaryPage = New System.Windows.Forms.TabPage
        Me.MessageToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.InfoToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.ErrorToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.WarningToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.MainTabs.SuspendLayout()
        Me.StepOnePage.SuspendLayout()
        Me.StepTwoPage.SuspendLayout()
        Me.StepThreePage.SuspendLayout()
        Me.StepFourPage.SuspendLayout()
        Me.OptionsPanel.SuspendLayout()
        Me.GroupPanel.SuspendLayout()
        Me.ContentPanel.SuspendLayout()
        Me.StepFivePage.SuspendLayout()
        Me.ConfirmPage.SuspendLayout()
        Me.ResultTabs.SuspendLayout()
        Me.ProgressPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainTabs
        '
        Me.MainTabs.Controls.Add(Me.StepOnePage)
        Me.MainTabs.Controls.Add(Me.StepTwoPage)
        Me.MainTabs.Controls.Add(Me.StepThreePage)
        Me.MainTabs.Controls.Add(Me.StepFourPage)
        Me.MainTabs.Controls.Add(Me.StepFivePage)
        Me.MainTabs.Controls.Add(Me.ConfirmPage)
        Me.MainTabs.Location = New System.Drawing.Point(-4, 52)
        Me.MainTabs.Name = "TabControl1"
        Me.MainTabs.SelectedIndex = 0
        Me.MainTabs.Size = New System.Drawing.Size(686, 356)
        Me.MainTabs.TabIndex = 0
        '
        'StepOnePage
        '
        Me.StepOnePage.BackColor = System.Drawing.SystemColors.Control
        Me.StepOnePage.Controls.Add(Me.RefreshButton)
        Me.StepOnePage.Controls.Add(Me.ExportButton)
        Me.StepOnePage.Controls.Add(Me.AddButton)
        Me.StepOnePage.Controls.Add(Me.SourceDriveComboBox)
        Me.StepOnePage.Controls.Add(Me.PreviousButton)
        Me.StepOnePage.Controls.Add(Me.CloseButton)
        Me.StepOnePage.Controls.Add(Me.StatusLabel2)
        Me.StepOnePage.Controls.Add(Me.NextButton)
        Me.StepOnePage.Controls.Add(Me.SourcePermissionsList)
        Me.StepOnePage.Controls.Add(Me.BrowseButton2)
        Me.StepOnePage.Controls.Add(Me.TargetPathTextBox)
        Me.StepOnePage.Controls.Add(Me.TargetPathLabel)
        Me.StepOnePage.Location = New System.Drawing.Point(4, 22)
        Me.StepOnePage.Name = "TabPage1"
        Me.StepOnePage.Padding = New System.Windows.Forms.Padding(3)
        Me.StepOnePage.Size = New System.Drawing.Size(678, 330)
        Me.StepOnePage.TabIndex = 0
        Me.StepOnePage.Text = "1"
        '
        'RefreshButton
        '
        Me.RefreshButton.AutoSize = True
        Me.RefreshButton.BackColor = System.Drawing.SystemColors.Control
        Me.RefreshButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RefreshButton.FlatAppearance.BorderSize = 0
        Me.RefreshButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.RefreshButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RefreshButton.Image = CType(resources.GetObject("btnimportinfo.Image"), System.Drawing.Image)
        Me.RefreshButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.RefreshButton.Location = New System.Drawing.Point(648, 119)
        Me.RefreshButton.Name = "btnimportinfo"
        Me.RefreshButton.Size = New System.Drawing.Size(22, 22)
        Me.RefreshButton.TabIndex = 173
        Me.RefreshButton.UseVisualStyleBackColor = False
        '
        'ExportButton
        '
        Me.ExportButton.AutoSize = True
        Me.ExportButton.BackColor = System.Drawing.SystemColors.Control
        Me.ExportButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ExportButton.FlatAppearance.BorderSize = 0
        Me.ExportButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ExportButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ExportButton.Image = CType(resources.GetObject("cmdShareProfileInfo.Image"), System.Drawing.Image)
        Me.ExportButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ExportButton.Location = New System.Drawing.Point(363, 42)
        Me.ExportButton.Name = "cmdShareProfileInfo"
        Me.ExportButton.Size = New System.Drawing.Size(22, 22)
        Me.ExportButton.TabIndex = 172
        Me.ExportButton.UseVisualStyleBackColor = False
        '
        'AddButton
        '
        Me.AddButton.AutoSize = True
        Me.AddButton.BackColor = System.Drawing.SystemColors.Control
        Me.AddButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddButton.FlatAppearance.BorderSize = 0
        Me.AddButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.AddButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.AddButton.Image = CType(resources.GetObject("btnAddSourcefolderinfo.Image"), System.Drawing.Image)
        Me.AddButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.AddButton.Location = New System.Drawing.Point(570, 18)
        Me.AddButton.Name = "btnAddSourcefolderinfo"
        Me.AddButton.Size = New System.Drawing.Size(22, 22)
        Me.AddButton.TabIndex = 18
        Me.AddButton.UseVisualStyleBackColor = False
        '
        'SourceDriveComboBox
        '
        Me.SourceDriveComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SourceDriveComboBox.FormattingEnabled = True
        Me.SourceDriveComboBox.Location = New System.Drawing.Point(142, 42)
        Me.SourceDriveComboBox.Name = "cmbScanProfile"
        Me.SourceDriveComboBox.Size = New System.Drawing.Size(215, 21)
        Me.SourceDriveComboBox.TabIndex = 17
        '
        'PreviousButton
        '
        Me.PreviousButton.Location = New System.Drawing.Point(571, 118)
        Me.PreviousButton.Name = "btnImport"
        Me.PreviousButton.Size = New System.Drawing.Size(75, 23)
        Me.PreviousButton.TabIndex = 16
        Me.PreviousButton.Text = "&Import"
        Me.PreviousButton.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        Me.CloseButton.Location = New System.Drawing.Point(571, 78)
        Me.CloseButton.Name = "btnAddFrom"
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.TabIndex = 15
        Me.CloseButton.Text = "&Add From"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'StatusLabel2
        '
        Me.StatusLabel2.AutoSize = True
        Me.StatusLabel2.Location = New System.Drawing.Point(27, 45)
        Me.StatusLabel2.Name = "Label8"
        Me.StatusLabel2.Size = New System.Drawing.Size(111, 13)
        Me.StatusLabel2.TabIndex = 14
        Me.StatusLabel2.Text = "Scan Profiles(Shares):"
        '
        'NextButton
        '
        Me.NextButton.Enabled = False
        Me.NextButton.Location = New System.Drawing.Point(571, 156)
        Me.NextButton.Name = "btnReset"
        Me.NextButton.Size = New System.Drawing.Size(75, 25)
        Me.NextButton.TabIndex = 13
        Me.NextButton.Text = "Re&set"
        Me.NextButton.UseVisualStyleBackColor = True
        '
        'SourcePermissionsList
        '
        Me.SourcePermissionsList.CheckBoxes = True
        Me.SourcePermissionsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.SourceNameColumn})
        Me.SourcePermissionsList.FullRowSelect = True
        Me.SourcePermissionsList.HideSelection = False
        Me.SourcePermissionsList.Location = New System.Drawing.Point(16, 78)
        Me.SourcePermissionsList.Name = "lstFolderPath"
        Me.SourcePermissionsList.Size = New System.Drawing.Size(543, 223)
        Me.SourcePermissionsList.TabIndex = 10
        Me.SourcePermissionsList.UseCompatibleStateImageBehavior = False
        Me.SourcePermissionsList.View = System.Windows.Forms.View.Details
        '
        'SourceNameColumn
        '
        Me.SourceNameColumn.Text = "Folder Path"
        Me.SourceNameColumn.Width = 540
        '
        'BrowseButton2
        '
        Me.BrowseButton2.Enabled = False
        Me.BrowseButton2.Location = New System.Drawing.Point(492, 14)
        Me.BrowseButton2.Name = "btnAdd"
        Me.BrowseButton2.Size = New System.Drawing.Size(75, 23)
        Me.BrowseButton2.TabIndex = 9
        Me.BrowseButton2.Text = "Ad&d"
        Me.BrowseButton2.UseVisualStyleBackColor = True
        '
        'TargetPathTextBox
        '
        Me.TargetPathTextBox.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.TargetPathTextBox.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystem
        Me.TargetPathTextBox.Location = New System.Drawing.Point(142, 16)
        Me.TargetPathTextBox.Name = "txtSourceFolderPath"
        Me.TargetPathTextBox.Size = New System.Drawing.Size(344, 20)
        Me.TargetPathTextBox.TabIndex = 8
        '
        'TargetPathLabel
        '
        Me.TargetPathLabel.AutoSize = True
        Me.TargetPathLabel.Location = New System.Drawing.Point(16, 21)
        Me.TargetPathLabel.Name = "Label1"
        Me.TargetPathLabel.Size = New System.Drawing.Size(123, 13)
        Me.TargetPathLabel.TabIndex = 7
        Me.TargetPathLabel.Text = "Share/Folder UNC Path:"
        '
        'StepTwoPage
        '
        Me.StepTwoPage.BackColor = System.Drawing.SystemColors.Control
        Me.StepTwoPage.Controls.Add(Me.ResetButton2)
        Me.StepTwoPage.Controls.Add(Me.ImportButton)
        Me.StepTwoPage.Controls.Add(Me.DeleteButton)
        Me.StepTwoPage.Controls.Add(Me.TargetDriveComboBox)
        Me.StepTwoPage.Controls.Add(Me.ErrorLabel)
        Me.StepTwoPage.Controls.Add(Me.RetryButton)
        Me.StepTwoPage.Controls.Add(Me.ViewLogButton)
        Me.StepTwoPage.Controls.Add(Me.SelectAllButton)
        Me.StepTwoPage.Controls.Add(Me.TargetPermissionsList)
        Me.StepTwoPage.Controls.Add(Me.RemoveButton)
        Me.StepTwoPage.Controls.Add(Me.FilterTextBox)
        Me.StepTwoPage.Controls.Add(Me.FilterLabel)
        Me.StepTwoPage.Location = New System.Drawing.Point(4, 22)
        Me.StepTwoPage.Name = "TabPage2"
        Me.StepTwoPage.Padding = New System.Windows.Forms.Padding(3)
        Me.StepTwoPage.Size = New System.Drawing.Size(678, 330)
        Me.StepTwoPage.TabIndex = 1
        Me.StepTwoPage.Text = "2"
        '
        'ResetButton2
        '
        Me.ResetButton2.AutoSize = True
        Me.ResetButton2.BackColor = System.Drawing.SystemColors.Control
        Me.ResetButton2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ResetButton2.FlatAppearance.BorderSize = 0
        Me.ResetButton2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ResetButton2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ResetButton2.Image = CType(resources.GetObject("btnInfoImport.Image"), System.Drawing.Image)
        Me.ResetButton2.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ResetButton2.Location = New System.Drawing.Point(648, 119)
        Me.ResetButton2.Name = "btnInfoImport"
        Me.ResetButton2.Size = New System.Drawing.Size(22, 22)
        Me.ResetButton2.TabIndex = 173
        Me.ResetButton2.UseVisualStyleBackColor = False
        '
        'ImportButton
        '
        Me.ImportButton.AutoSize = True
        Me.ImportButton.BackColor = System.Drawing.SystemColors.Control
        Me.ImportButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ImportButton.FlatAppearance.BorderSize = 0
        Me.ImportButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ImportButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ImportButton.Image = CType(resources.GetObject("cmbShareProfileInformation.Image"), System.Drawing.Image)
        Me.ImportButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ImportButton.Location = New System.Drawing.Point(362, 42)
        Me.ImportButton.Name = "cmbShareProfileInformation"
        Me.ImportButton.Size = New System.Drawing.Size(22, 22)
        Me.ImportButton.TabIndex = 172
        Me.ImportButton.UseVisualStyleBackColor = False
        '
        'DeleteButton
        '
        Me.DeleteButton.AutoSize = True
        Me.DeleteButton.BackColor = System.Drawing.SystemColors.Control
        Me.DeleteButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DeleteButton.FlatAppearance.BorderSize = 0
        Me.DeleteButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.DeleteButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.DeleteButton.Image = CType(resources.GetObject("btnAddTargetfolderinfo.Image"), System.Drawing.Image)
        Me.DeleteButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.DeleteButton.Location = New System.Drawing.Point(570, 18)
        Me.DeleteButton.Name = "btnAddTargetfolderinfo"
        Me.DeleteButton.Size = New System.Drawing.Size(22, 22)
        Me.DeleteButton.TabIndex = 19
        Me.DeleteButton.UseVisualStyleBackColor = False
        '
        'TargetDriveComboBox
        '
        Me.TargetDriveComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TargetDriveComboBox.FormattingEnabled = True
        Me.TargetDriveComboBox.Location = New System.Drawing.Point(142, 42)
        Me.TargetDriveComboBox.Name = "cmbScanProfileTarget"
        Me.TargetDriveComboBox.Size = New System.Drawing.Size(216, 21)
        Me.TargetDriveComboBox.TabIndex = 18
        '
        'ErrorLabel
        '
        Me.ErrorLabel.AutoSize = True
        Me.ErrorLabel.Location = New System.Drawing.Point(27, 45)
        Me.ErrorLabel.Name = "Label9"
        Me.ErrorLabel.Size = New System.Drawing.Size(111, 13)
        Me.ErrorLabel.TabIndex = 15
        Me.ErrorLabel.Text = "Scan Profiles(Shares):"
        '
        'RetryButton
        '
        Me.RetryButton.Location = New System.Drawing.Point(571, 118)
        Me.RetryButton.Name = "btnTargetImport"
        Me.RetryButton.Size = New System.Drawing.Size(75, 23)
        Me.RetryButton.TabIndex = 14
        Me.RetryButton.Text = "&Import"
        Me.RetryButton.UseVisualStyleBackColor = True
        '
        'ViewLogButton
        '
        Me.ViewLogButton.Location = New System.Drawing.Point(571, 78)
        Me.ViewLogButton.Name = "btnTargetAddFrom"
        Me.ViewLogButton.Size = New System.Drawing.Size(75, 23)
        Me.ViewLogButton.TabIndex = 13
        Me.ViewLogButton.Text = "&Add From"
        Me.ViewLogButton.UseVisualStyleBackColor = True
        '
        'SelectAllButton
        '
        Me.SelectAllButton.Enabled = False
        Me.SelectAllButton.Location = New System.Drawing.Point(571, 156)
        Me.SelectAllButton.Name = "btnRemoveTarget"
        Me.SelectAllButton.Size = New System.Drawing.Size(75, 23)
        Me.SelectAllButton.TabIndex = 12
        Me.SelectAllButton.Text = "Rem&ove"
        Me.SelectAllButton.UseVisualStyleBackColor = True
        '
        'TargetPermissionsList
        '
        Me.TargetPermissionsList.BackColor = System.Drawing.SystemColors.Window
        Me.TargetPermissionsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.TargetNameColumn})
        Me.TargetPermissionsList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TargetPermissionsList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TargetPermissionsList.FullRowSelect = True
        Me.TargetPermissionsList.HideSelection = False
        Me.TargetPermissionsList.Location = New System.Drawing.Point(16, 78)
        Me.TargetPermissionsList.Name = "lstTargetFolderPath"
        Me.TargetPermissionsList.Size = New System.Drawing.Size(543, 223)
        Me.TargetPermissionsList.TabIndex = 11
        Me.TargetPermissionsList.UseCompatibleStateImageBehavior = False
        Me.TargetPermissionsList.View = System.Windows.Forms.View.Details
        '
        'TargetNameColumn
        '
        Me.TargetNameColumn.Text = "Folder Path"
        Me.TargetNameColumn.Width = 541
        '
        'RemoveButton
        '
        Me.RemoveButton.Enabled = False
        Me.RemoveButton.Location = New System.Drawing.Point(492, 14)
        Me.RemoveButton.Name = "btnAddTarget"
        Me.RemoveButton.Size = New System.Drawing.Size(75, 23)
        Me.RemoveButton.TabIndex = 10
        Me.RemoveButton.Text = "Ad&d"
        Me.RemoveButton.UseVisualStyleBackColor = True
        '
        'FilterTextBox
        '
        Me.FilterTextBox.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.FilterTextBox.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystem
        Me.FilterTextBox.Location = New System.Drawing.Point(142, 16)
        Me.FilterTextBox.Name = "txtTargetFolderPath"
        Me.FilterTextBox.Size = New System.Drawing.Size(347, 20)
        Me.FilterTextBox.TabIndex = 9
        '
        'FilterLabel
        '
        Me.FilterLabel.AutoSize = True
        Me.FilterLabel.Location = New System.Drawing.Point(16, 21)
        Me.FilterLabel.Name = "Label2"
        Me.FilterLabel.Size = New System.Drawing.Size(123, 13)
        Me.FilterLabel.TabIndex = 8
        Me.FilterLabel.Text = "Share/Folder UNC Path:"
        '
        'StepThreePage
        '
        Me.StepThreePage.BackColor = System.Drawing.SystemColors.Control
        Me.StepThreePage.Controls.Add(Me.ViewButton)
        Me.StepThreePage.Controls.Add(Me.EditButton)
        Me.StepThreePage.Controls.Add(Me.InheritCheck)
        Me.StepThreePage.Controls.Add(Me.SubfoldersCheck)
        Me.StepThreePage.Controls.Add(Me.SelectAllCheckBox)
        Me.StepThreePage.Controls.Add(Me.ResultsList)
        Me.StepThreePage.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.StepThreePage.Location = New System.Drawing.Point(4, 22)
        Me.StepThreePage.Name = "TabPage3"
        Me.StepThreePage.Size = New System.Drawing.Size(678, 330)
        Me.StepThreePage.TabIndex = 2
        Me.StepThreePage.Text = "3"
        '
        'ViewButton
        '
        Me.ViewButton.AutoSize = True
        Me.ViewButton.BackColor = System.Drawing.SystemColors.Control
        Me.ViewButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ViewButton.FlatAppearance.BorderSize = 0
        Me.ViewButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ViewButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ViewButton.Image = CType(resources.GetObject("btnInfoSelectInheritPermissions.Image"), System.Drawing.Image)
        Me.ViewButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ViewButton.Location = New System.Drawing.Point(477, 19)
        Me.ViewButton.Name = "btnInfoSelectInheritPermissions"
        Me.ViewButton.Size = New System.Drawing.Size(22, 22)
        Me.ViewButton.TabIndex = 158
        Me.ViewButton.UseVisualStyleBackColor = False
        '
        'EditButton
        '
        Me.EditButton.AutoSize = True
        Me.EditButton.BackColor = System.Drawing.SystemColors.Control
        Me.EditButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.EditButton.FlatAppearance.BorderSize = 0
        Me.EditButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.EditButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.EditButton.Image = CType(resources.GetObject("btnInfoSelectExplicitOnly.Image"), System.Drawing.Image)
        Me.EditButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.EditButton.Location = New System.Drawing.Point(268, 18)
        Me.EditButton.Name = "btnInfoSelectExplicitOnly"
        Me.EditButton.Size = New System.Drawing.Size(22, 22)
        Me.EditButton.TabIndex = 156
        Me.EditButton.UseVisualStyleBackColor = False
        '
        'InheritCheck
        '
        Me.InheritCheck.AutoSize = True
        Me.InheritCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.InheritCheck.Location = New System.Drawing.Point(298, 21)
        Me.InheritCheck.Name = "chkSelectInheritOnly"
        Me.InheritCheck.Size = New System.Drawing.Size(178, 17)
        Me.InheritCheck.TabIndex = 41
        Me.InheritCheck.Text = "Select inherited permissions only"
        Me.InheritCheck.UseVisualStyleBackColor = True
        '
        'SubfoldersCheck
        '
        Me.SubfoldersCheck.AutoSize = True
        Me.SubfoldersCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SubfoldersCheck.Location = New System.Drawing.Point(92, 21)
        Me.SubfoldersCheck.Name = "chkSelectExplicitOnly"
        Me.SubfoldersCheck.Size = New System.Drawing.Size(173, 17)
        Me.SubfoldersCheck.TabIndex = 39
        Me.SubfoldersCheck.Text = "Select explicit permissions only "
        Me.SubfoldersCheck.UseVisualStyleBackColor = True
        '
        'SelectAllCheckBox
        '
        Me.SelectAllCheckBox.AutoSize = True
        Me.SelectAllCheckBox.Checked = True
        Me.SelectAllCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.SelectAllCheckBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.SelectAllCheckBox.Location = New System.Drawing.Point(16, 21)
        Me.SelectAllCheckBox.Name = "chkSelectAll"
        Me.SelectAllCheckBox.Size = New System.Drawing.Size(70, 17)
        Me.SelectAllCheckBox.TabIndex = 38
        Me.SelectAllCheckBox.Text = "Select All"
        Me.SelectAllCheckBox.UseVisualStyleBackColor = True
        '
        'ResultsList
        '
        Me.ResultsList.AllowColumnReorder = True
        Me.ResultsList.CheckBoxes = True
        Me.ResultsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ResultsNameColumn, Me.ResultsStatusColumn, Me.ResultsDetailColumn, Me.ResultsSizeColumn, Me.ResultsOwnerColumn})
        Me.ResultsList.FullRowSelect = True
        Me.ResultsList.HideSelection = False
        Me.ResultsList.Location = New System.Drawing.Point(16, 60)
        Me.ResultsList.MultiSelect = False
        Me.ResultsList.Name = "lstSelectAccounts"
        Me.ResultsList.ShowItemToolTips = True
        Me.ResultsList.Size = New System.Drawing.Size(638, 257)
        Me.ResultsList.TabIndex = 35
        Me.ResultsList.UseCompatibleStateImageBehavior = False
        Me.ResultsList.View = System.Windows.Forms.View.Details
        '
        'ResultsNameColumn
        '
        Me.ResultsNameColumn.Text = "AccountName"
        Me.ResultsNameColumn.Width = 132
        '
        'ResultsStatusColumn
        '
        Me.ResultsStatusColumn.Text = "AccessType"
        Me.ResultsStatusColumn.Width = 74
        '
        'ResultsDetailColumn
        '
        Me.ResultsDetailColumn.Text = "    Security"
        Me.ResultsDetailColumn.Width = 160
        '
        'ResultsSizeColumn
        '
        Me.ResultsSizeColumn.Text = "IsInherited"
        Me.ResultsSizeColumn.Width = 99
        '
        'ResultsOwnerColumn
        '
        Me.ResultsOwnerColumn.Text = "Apply To"
        Me.ResultsOwnerColumn.Width = 169
        '
        'StepFourPage
        '
        Me.StepFourPage.BackColor = System.Drawing.SystemColors.Control
        Me.StepFourPage.Controls.Add(Me.SaveButton)
        Me.StepFourPage.Controls.Add(Me.AdvancedCheck)
        Me.StepFourPage.Controls.Add(Me.OptionsPanel)
        Me.StepFourPage.Controls.Add(Me.StatusLabel)
        Me.StepFourPage.Controls.Add(Me.ContentPanel)
        Me.StepFourPage.Controls.Add(Me.HelpButton2)
        Me.StepFourPage.Controls.Add(Me.BrowseButton)
        Me.StepFourPage.Controls.Add(Me.CancelButton)
        Me.StepFourPage.Controls.Add(Me.BackButton2)
        Me.StepFourPage.Controls.Add(Me.ConfirmLabel)
        Me.StepFourPage.Controls.Add(Me.InheritPermissionsCheckBox)
        Me.StepFourPage.Controls.Add(Me.ReplaceExistingCheckBox)
        Me.StepFourPage.Controls.Add(Me.CopyAllRadio)
        Me.StepFourPage.Controls.Add(Me.CopySelectedRadio)
        Me.StepFourPage.Controls.Add(Me.SummaryLabel)
        Me.StepFourPage.Location = New System.Drawing.Point(4, 22)
        Me.StepFourPage.Name = "TabPage4"
        Me.StepFourPage.Size = New System.Drawing.Size(678, 330)
        Me.StepFourPage.TabIndex = 4
        Me.StepFourPage.Text = "4"
        '
        'SaveButton
        '
        Me.SaveButton.AutoSize = True
        Me.SaveButton.BackColor = System.Drawing.SystemColors.Control
        Me.SaveButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SaveButton.FlatAppearance.BorderSize = 0
        Me.SaveButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.SaveButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SaveButton.Image = CType(resources.GetObject("btnIncludeDescendantsInfo.Image"), System.Drawing.Image)
        Me.SaveButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.SaveButton.Location = New System.Drawing.Point(635, 106)
        Me.SaveButton.Name = "btnIncludeDescendantsInfo"
        Me.SaveButton.Size = New System.Drawing.Size(22, 22)
        Me.SaveButton.TabIndex = 176
        Me.SaveButton.UseVisualStyleBackColor = False
        '
        'AdvancedCheck
        '
        Me.AdvancedCheck.AutoSize = True
        Me.AdvancedCheck.Location = New System.Drawing.Point(106, 107)
        Me.AdvancedCheck.Name = "ChkIncludeDescendants"
        Me.AdvancedCheck.Size = New System.Drawing.Size(529, 17)
        Me.AdvancedCheck.TabIndex = 175
        Me.AdvancedCheck.Text = "Also apply the above to subfolders and files that do not have inheritance set (no" & _
            "n-inherited folders and files)"
        Me.AdvancedCheck.UseVisualStyleBackColor = True
        '
        'OptionsPanel
        '
        Me.OptionsPanel.Controls.Add(Me.AllUsersRadio)
        Me.OptionsPanel.Controls.Add(Me.LocalGroupRadio)
        Me.OptionsPanel.Controls.Add(Me.GroupPanel)
        Me.OptionsPanel.Controls.Add(Me.SelectAllButton2)
        Me.OptionsPanel.Location = New System.Drawing.Point(54, 225)
        Me.OptionsPanel.Name = "pnlAdvancedrule"
        Me.OptionsPanel.Size = New System.Drawing.Size(558, 97)
        Me.OptionsPanel.TabIndex = 174
        '
        'AllUsersRadio
        '
        Me.AllUsersRadio.AutoSize = True
        Me.AllUsersRadio.Enabled = False
        Me.AllUsersRadio.Location = New System.Drawing.Point(15, 2)
        Me.AllUsersRadio.Name = "rdoAllowInheritance"
        Me.AllUsersRadio.Size = New System.Drawing.Size(264, 17)
        Me.AllUsersRadio.TabIndex = 14
        Me.AllUsersRadio.TabStop = True
        Me.AllUsersRadio.Text = "Allow inherited permissions from this object's parent"
        Me.AllUsersRadio.UseVisualStyleBackColor = True
        '
        'LocalGroupRadio
        '
        Me.LocalGroupRadio.AutoSize = True
        Me.LocalGroupRadio.Enabled = False
        Me.LocalGroupRadio.Location = New System.Drawing.Point(15, 22)
        Me.LocalGroupRadio.Name = "rdoBlockInheritance"
        Me.LocalGroupRadio.Size = New System.Drawing.Size(266, 17)
        Me.LocalGroupRadio.TabIndex = 15
        Me.LocalGroupRadio.TabStop = True
        Me.LocalGroupRadio.Text = "Block inherited permissions from this object's parent"
        Me.LocalGroupRadio.UseVisualStyleBackColor = True
        '
        'GroupPanel
        '
        Me.GroupPanel.Controls.Add(Me.ResetButton)
        Me.GroupPanel.Controls.Add(Me.UserRadio)
        Me.GroupPanel.Controls.Add(Me.GlobalGroupRadio)
        Me.GroupPanel.Controls.Add(Me.ApplyButton)
        Me.GroupPanel.Location = New System.Drawing.Point(35, 42)
        Me.GroupPanel.Name = "pnlDenyInheritance"
        Me.GroupPanel.Size = New System.Drawing.Size(450, 51)
        Me.GroupPanel.TabIndex = 16
        '
        'ResetButton
        '
        Me.ResetButton.AutoSize = True
        Me.ResetButton.BackColor = System.Drawing.SystemColors.Control
        Me.ResetButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ResetButton.Enabled = False
        Me.ResetButton.FlatAppearance.BorderSize = 0
        Me.ResetButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ResetButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ResetButton.Image = CType(resources.GetObject("cmdRemoveinherit.Image"), System.Drawing.Image)
        Me.ResetButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ResetButton.Location = New System.Drawing.Point(187, 24)
        Me.ResetButton.Name = "cmdRemoveinherit"
        Me.ResetButton.Size = New System.Drawing.Size(22, 22)
        Me.ResetButton.TabIndex = 157
        Me.ResetButton.UseVisualStyleBackColor = False
        '
        'UserRadio
        '
        Me.UserRadio.AutoSize = True
        Me.UserRadio.Enabled = False
        Me.UserRadio.Location = New System.Drawing.Point(20, 26)
        Me.UserRadio.Name = "rdoRemoveInheritance"
        Me.UserRadio.Size = New System.Drawing.Size(165, 17)
        Me.UserRadio.TabIndex = 2
        Me.UserRadio.TabStop = True
        Me.UserRadio.Text = "Remove inherited permissions"
        Me.UserRadio.UseVisualStyleBackColor = True
        '
        'GlobalGroupRadio
        '
        Me.GlobalGroupRadio.AutoSize = True
        Me.GlobalGroupRadio.Enabled = False
        Me.GlobalGroupRadio.Location = New System.Drawing.Point(21, 4)
        Me.GlobalGroupRadio.Name = "rdoCopyInheritance"
        Me.GlobalGroupRadio.Size = New System.Drawing.Size(149, 17)
        Me.GlobalGroupRadio.TabIndex = 1
        Me.GlobalGroupRadio.TabStop = True
        Me.GlobalGroupRadio.Text = "Copy inherited permissions"
        Me.GlobalGroupRadio.UseVisualStyleBackColor = True
        '
        'ApplyButton
        '
        Me.ApplyButton.AutoSize = True
        Me.ApplyButton.BackColor = System.Drawing.SystemColors.Control
        Me.ApplyButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ApplyButton.Enabled = False
        Me.ApplyButton.FlatAppearance.BorderSize = 0
        Me.ApplyButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ApplyButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ApplyButton.Image = CType(resources.GetObject("cmdCopyinherit.Image"), System.Drawing.Image)
        Me.ApplyButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ApplyButton.Location = New System.Drawing.Point(173, 5)
        Me.ApplyButton.Name = "cmdCopyinherit"
        Me.ApplyButton.Size = New System.Drawing.Size(22, 22)
        Me.ApplyButton.TabIndex = 156
        Me.ApplyButton.UseVisualStyleBackColor = False
        '
        'SelectAllButton2
        '
        Me.SelectAllButton2.AutoSize = True
        Me.SelectAllButton2.BackColor = System.Drawing.SystemColors.Control
        Me.SelectAllButton2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SelectAllButton2.Enabled = False
        Me.SelectAllButton2.FlatAppearance.BorderSize = 0
        Me.SelectAllButton2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.SelectAllButton2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SelectAllButton2.Image = CType(resources.GetObject("cmdAllowinherit.Image"), System.Drawing.Image)
        Me.SelectAllButton2.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.SelectAllButton2.Location = New System.Drawing.Point(279, 1)
        Me.SelectAllButton2.Name = "cmdAllowinherit"
        Me.SelectAllButton2.Size = New System.Drawing.Size(22, 22)
        Me.SelectAllButton2.TabIndex = 167
        Me.SelectAllButton2.UseVisualStyleBackColor = False
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(69, 42)
        Me.StatusLabel.Name = "Label3"
        Me.StatusLabel.Size = New System.Drawing.Size(289, 13)
        Me.StatusLabel.TabIndex = 173
        Me.StatusLabel.Text = "  If the selected account already exists in the permissions list"
        '
        'ContentPanel
        '
        Me.ContentPanel.Controls.Add(Me.RemoveButton2)
        Me.ContentPanel.Controls.Add(Me.ClearButton)
        Me.ContentPanel.Controls.Add(Me.ShareRadio)
        Me.ContentPanel.Controls.Add(Me.FolderRadio)
        Me.ContentPanel.Location = New System.Drawing.Point(54, 58)
        Me.ContentPanel.Name = "PnlexistingAccountRule"
        Me.ContentPanel.Size = New System.Drawing.Size(603, 49)
        Me.ContentPanel.TabIndex = 172
        '
        'RemoveButton2
        '
        Me.RemoveButton2.AutoSize = True
        Me.RemoveButton2.BackColor = System.Drawing.SystemColors.Control
        Me.RemoveButton2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RemoveButton2.FlatAppearance.BorderSize = 0
        Me.RemoveButton2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.RemoveButton2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RemoveButton2.Image = CType(resources.GetObject("cmdAddpermission.Image"), System.Drawing.Image)
        Me.RemoveButton2.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.RemoveButton2.Location = New System.Drawing.Point(354, 4)
        Me.RemoveButton2.Name = "cmdAddpermission"
        Me.RemoveButton2.Size = New System.Drawing.Size(22, 22)
        Me.RemoveButton2.TabIndex = 155
        Me.RemoveButton2.UseVisualStyleBackColor = False
        '
        'ClearButton
        '
        Me.ClearButton.AutoSize = True
        Me.ClearButton.BackColor = System.Drawing.SystemColors.Control
        Me.ClearButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearButton.FlatAppearance.BorderSize = 0
        Me.ClearButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ClearButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ClearButton.Image = CType(resources.GetObject("cmdReplaceexistAcc.Image"), System.Drawing.Image)
        Me.ClearButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ClearButton.Location = New System.Drawing.Point(383, 24)
        Me.ClearButton.Name = "cmdReplaceexistAcc"
        Me.ClearButton.Size = New System.Drawing.Size(22, 22)
        Me.ClearButton.TabIndex = 154
        Me.ClearButton.UseVisualStyleBackColor = False
        '
        'ShareRadio
        '
        Me.ShareRadio.AutoSize = True
        Me.ShareRadio.Location = New System.Drawing.Point(33, 26)
        Me.ShareRadio.Name = "rdoReplace"
        Me.ShareRadio.Size = New System.Drawing.Size(347, 17)
        Me.ShareRadio.TabIndex = 2
        Me.ShareRadio.Text = "Replace the account's existing permissions with the new permissions"
        Me.ShareRadio.UseVisualStyleBackColor = True
        '
        'FolderRadio
        '
        Me.FolderRadio.AutoSize = True
        Me.FolderRadio.Checked = True
        Me.FolderRadio.Location = New System.Drawing.Point(33, 5)
        Me.FolderRadio.Name = "rdoAdd"
        Me.FolderRadio.Size = New System.Drawing.Size(316, 17)
        Me.FolderRadio.TabIndex = 1
        Me.FolderRadio.TabStop = True
        Me.FolderRadio.Text = "Add the new permissions to the account's existing permissions"
        Me.FolderRadio.UseVisualStyleBackColor = True
        '
        'HelpButton2
        '
        Me.HelpButton2.AutoSize = True
        Me.HelpButton2.BackColor = System.Drawing.SystemColors.Control
        Me.HelpButton2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.HelpButton2.FlatAppearance.BorderSize = 0
        Me.HelpButton2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.HelpButton2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.HelpButton2.Image = CType(resources.GetObject("cmdviewchildExplicit.Image"), System.Drawing.Image)
        Me.HelpButton2.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.HelpButton2.Location = New System.Drawing.Point(264, 174)
        Me.HelpButton2.Name = "cmdviewchildExplicit"
        Me.HelpButton2.Size = New System.Drawing.Size(22, 22)
        Me.HelpButton2.TabIndex = 171
        Me.HelpButton2.UseVisualStyleBackColor = False
        '
        'BrowseButton
        '
        Me.BrowseButton.Enabled = False
        Me.BrowseButton.Location = New System.Drawing.Point(54, 171)
        Me.BrowseButton.Name = "btnShowExistChildpermissions"
        Me.BrowseButton.Size = New System.Drawing.Size(204, 26)
        Me.BrowseButton.TabIndex = 170
        Me.BrowseButton.Text = "&Export child objects existing permissions"
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.AutoSize = True
        Me.CancelButton.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CancelButton.FlatAppearance.BorderSize = 0
        Me.CancelButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.CancelButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CancelButton.Image = CType(resources.GetObject("cmdremovechildexplicit.Image"), System.Drawing.Image)
        Me.CancelButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CancelButton.Location = New System.Drawing.Point(491, 148)
        Me.CancelButton.Name = "cmdremovechildexplicit"
        Me.CancelButton.Size = New System.Drawing.Size(22, 22)
        Me.CancelButton.TabIndex = 169
        Me.CancelButton.UseVisualStyleBackColor = False
        '
        'BackButton2
        '
        Me.BackButton2.AutoSize = True
        Me.BackButton2.BackColor = System.Drawing.SystemColors.Control
        Me.BackButton2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BackButton2.FlatAppearance.BorderSize = 0
        Me.BackButton2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.BackButton2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BackButton2.Image = CType(resources.GetObject("cmdReplaceAllAccinfo.Image"), System.Drawing.Image)
        Me.BackButton2.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BackButton2.Location = New System.Drawing.Point(491, 124)
        Me.BackButton2.Name = "cmdReplaceAllAccinfo"
        Me.BackButton2.Size = New System.Drawing.Size(22, 22)
        Me.BackButton2.TabIndex = 154
        Me.BackButton2.UseVisualStyleBackColor = False
        '
        'ConfirmLabel
        '
        Me.ConfirmLabel.AutoSize = True
        Me.ConfirmLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ConfirmLabel.Location = New System.Drawing.Point(31, 2)
        Me.ConfirmLabel.Name = "Label7"
        Me.ConfirmLabel.Size = New System.Drawing.Size(119, 15)
        Me.ConfirmLabel.TabIndex = 39
        Me.ConfirmLabel.Text = "Assignment Rule:"
        '
        'InheritPermissionsCheckBox
        '
        Me.InheritPermissionsCheckBox.AutoSize = True
        Me.InheritPermissionsCheckBox.Location = New System.Drawing.Point(54, 148)
        Me.InheritPermissionsCheckBox.Name = "chkReplaceChild"
        Me.InheritPermissionsCheckBox.Size = New System.Drawing.Size(430, 17)
        Me.InheritPermissionsCheckBox.TabIndex = 37
        Me.InheritPermissionsCheckBox.Text = "Replace all child object existing permissions with inheritable permission from th" & _
            "is object"
        Me.InheritPermissionsCheckBox.UseVisualStyleBackColor = True
        '
        'ReplaceExistingCheckBox
        '
        Me.ReplaceExistingCheckBox.AutoSize = True
        Me.ReplaceExistingCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReplaceExistingCheckBox.Location = New System.Drawing.Point(34, 203)
        Me.ReplaceExistingCheckBox.Name = "chkInheritanceRule"
        Me.ReplaceExistingCheckBox.Size = New System.Drawing.Size(136, 19)
        Me.ReplaceExistingCheckBox.TabIndex = 36
        Me.ReplaceExistingCheckBox.Text = "Inheritance Rule:"
        Me.ReplaceExistingCheckBox.UseVisualStyleBackColor = True
        '
        'CopyAllRadio
        '
        Me.CopyAllRadio.AutoSize = True
        Me.CopyAllRadio.Location = New System.Drawing.Point(54, 126)
        Me.CopyAllRadio.Name = "rdoRemove"
        Me.CopyAllRadio.Size = New System.Drawing.Size(430, 17)
        Me.CopyAllRadio.TabIndex = 34
        Me.CopyAllRadio.Text = "Remove all existing accounts and replace with the selected accounts and permission" & _
            "s"
        Me.CopyAllRadio.UseVisualStyleBackColor = True
        '
        'CopySelectedRadio
        '
        Me.CopySelectedRadio.AutoSize = True
        Me.CopySelectedRadio.Checked = True
        Me.CopySelectedRadio.Location = New System.Drawing.Point(54, 20)
        Me.CopySelectedRadio.Name = "rdoAddSelected"
        Me.CopySelectedRadio.Size = New System.Drawing.Size(307, 17)
        Me.CopySelectedRadio.TabIndex = 33
        Me.CopySelectedRadio.TabStop = True
        Me.CopySelectedRadio.Text = "Copy the selected permissions to the existing permissions list"
        Me.CopySelectedRadio.UseVisualStyleBackColor = True
        '
        'SummaryLabel
        '
        Me.SummaryLabel.AutoSize = True
        Me.SummaryLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SummaryLabel.Location = New System.Drawing.Point(34, -32)
        Me.SummaryLabel.Name = "Label6"
        Me.SummaryLabel.Size = New System.Drawing.Size(119, 15)
        Me.SummaryLabel.TabIndex = 32
        Me.SummaryLabel.Text = "Assignment Rule:"
        '
        'StepFivePage
        '
        Me.StepFivePage.BackColor = System.Drawing.SystemColors.Control
        Me.StepFivePage.Controls.Add(Me.NotesTextBox)
        Me.StepFivePage.Controls.Add(Me.CommentTextBox)
        Me.StepFivePage.Controls.Add(Me.HintLabel)
        Me.StepFivePage.Controls.Add(Me.WarningLabel)
        Me.StepFivePage.Location = New System.Drawing.Point(4, 22)
        Me.StepFivePage.Name = "TabPage5"
        Me.StepFivePage.Padding = New System.Windows.Forms.Padding(3)
        Me.StepFivePage.Size = New System.Drawing.Size(678, 330)
        Me.StepFivePage.TabIndex = 5
        Me.StepFivePage.Text = "5"
        '
        'NotesTextBox
        '
        Me.NotesTextBox.Location = New System.Drawing.Point(201, 109)
        Me.NotesTextBox.Name = "txtTempDesc"
        Me.NotesTextBox.Size = New System.Drawing.Size(365, 20)
        Me.NotesTextBox.TabIndex = 3
        '
        'CommentTextBox
        '
        Me.CommentTextBox.Location = New System.Drawing.Point(201, 64)
        Me.CommentTextBox.Name = "txtTempName"
        Me.CommentTextBox.Size = New System.Drawing.Size(264, 20)
        Me.CommentTextBox.TabIndex = 2
        '
        'HintLabel
        '
        Me.HintLabel.AutoSize = True
        Me.HintLabel.Location = New System.Drawing.Point(76, 109)
        Me.HintLabel.Name = "Label10"
        Me.HintLabel.Size = New System.Drawing.Size(110, 13)
        Me.HintLabel.TabIndex = 1
        Me.HintLabel.Text = "Template Description:"
        '
        'WarningLabel
        '
        Me.WarningLabel.AutoSize = True
        Me.WarningLabel.Location = New System.Drawing.Point(76, 64)
        Me.WarningLabel.Name = "Label5"
        Me.WarningLabel.Size = New System.Drawing.Size(85, 13)
        Me.WarningLabel.TabIndex = 0
        Me.WarningLabel.Text = "Template Name:"
        '
        'ConfirmPage
        '
        Me.ConfirmPage.Controls.Add(Me.DescriptionBox)
        Me.ConfirmPage.Controls.Add(Me.TitleLabel)
        Me.ConfirmPage.Location = New System.Drawing.Point(4, 22)
        Me.ConfirmPage.Name = "TabPage6"
        Me.ConfirmPage.Padding = New System.Windows.Forms.Padding(3)
        Me.ConfirmPage.Size = New System.Drawing.Size(678, 330)
        Me.ConfirmPage.TabIndex = 6
        Me.ConfirmPage.Text = "6"
        Me.ConfirmPage.UseVisualStyleBackColor = True
        '
        'DescriptionBox
        '
        Me.DescriptionBox.BackColor = System.Drawing.SystemColors.Window
        Me.DescriptionBox.Location = New System.Drawing.Point(11, 23)
        Me.DescriptionBox.Name = "SummaryRichTextBox"
        Me.DescriptionBox.ReadOnly = True
        Me.DescriptionBox.Size = New System.Drawing.Size(660, 298)
        Me.DescriptionBox.TabIndex = 165
        Me.DescriptionBox.Text = ""
        '
        'TitleLabel
        '
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleLabel.Location = New System.Drawing.Point(8, 3)
        Me.TitleLabel.Name = "Label11"
        Me.TitleLabel.Size = New System.Drawing.Size(118, 13)
        Me.TitleLabel.TabIndex = 2
        Me.TitleLabel.Text = "Selection Summary:"
        '
        'BackButton
        '
        Me.BackButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BackButton.Location = New System.Drawing.Point(584, 420)
        Me.BackButton.Name = "btnCancel"
        Me.BackButton.Size = New System.Drawing.Size(75, 23)
        Me.BackButton.TabIndex = 12
        Me.BackButton.Text = "&Cancel"
        Me.BackButton.UseVisualStyleBackColor = True
        '
        'FinishButton
        '
        Me.FinishButton.Location = New System.Drawing.Point(503, 420)
        Me.FinishButton.Name = "btnNext"
        Me.FinishButton.Size = New System.Drawing.Size(75, 23)
        Me.FinishButton.TabIndex = 11
        Me.FinishButton.Text = "&Next"
        Me.FinishButton.UseVisualStyleBackColor = True
        '
        'HelpButton
        '
        Me.HelpButton.Enabled = False
        Me.HelpButton.Location = New System.Drawing.Point(422, 420)
        Me.HelpButton.Name = "btnBack"
        Me.HelpButton.Size = New System.Drawing.Size(75, 23)
        Me.HelpButton.TabIndex = 13
        Me.HelpButton.Text = "&Back"
        Me.HelpButton.UseVisualStyleBackColor = True
        '
        'ResultTabs
        '
        Me.ResultTabs.Controls.Add(Me.ProgressPage)
        Me.ResultTabs.Controls.Add(Me.SummaryPage)
        Me.ResultTabs.Location = New System.Drawing.Point(-8, -24)
        Me.ResultTabs.Name = "TabControl2"
        Me.ResultTabs.SelectedIndex = 0
        Me.ResultTabs.Size = New System.Drawing.Size(690, 99)
        Me.ResultTabs.TabIndex = 16
        '
        'ProgressPage
        '
        Me.ProgressPage.Controls.Add(Me.lblDescription)
        Me.ProgressPage.Controls.Add(Me.lblStep)
        Me.ProgressPage.Controls.Add(Me.ButtonPanel)
        Me.ProgressPage.Location = New System.Drawing.Point(4, 22)
        Me.ProgressPage.Name = "TabPage7"
        Me.ProgressPage.Padding = New System.Windows.Forms.Padding(3)
        Me.ProgressPage.Size = New System.Drawing.Size(682, 73)
        Me.ProgressPage.TabIndex = 0
        Me.ProgressPage.Text = "TabPage7"
        Me.ProgressPage.UseVisualStyleBackColor = True
        '
        'lblDescription
        '
        Me.lblDescription.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.lblDescription.Location = New System.Drawing.Point(31, 27)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(610, 31)
        Me.lblDescription.TabIndex = 17
        Me.lblDescription.Text = "Enter the full path of a shared folder/file. Click Add From to load the list of sh" & _
            "ares, Import to import a list of UNC folder paths from a text file."
        '
        'lblStep
        '
        Me.lblStep.AutoSize = True
        Me.lblStep.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblStep.Location = New System.Drawing.Point(6, 5)
        Me.lblStep.Name = "lblStep"
        Me.lblStep.Size = New System.Drawing.Size(250, 13)
        Me.lblStep.TabIndex = 16
        Me.lblStep.Text = "Step 1 of 6: Select source shared folder/file"
        '
        'ButtonPanel
        '
        Me.ButtonPanel.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonPanel.Location = New System.Drawing.Point(0, -22)
        Me.ButtonPanel.Name = "Panel1"
        Me.ButtonPanel.Size = New System.Drawing.Size(559, 24)
        Me.ButtonPanel.TabIndex = 0
        '
        'SummaryPage
        '
        Me.SummaryPage.Location = New System.Drawing.Point(4, 22)
        Me.SummaryPage.Name = "TabPage8"
        Me.SummaryPage.Padding = New System.Windows.Forms.Padding(3)
        Me.SummaryPage.Size = New System.Drawing.Size(682, 73)
        Me.SummaryPage.TabIndex = 1
        Me.SummaryPage.Text = "TabPage8"
        Me.SummaryPage.UseVisualStyleBackColor = True
        '
        'MessageToolTip
        '
        '
        'InfoToolTip
        '
        '
        'ErrorToolTip
        '
        '
        'WarningToolTip
        '
        '
        'FrmCopyPermissionsWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnablePreventFocusChange
        Me.ClientSize = New System.Drawing.Size(676, 449)
        Me.Controls.Add(Me.ResultTabs)
        Me.Controls.Add(Me.HelpButton)
        Me.Controls.Add(Me.MainTabs)
        Me.Controls.Add(Me.BackButton)
        Me.Controls.Add(Me.FinishButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmCopyPermissionsWizard"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Copy Permissions Wizard"
        Me.MainTabs.ResumeLayout(False)
        Me.StepOnePage.ResumeLayout(False)
        Me.StepOnePage.PerformLayout()
        Me.StepTwoPage.ResumeLayout(False)
        Me.StepTwoPage.PerformLayout()
        Me.StepThreePage.ResumeLayout(False)
        Me.StepThreePage.PerformLayout()
        Me.StepFourPage.ResumeLayout(False)
        Me.StepFourPage.PerformLayout()
        Me.OptionsPanel.ResumeLayout(False)
        Me.OptionsPanel.PerformLayout()
        Me.GroupPanel.ResumeLayout(False)
        Me.GroupPanel.PerformLayout()
        Me.ContentPanel.ResumeLayout(False)
        Me.ContentPanel.PerformLayout()
        Me.StepFivePage.ResumeLayout(False)
        Me.StepFivePage.PerformLayout()
        Me.ConfirmPage.ResumeLayout(False)
        Me.ConfirmPage.PerformLayout()
        Me.ResultTabs.ResumeLayout(False)
        Me.ProgressPage.ResumeLayout(False)
        Me.ProgressPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
