Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmApplyCAP
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmApplyCAP))
        Me.PrimaryToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.SecondaryToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.TertiaryToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.StepTabs = New System.Windows.Forms.TabControl
        Me.StepOnePage = New System.Windows.Forms.TabPage
        Me.OptionCheckBox = New System.Windows.Forms.CheckBox
        Me.ExportButton = New System.Windows.Forms.Button
        Me.HelpButton = New System.Windows.Forms.Button
        Me.OptionsButton = New System.Windows.Forms.Button
        Me.EnableCheckBox = New System.Windows.Forms.CheckBox
        Me.StepOneButton = New System.Windows.Forms.Button
        Me.StepOneLabel = New System.Windows.Forms.Label
        Me.StepTwoButton = New System.Windows.Forms.Button
        Me.StepTwoLabel = New System.Windows.Forms.Label
        Me.PageNameTextBox = New System.Windows.Forms.TextBox
        Me.SelectionComboBox = New System.Windows.Forms.ComboBox
        Me.StepThreeButton = New System.Windows.Forms.Button
        Me.ItemListView = New System.Windows.Forms.ListView
        Me.ItemColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.DetailColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.StepFourButton = New System.Windows.Forms.Button
        Me.StepTwoPage = New System.Windows.Forms.TabPage
        Me.ReloadButton = New System.Windows.Forms.Button
        Me.ExtraTextBox = New System.Windows.Forms.TextBox
        Me.NotesTextBox = New System.Windows.Forms.TextBox
        Me.SubtitleLabel = New System.Windows.Forms.Label
        Me.InfoLabel = New System.Windows.Forms.Label
        Me.ResultListView = New System.Windows.Forms.ListView
        Me.NameColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.SizeColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.DateColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.CountLabel = New System.Windows.Forms.Label
        Me.TreeView = New System.Windows.Forms.TreeView
        Me.SeparatorLabel = New System.Windows.Forms.Label
        Me.HelpLinkLabel = New System.Windows.Forms.LinkLabel
        Me.NoteLabel = New System.Windows.Forms.Label
        Me.TypeComboBox = New System.Windows.Forms.ComboBox
        Me.CaptionLabel = New System.Windows.Forms.Label
        Me.ShapeFrame = New Microsoft.VisualBasic.PowerPacks.ShapeContainer
        Me.DividerLine = New Microsoft.VisualBasic.PowerPacks.LineShape
        Me.BorderRectangle = New Microsoft.VisualBasic.PowerPacks.RectangleShape
        Me.StepThreePage = New System.Windows.Forms.TabPage
        Me.PathTextBox = New System.Windows.Forms.TextBox
        Me.NameTextBox = New System.Windows.Forms.TextBox
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.TitleLabel = New System.Windows.Forms.Label
        Me.StepFivePage = New System.Windows.Forms.TabPage
        Me.DescriptionRichTextBox = New System.Windows.Forms.RichTextBox
        Me.StatusLabel = New System.Windows.Forms.Label
        Me.CancelButton = New System.Windows.Forms.Button
        Me.BackButton = New System.Windows.Forms.Button
        Me.NextButton = New System.Windows.Forms.Button
        Me.MainTabControl = New System.Windows.Forms.TabControl
        Me.StepFourPage = New System.Windows.Forms.TabPage
        Me.lblDescrip = New System.Windows.Forms.Label
        Me.lblStep = New System.Windows.Forms.Label
        Me.CloseButton = New System.Windows.Forms.Button
        Me.RefreshButton = New System.Windows.Forms.Button
        Me.StepTabs.SuspendLayout()
        Me.StepOnePage.SuspendLayout()
        Me.StepTwoPage.SuspendLayout()
        Me.StepThreePage.SuspendLayout()
        Me.StepFivePage.SuspendLayout()
        Me.MainTabControl.SuspendLayout()
        Me.StepFourPage.SuspendLayout()
        Me.SuspendLayout()
        'StepTabs
        Me.StepTabs.Controls.Add(Me.StepOnePage)
        Me.StepTabs.Controls.Add(Me.StepTwoPage)
        Me.StepTabs.Controls.Add(Me.StepThreePage)
        Me.StepTabs.Controls.Add(Me.StepFivePage)
        Me.StepTabs.Location = New System.Drawing.Point(-3, 55)
        Me.StepTabs.Name = "TabControl1"
        Me.StepTabs.SelectedIndex = 0
        Me.StepTabs.Size = New System.Drawing.Size(694, 349)
        Me.StepTabs.TabIndex = 0
        'StepOnePage
        Me.StepOnePage.BackColor = System.Drawing.SystemColors.Window
        Me.StepOnePage.Controls.Add(Me.OptionCheckBox)
        Me.StepOnePage.Controls.Add(Me.ExportButton)
        Me.StepOnePage.Controls.Add(Me.HelpButton)
        Me.StepOnePage.Controls.Add(Me.OptionsButton)
        Me.StepOnePage.Controls.Add(Me.EnableCheckBox)
        Me.StepOnePage.Controls.Add(Me.StepOneButton)
        Me.StepOnePage.Controls.Add(Me.StepOneLabel)
        Me.StepOnePage.Controls.Add(Me.StepTwoButton)
        Me.StepOnePage.Controls.Add(Me.StepTwoLabel)
        Me.StepOnePage.Controls.Add(Me.PageNameTextBox)
        Me.StepOnePage.Controls.Add(Me.SelectionComboBox)
        Me.StepOnePage.Controls.Add(Me.StepThreeButton)
        Me.StepOnePage.Controls.Add(Me.ItemListView)
        Me.StepOnePage.Controls.Add(Me.StepFourButton)
        Me.StepOnePage.Location = New System.Drawing.Point(4, 22)
        Me.StepOnePage.Name = "TabPage1"
        Me.StepOnePage.Padding = New System.Windows.Forms.Padding(3)
        Me.StepOnePage.Size = New System.Drawing.Size(686, 323)
        Me.StepOnePage.TabIndex = 0
        Me.StepOnePage.Text = "1"
        'OptionCheckBox
        Me.OptionCheckBox.AutoSize = True
        Me.OptionCheckBox.Location = New System.Drawing.Point(11, 291)
        Me.OptionCheckBox.Name = "chkFiles"
        Me.OptionCheckBox.Size = New System.Drawing.Size(184, 17)
        Me.OptionCheckBox.TabIndex = 175
        Me.OptionCheckBox.Text = "Include files present inside folders"
        Me.OptionCheckBox.UseVisualStyleBackColor = True
        'ExportButton
        Me.ExportButton.AutoSize = True
        Me.ExportButton.BackColor = System.Drawing.SystemColors.Control
        Me.ExportButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ExportButton.FlatAppearance.BorderSize = 0
        Me.ExportButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ExportButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ExportButton.Image = CType(resources.GetObject("btnimportinfo.Image"), System.Drawing.Image)
        Me.ExportButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ExportButton.Location = New System.Drawing.Point(647, 113)
        Me.ExportButton.Name = "btnimportinfo"
        Me.ExportButton.Size = New System.Drawing.Size(22, 22)
        Me.ExportButton.TabIndex = 174
        Me.ExportButton.UseVisualStyleBackColor = False
        'HelpButton
        Me.HelpButton.AutoSize = True
        Me.HelpButton.BackColor = System.Drawing.SystemColors.Control
        Me.HelpButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.HelpButton.FlatAppearance.BorderSize = 0
        Me.HelpButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.HelpButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.HelpButton.Image = CType(resources.GetObject("cmdShareProfileInfo.Image"), System.Drawing.Image)
        Me.HelpButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.HelpButton.Location = New System.Drawing.Point(353, 36)
        Me.HelpButton.Name = "cmdShareProfileInfo"
        Me.HelpButton.Size = New System.Drawing.Size(22, 22)
        Me.HelpButton.TabIndex = 173
        Me.HelpButton.UseVisualStyleBackColor = False
        'OptionsButton
        Me.OptionsButton.AutoSize = True
        Me.OptionsButton.BackColor = System.Drawing.SystemColors.Control
        Me.OptionsButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OptionsButton.FlatAppearance.BorderSize = 0
        Me.OptionsButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.OptionsButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.OptionsButton.Image = CType(resources.GetObject("btnAddSourcefolderinfo.Image"), System.Drawing.Image)
        Me.OptionsButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.OptionsButton.Location = New System.Drawing.Point(561, 10)
        Me.OptionsButton.Name = "btnAddSourcefolderinfo"
        Me.OptionsButton.Size = New System.Drawing.Size(22, 22)
        Me.OptionsButton.TabIndex = 43
        Me.OptionsButton.UseVisualStyleBackColor = False
        'EnableCheckBox
        Me.EnableCheckBox.AutoSize = True
        Me.EnableCheckBox.Location = New System.Drawing.Point(11, 266)
        Me.EnableCheckBox.Name = "ChkApplyToSubFolders"
        Me.EnableCheckBox.Size = New System.Drawing.Size(149, 17)
        Me.EnableCheckBox.TabIndex = 42
        Me.EnableCheckBox.Text = "Apply to all the sub-folders"
        Me.EnableCheckBox.UseVisualStyleBackColor = True
        'StepOneButton
        Me.StepOneButton.Location = New System.Drawing.Point(567, 112)
        Me.StepOneButton.Name = "btnImport"
        Me.StepOneButton.Size = New System.Drawing.Size(75, 23)
        Me.StepOneButton.TabIndex = 40
        Me.StepOneButton.Text = "&Import"
        Me.StepOneButton.UseVisualStyleBackColor = True
        'StepOneLabel
        Me.StepOneLabel.AutoSize = True
        Me.StepOneLabel.Location = New System.Drawing.Point(15, 39)
        Me.StepOneLabel.Name = "Label8"
        Me.StepOneLabel.Size = New System.Drawing.Size(111, 13)
        Me.StepOneLabel.TabIndex = 38
        Me.StepOneLabel.Text = "Scan Profiles(Shares):"
        'StepTwoButton
        Me.StepTwoButton.Location = New System.Drawing.Point(567, 72)
        Me.StepTwoButton.Name = "btnAddFrom"
        Me.StepTwoButton.Size = New System.Drawing.Size(75, 23)
        Me.StepTwoButton.TabIndex = 39
        Me.StepTwoButton.Text = "&Add From"
        Me.StepTwoButton.UseVisualStyleBackColor = True
        'StepTwoLabel
        Me.StepTwoLabel.AutoSize = True
        Me.StepTwoLabel.Location = New System.Drawing.Point(8, 13)
        Me.StepTwoLabel.Name = "lblFolderName"
        Me.StepTwoLabel.Size = New System.Drawing.Size(123, 13)
        Me.StepTwoLabel.TabIndex = 30
        Me.StepTwoLabel.Text = "Share/Folder UNC Path:"
        'PageNameTextBox
        Me.PageNameTextBox.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.PageNameTextBox.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystem
        Me.PageNameTextBox.Location = New System.Drawing.Point(132, 10)
        Me.PageNameTextBox.Name = "txtFolderPath"
        Me.PageNameTextBox.Size = New System.Drawing.Size(348, 20)
        Me.PageNameTextBox.TabIndex = 31
        'SelectionComboBox
        Me.SelectionComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SelectionComboBox.FormattingEnabled = True
        Me.SelectionComboBox.Location = New System.Drawing.Point(132, 36)
        Me.SelectionComboBox.Name = "cmbScanProfile"
        Me.SelectionComboBox.Size = New System.Drawing.Size(215, 21)
        Me.SelectionComboBox.TabIndex = 41
        'StepThreeButton
        Me.StepThreeButton.Enabled = False
        Me.StepThreeButton.Location = New System.Drawing.Point(485, 8)
        Me.StepThreeButton.Name = "btnAdd"
        Me.StepThreeButton.Size = New System.Drawing.Size(75, 23)
        Me.StepThreeButton.TabIndex = 32
        Me.StepThreeButton.Text = "Ad&d"
        Me.StepThreeButton.UseVisualStyleBackColor = True
        'ItemListView
        Me.ItemListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ItemColumnHeader, Me.DetailColumnHeader})
        Me.ItemListView.FullRowSelect = True
        Me.ItemListView.HideSelection = False
        Me.ItemListView.Location = New System.Drawing.Point(11, 72)
        Me.ItemListView.Name = "lstFolderPath"
        Me.ItemListView.Size = New System.Drawing.Size(550, 185)
        Me.ItemListView.TabIndex = 33
        Me.ItemListView.UseCompatibleStateImageBehavior = False
        Me.ItemListView.View = System.Windows.Forms.View.Details
        'ItemColumnHeader
        Me.ItemColumnHeader.Text = "Folder Path"
        Me.ItemColumnHeader.Width = 227
        'DetailColumnHeader
        Me.DetailColumnHeader.Text = "Domain Name"
        Me.DetailColumnHeader.Width = 356
        'StepFourButton
        Me.StepFourButton.Enabled = False
        Me.StepFourButton.Location = New System.Drawing.Point(567, 150)
        Me.StepFourButton.Name = "btnRemove"
        Me.StepFourButton.Size = New System.Drawing.Size(75, 25)
        Me.StepFourButton.TabIndex = 36
        Me.StepFourButton.Text = "Re&move"
        Me.StepFourButton.UseVisualStyleBackColor = True
        'StepTwoPage
        Me.StepTwoPage.BackColor = System.Drawing.SystemColors.Window
        Me.StepTwoPage.Controls.Add(Me.ReloadButton)
        Me.StepTwoPage.Controls.Add(Me.ExtraTextBox)
        Me.StepTwoPage.Controls.Add(Me.NotesTextBox)
        Me.StepTwoPage.Controls.Add(Me.SubtitleLabel)
        Me.StepTwoPage.Controls.Add(Me.InfoLabel)
        Me.StepTwoPage.Controls.Add(Me.ResultListView)
        Me.StepTwoPage.Controls.Add(Me.CountLabel)
        Me.StepTwoPage.Controls.Add(Me.TreeView)
        Me.StepTwoPage.Controls.Add(Me.SeparatorLabel)
        Me.StepTwoPage.Controls.Add(Me.HelpLinkLabel)
        Me.StepTwoPage.Controls.Add(Me.NoteLabel)
        Me.StepTwoPage.Controls.Add(Me.TypeComboBox)
        Me.StepTwoPage.Controls.Add(Me.CaptionLabel)
        Me.StepTwoPage.Controls.Add(Me.ShapeFrame)
        Me.StepTwoPage.Location = New System.Drawing.Point(4, 22)
        Me.StepTwoPage.Name = "TabPage2"
        Me.StepTwoPage.Padding = New System.Windows.Forms.Padding(3)
        Me.StepTwoPage.Size = New System.Drawing.Size(686, 323)
        Me.StepTwoPage.TabIndex = 1
        Me.StepTwoPage.Text = "2"
        'ReloadButton
        Me.ReloadButton.AutoSize = True
        Me.ReloadButton.BackColor = System.Drawing.SystemColors.Control
        Me.ReloadButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ReloadButton.FlatAppearance.BorderSize = 0
        Me.ReloadButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ReloadButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ReloadButton.Image = CType(resources.GetObject("btnChangeInfo.Image"), System.Drawing.Image)
        Me.ReloadButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ReloadButton.Location = New System.Drawing.Point(492, 5)
        Me.ReloadButton.Name = "btnChangeInfo"
        Me.ReloadButton.Size = New System.Drawing.Size(22, 22)
        Me.ReloadButton.TabIndex = 159
        Me.ReloadButton.UseVisualStyleBackColor = False
        'ExtraTextBox
        Me.ExtraTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.ExtraTextBox.Location = New System.Drawing.Point(297, 125)
        Me.ExtraTextBox.Multiline = True
        Me.ExtraTextBox.Name = "txtDescription"
        Me.ExtraTextBox.ReadOnly = True
        Me.ExtraTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.ExtraTextBox.Size = New System.Drawing.Size(361, 36)
        Me.ExtraTextBox.TabIndex = 55
        'NotesTextBox
        Me.NotesTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.NotesTextBox.Location = New System.Drawing.Point(297, 66)
        Me.NotesTextBox.Multiline = True
        Me.NotesTextBox.Name = "txtAppliesTo"
        Me.NotesTextBox.ReadOnly = True
        Me.NotesTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.NotesTextBox.Size = New System.Drawing.Size(361, 40)
        Me.NotesTextBox.TabIndex = 54
        'SubtitleLabel
        Me.SubtitleLabel.AutoSize = True
        Me.SubtitleLabel.Location = New System.Drawing.Point(281, 164)
        Me.SubtitleLabel.Name = "lblPermissionEntries"
        Me.SubtitleLabel.Size = New System.Drawing.Size(94, 13)
        Me.SubtitleLabel.TabIndex = 51
        Me.SubtitleLabel.Text = "Permission entries:"
        'InfoLabel
        Me.InfoLabel.AutoSize = True
        Me.InfoLabel.Location = New System.Drawing.Point(281, 47)
        Me.InfoLabel.Name = "lblApplyTo"
        Me.InfoLabel.Size = New System.Drawing.Size(56, 13)
        Me.InfoLabel.TabIndex = 47
        Me.InfoLabel.Text = "Applies to:"
        'ResultListView
        Me.ResultListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.NameColumnHeader, Me.SizeColumnHeader, Me.DateColumnHeader})
        Me.ResultListView.Location = New System.Drawing.Point(297, 182)
        Me.ResultListView.Name = "lstCAP"
        Me.ResultListView.Size = New System.Drawing.Size(361, 116)
        Me.ResultListView.TabIndex = 46
        Me.ResultListView.UseCompatibleStateImageBehavior = False
        Me.ResultListView.View = System.Windows.Forms.View.Details
        'NameColumnHeader
        Me.NameColumnHeader.Text = "Type"
        Me.NameColumnHeader.Width = 59
        'SizeColumnHeader
        Me.SizeColumnHeader.Text = "Principal"
        Me.SizeColumnHeader.Width = 158
        'DateColumnHeader
        Me.DateColumnHeader.Text = "Access"
        Me.DateColumnHeader.Width = 250
        'CountLabel
        Me.CountLabel.AutoSize = True
        Me.CountLabel.Location = New System.Drawing.Point(281, 109)
        Me.CountLabel.Name = "lblDescription"
        Me.CountLabel.Size = New System.Drawing.Size(63, 13)
        Me.CountLabel.TabIndex = 48
        Me.CountLabel.Text = "Description:"
        'TreeView
        Me.TreeView.FullRowSelect = True
        Me.TreeView.HideSelection = False
        Me.TreeView.Location = New System.Drawing.Point(35, 67)
        Me.TreeView.Name = "tvwRules"
        Me.TreeView.Size = New System.Drawing.Size(228, 231)
        Me.TreeView.TabIndex = 45
        'SeparatorLabel
        Me.SeparatorLabel.AutoSize = True
        Me.SeparatorLabel.Location = New System.Drawing.Point(32, 47)
        Me.SeparatorLabel.Name = "Label2"
        Me.SeparatorLabel.Size = New System.Drawing.Size(205, 13)
        Me.SeparatorLabel.TabIndex = 44
        Me.SeparatorLabel.Text = "The following Central Access Rules apply:"
        'HelpLinkLabel
        Me.HelpLinkLabel.AutoSize = True
        Me.HelpLinkLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.HelpLinkLabel.Location = New System.Drawing.Point(444, 8)
        Me.HelpLinkLabel.Name = "lblChange"
        Me.HelpLinkLabel.Size = New System.Drawing.Size(44, 13)
        Me.HelpLinkLabel.TabIndex = 9
        Me.HelpLinkLabel.TabStop = True
        Me.HelpLinkLabel.Text = "Change"
        'NoteLabel
        Me.NoteLabel.AutoSize = True
        Me.NoteLabel.Location = New System.Drawing.Point(104, 159)
        Me.NoteLabel.Name = "Label3"
        Me.NoteLabel.Size = New System.Drawing.Size(0, 13)
        Me.NoteLabel.TabIndex = 8
        'TypeComboBox
        Me.TypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TypeComboBox.Enabled = False
        Me.TypeComboBox.FormattingEnabled = True
        Me.TypeComboBox.Items.AddRange(New Object() {"No Central Access Policy"})
        Me.TypeComboBox.Location = New System.Drawing.Point(139, 5)
        Me.TypeComboBox.Name = "cboCAP"
        Me.TypeComboBox.Size = New System.Drawing.Size(299, 21)
        Me.TypeComboBox.TabIndex = 1
        'CaptionLabel
        Me.CaptionLabel.AutoSize = True
        Me.CaptionLabel.Location = New System.Drawing.Point(21, 8)
        Me.CaptionLabel.Name = "lblCAP"
        Me.CaptionLabel.Size = New System.Drawing.Size(112, 13)
        Me.CaptionLabel.TabIndex = 0
        Me.CaptionLabel.Text = "Central Access Policy:"
        'ShapeFrame
        Me.ShapeFrame.Location = New System.Drawing.Point(3, 3)
        Me.ShapeFrame.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeFrame.Name = "ShapeContainer2"
        Me.ShapeFrame.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.DividerLine, Me.BorderRectangle})
        Me.ShapeFrame.Size = New System.Drawing.Size(680, 317)
        Me.ShapeFrame.TabIndex = 14
        Me.ShapeFrame.TabStop = False
        'DividerLine
        Me.DividerLine.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.DividerLine.Name = "LineShape1"
        Me.DividerLine.X1 = 270
        Me.DividerLine.X2 = 270
        Me.DividerLine.Y1 = 32
        Me.DividerLine.Y2 = 309
        'BorderRectangle
        Me.BorderRectangle.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.BorderRectangle.Location = New System.Drawing.Point(21, 31)
        Me.BorderRectangle.Name = "RectangleShape1"
        Me.BorderRectangle.Size = New System.Drawing.Size(644, 279)
        'StepThreePage
        Me.StepThreePage.BackColor = System.Drawing.SystemColors.Window
        Me.StepThreePage.Controls.Add(Me.PathTextBox)
        Me.StepThreePage.Controls.Add(Me.NameTextBox)
        Me.StepThreePage.Controls.Add(Me.DescriptionLabel)
        Me.StepThreePage.Controls.Add(Me.TitleLabel)
        Me.StepThreePage.Location = New System.Drawing.Point(4, 22)
        Me.StepThreePage.Name = "TabPage3"
        Me.StepThreePage.Padding = New System.Windows.Forms.Padding(3)
        Me.StepThreePage.Size = New System.Drawing.Size(686, 323)
        Me.StepThreePage.TabIndex = 2
        Me.StepThreePage.Text = "3"
        'PathTextBox
        Me.PathTextBox.Location = New System.Drawing.Point(134, 70)
        Me.PathTextBox.Name = "txtReportDecription"
        Me.PathTextBox.Size = New System.Drawing.Size(371, 20)
        Me.PathTextBox.TabIndex = 7
        'NameTextBox
        Me.NameTextBox.Location = New System.Drawing.Point(134, 31)
        Me.NameTextBox.Name = "txtReportName"
        Me.NameTextBox.Size = New System.Drawing.Size(241, 20)
        Me.NameTextBox.TabIndex = 6
        'DescriptionLabel
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.Location = New System.Drawing.Point(22, 73)
        Me.DescriptionLabel.Name = "Label10"
        Me.DescriptionLabel.Size = New System.Drawing.Size(110, 13)
        Me.DescriptionLabel.TabIndex = 5
        Me.DescriptionLabel.Text = "Template Description:"
        Me.DescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'TitleLabel
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.Location = New System.Drawing.Point(22, 34)
        Me.TitleLabel.Name = "Label11"
        Me.TitleLabel.Size = New System.Drawing.Size(85, 13)
        Me.TitleLabel.TabIndex = 4
        Me.TitleLabel.Text = "Template Name:"
        Me.TitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'StepFivePage
        Me.StepFivePage.BackColor = System.Drawing.SystemColors.Window
        Me.StepFivePage.Controls.Add(Me.DescriptionRichTextBox)
        Me.StepFivePage.Controls.Add(Me.StatusLabel)
        Me.StepFivePage.Location = New System.Drawing.Point(4, 22)
        Me.StepFivePage.Name = "TabPage6"
        Me.StepFivePage.Padding = New System.Windows.Forms.Padding(3)
        Me.StepFivePage.Size = New System.Drawing.Size(686, 323)
        Me.StepFivePage.TabIndex = 3
        Me.StepFivePage.Text = "4"
        'DescriptionRichTextBox
        Me.DescriptionRichTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.DescriptionRichTextBox.Location = New System.Drawing.Point(10, 21)
        Me.DescriptionRichTextBox.Name = "SummaryRichTextBox"
        Me.DescriptionRichTextBox.ReadOnly = True
        Me.DescriptionRichTextBox.Size = New System.Drawing.Size(665, 298)
        Me.DescriptionRichTextBox.TabIndex = 167
        Me.DescriptionRichTextBox.Text = ""
        'StatusLabel
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabel.Location = New System.Drawing.Point(8, 6)
        Me.StatusLabel.Name = "Label1"
        Me.StatusLabel.Size = New System.Drawing.Size(118, 13)
        Me.StatusLabel.TabIndex = 166
        Me.StatusLabel.Text = "Selection Summary:"
        'CancelButton
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(568, 418)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 36
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        'BackButton
        Me.BackButton.Enabled = False
        Me.BackButton.Location = New System.Drawing.Point(406, 418)
        Me.BackButton.Name = "btnBack"
        Me.BackButton.Size = New System.Drawing.Size(75, 23)
        Me.BackButton.TabIndex = 42
        Me.BackButton.Text = "&Back"
        Me.BackButton.UseVisualStyleBackColor = True
        'NextButton
        Me.NextButton.Location = New System.Drawing.Point(487, 418)
        Me.NextButton.Name = "btnNext"
        Me.NextButton.Size = New System.Drawing.Size(75, 23)
        Me.NextButton.TabIndex = 42
        Me.NextButton.Text = "&Next"
        Me.NextButton.UseVisualStyleBackColor = True
        'MainTabControl
        Me.MainTabControl.Controls.Add(Me.StepFourPage)
        Me.MainTabControl.Location = New System.Drawing.Point(-3, -22)
        Me.MainTabControl.Name = "TabControl2"
        Me.MainTabControl.SelectedIndex = 0
        Me.MainTabControl.Size = New System.Drawing.Size(694, 98)
        Me.MainTabControl.TabIndex = 43
        'StepFourPage
        Me.StepFourPage.Controls.Add(Me.lblDescrip)
        Me.StepFourPage.Controls.Add(Me.lblStep)
        Me.StepFourPage.Location = New System.Drawing.Point(4, 22)
        Me.StepFourPage.Name = "TabPage4"
        Me.StepFourPage.Padding = New System.Windows.Forms.Padding(3)
        Me.StepFourPage.Size = New System.Drawing.Size(686, 72)
        Me.StepFourPage.TabIndex = 0
        Me.StepFourPage.UseVisualStyleBackColor = True
        'lblDescrip
        Me.lblDescrip.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.lblDescrip.Location = New System.Drawing.Point(30, 21)
        Me.lblDescrip.Name = "lblDescrip"
        Me.lblDescrip.Size = New System.Drawing.Size(610, 31)
        Me.lblDescrip.TabIndex = 19
        Me.lblDescrip.Text = "Enter the full path of a shared folder/file. Click Add From to load the list of s" & _
            "hares, Import to import a list of UNC folder paths from a text file."
        'lblStep
        Me.lblStep.AutoSize = True
        Me.lblStep.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblStep.Location = New System.Drawing.Point(5, 4)
        Me.lblStep.Name = "lblStep"
        Me.lblStep.Size = New System.Drawing.Size(241, 13)
        Me.lblStep.TabIndex = 18
        Me.lblStep.Text = "Step 1 of 4: Select shared folder(s)/file(s)"
        'CloseButton
        Me.CloseButton.Enabled = False
        Me.CloseButton.Location = New System.Drawing.Point(140, 418)
        Me.CloseButton.Name = "btnExportCurrentCAP"
        Me.CloseButton.Size = New System.Drawing.Size(208, 23)
        Me.CloseButton.TabIndex = 49
        Me.CloseButton.Text = "Export Current Central Access Policies"
        Me.CloseButton.UseVisualStyleBackColor = True
        Me.CloseButton.Visible = False
        'RefreshButton
        Me.RefreshButton.AutoSize = True
        Me.RefreshButton.BackColor = System.Drawing.SystemColors.Control
        Me.RefreshButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RefreshButton.Enabled = False
        Me.RefreshButton.FlatAppearance.BorderSize = 0
        Me.RefreshButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.RefreshButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RefreshButton.Image = CType(resources.GetObject("btnExportInfo.Image"), System.Drawing.Image)
        Me.RefreshButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.RefreshButton.Location = New System.Drawing.Point(354, 420)
        Me.RefreshButton.Name = "btnExportInfo"
        Me.RefreshButton.Size = New System.Drawing.Size(22, 22)
        Me.RefreshButton.TabIndex = 158
        Me.RefreshButton.UseVisualStyleBackColor = False
        Me.RefreshButton.Visible = False
        'frmApplyCAP
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(677, 453)
        Me.Controls.Add(Me.RefreshButton)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.MainTabControl)
        Me.Controls.Add(Me.NextButton)
        Me.Controls.Add(Me.BackButton)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.StepTabs)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmApplyCAP"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Apply Central Access Policy Wizard"
        Me.StepTabs.ResumeLayout(False)
        Me.StepOnePage.ResumeLayout(False)
        Me.StepOnePage.PerformLayout()
        Me.StepTwoPage.ResumeLayout(False)
        Me.StepTwoPage.PerformLayout()
        Me.StepThreePage.ResumeLayout(False)
        Me.StepThreePage.PerformLayout()
        Me.StepFivePage.ResumeLayout(False)
        Me.StepFivePage.PerformLayout()
        Me.MainTabControl.ResumeLayout(False)
        Me.StepFourPage.ResumeLayout(False)
        Me.StepFourPage.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub 'InitializeComponent
End Class 'frmApplyCAP
End Namespace
