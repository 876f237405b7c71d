Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStartupWizard_temp
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStartupWizard_temp))
        Dim CellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.RootSplit = New System.Windows.Forms.SplitContainer()
        Me.HeaderGroupBox = New System.Windows.Forms.GroupBox()
        Me.HeaderPanel = New System.Windows.Forms.Panel()
        Me.HeaderDescriptionLabel = New System.Windows.Forms.Label()
        Me.HeaderPictureBox = New System.Windows.Forms.PictureBox()
        Me.HeaderLabel = New System.Windows.Forms.Label()
        Me.SubSplit = New System.Windows.Forms.SplitContainer()
        Me.SidePictureBox = New System.Windows.Forms.PictureBox()
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
        Me.ViewsSplit = New System.Windows.Forms.SplitContainer()
        Me.EmptyPanel = New System.Windows.Forms.Panel()
        Me.WizardTitleLabel = New System.Windows.Forms.Label()
        Me.EmptyDetailsLabel = New System.Windows.Forms.Label()
        Me.SqlPanel = New System.Windows.Forms.Panel()
        Me.SqlGroupBox = New System.Windows.Forms.GroupBox()
        Me.SqlPasswordBox = New System.Windows.Forms.TextBox()
        Me.SqlUserComboBox = New System.Windows.Forms.ComboBox()
        Me.SqlPasswordLabel = New System.Windows.Forms.Label()
        Me.SqlUserLabel = New System.Windows.Forms.Label()
        Me.SqlAuthOptionButton = New System.Windows.Forms.RadioButton()
        Me.WindowsAuthOptionButton = New System.Windows.Forms.RadioButton()
        Me.AuthModeLabel = New System.Windows.Forms.Label()
        Me.AuthIconBox = New System.Windows.Forms.PictureBox()
        Me.ServerGroupBox = New System.Windows.Forms.GroupBox()
        Me.SqlServerNameBox = New System.Windows.Forms.TextBox()
        Me.SqlServerExampleLabel = New System.Windows.Forms.Label()
        Me.SqlServerLabel = New System.Windows.Forms.Label()
        Me.DatabaseChoicePanel = New System.Windows.Forms.Panel()
        Me.AccessOptionButton = New System.Windows.Forms.RadioButton()
        Me.SqlServerOptionButton = New System.Windows.Forms.RadioButton()
        Me.EnumerationPanel = New System.Windows.Forms.Panel()
        Me.ADDescriptionLabel = New System.Windows.Forms.Label()
        Me.BrowserDescriptionLabel = New System.Windows.Forms.Label()
        Me.BrowserOptionButton = New System.Windows.Forms.RadioButton()
        Me.ADOptionButton = New System.Windows.Forms.RadioButton()
        Me.ConnectionPanel = New System.Windows.Forms.Panel()
        Me.ConnectionsGrid = New System.Windows.Forms.DataGridView()
        Me.ConnectionsToolbar = New System.Windows.Forms.ToolStrip()
        Me.newconnection = New System.Windows.Forms.ToolStripButton()
        Me.AddEditSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.editconnection = New System.Windows.Forms.ToolStripButton()
        Me.EditDeleteSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.deleteconnection = New System.Windows.Forms.ToolStripButton()
        Me.DeleteRefreshSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.RefreshConnectionsButton = New System.Windows.Forms.ToolStripButton()
        Me.RefreshConnectSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ConnectButton = New System.Windows.Forms.ToolStripButton()
        Me.ForestPanel = New System.Windows.Forms.Panel()
        Me.ForestsGrid = New System.Windows.Forms.DataGridView()
        Me.ForestToolbar = New System.Windows.Forms.ToolStrip()
        Me.newforest = New System.Windows.Forms.ToolStripButton()
        Me.AddEditForestSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.editForest = New System.Windows.Forms.ToolStripButton()
        Me.EditDeleteForestSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.DeleteForest = New System.Windows.Forms.ToolStripButton()
        Me.DeleteRefreshForestSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.RefreshForestButton = New System.Windows.Forms.ToolStripButton()
        Me.RefreshConnectForestSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ConnectForestButton = New System.Windows.Forms.ToolStripButton()
        Me.ShowAtStartupCheckBox = New System.Windows.Forms.CheckBox()
        Me.BottomGroupBox = New System.Windows.Forms.GroupBox()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.FinishButton = New System.Windows.Forms.Button()
        Me.NextButton = New System.Windows.Forms.Button()
        Me.BackButton = New System.Windows.Forms.Button()
        Me.ValidationToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.SecondToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ForestGridNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestGridDcColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestGridUserColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestGridPasswordColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestGridStatusColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnForestNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnDomainColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnDcColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnUserColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnPasswordColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnStatusColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ImportSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.AddDomainsButton = New System.Windows.Forms.ToolStripButton()
        Me.RootSplit.Panel1.SuspendLayout()
        Me.RootSplit.Panel2.SuspendLayout()
        Me.RootSplit.SuspendLayout()
        Me.HeaderPanel.SuspendLayout()
        CType(Me.HeaderPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SubSplit.Panel1.SuspendLayout()
        Me.SubSplit.Panel2.SuspendLayout()
        Me.SubSplit.SuspendLayout()
        CType(Me.SidePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ViewsSplit.Panel1.SuspendLayout()
        Me.ViewsSplit.Panel2.SuspendLayout()
        Me.ViewsSplit.SuspendLayout()
        Me.EmptyPanel.SuspendLayout()
        Me.SqlPanel.SuspendLayout()
        Me.SqlGroupBox.SuspendLayout()
        CType(Me.AuthIconBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DatabaseChoicePanel.SuspendLayout()
        Me.EnumerationPanel.SuspendLayout()
        Me.ConnectionPanel.SuspendLayout()
        CType(Me.ConnectionsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ConnectionsToolbar.SuspendLayout()
        Me.ForestPanel.SuspendLayout()
        CType(Me.ForestsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ForestToolbar.SuspendLayout()
        Me.SuspendLayout()
        '
        'RootSplit
        '
        Me.RootSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RootSplit.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.RootSplit.IsSplitterFixed = True
        Me.RootSplit.Location = New System.Drawing.Point(0, 0)
        Me.RootSplit.Name = "RootPanel"
        Me.RootSplit.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'RootSplit.Panel1
        '
        Me.RootSplit.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.RootSplit.Panel1.Controls.Add(Me.HeaderGroupBox)
        Me.RootSplit.Panel1.Controls.Add(Me.HeaderPanel)
        '
        'RootSplit.Panel2
        '
        Me.RootSplit.Panel2.Controls.Add(Me.SubSplit)
        Me.RootSplit.Size = New System.Drawing.Size(646, 417)
        Me.RootSplit.SplitterDistance = 73
        Me.RootSplit.TabIndex = 0
        '
        'HeaderGroupBox
        '
        Me.HeaderGroupBox.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.HeaderGroupBox.Location = New System.Drawing.Point(0, 68)
        Me.HeaderGroupBox.Name = "GroupBox4"
        Me.HeaderGroupBox.Size = New System.Drawing.Size(646, 5)
        Me.HeaderGroupBox.TabIndex = 5
        Me.HeaderGroupBox.TabStop = False
        '
        'HeaderPanel
        '
        Me.HeaderPanel.BackColor = System.Drawing.Color.Transparent
        Me.HeaderPanel.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.HeaderPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.HeaderPanel.Controls.Add(Me.HeaderDescriptionLabel)
        Me.HeaderPanel.Controls.Add(Me.HeaderPictureBox)
        Me.HeaderPanel.Controls.Add(Me.HeaderLabel)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Name = "Panel1"
        Me.HeaderPanel.Size = New System.Drawing.Size(646, 73)
        Me.HeaderPanel.TabIndex = 3
        '
        'HeaderDescriptionLabel
        '
        Me.HeaderDescriptionLabel.BackColor = System.Drawing.Color.Transparent
        Me.HeaderDescriptionLabel.Location = New System.Drawing.Point(3, 24)
        Me.HeaderDescriptionLabel.Name = "lblHeaderDescription"
        Me.HeaderDescriptionLabel.Size = New System.Drawing.Size(590, 41)
        Me.HeaderDescriptionLabel.TabIndex = 2
        Me.HeaderDescriptionLabel.Text = "Label7"
        '
        'HeaderPictureBox
        '
        Me.HeaderPictureBox.BackColor = System.Drawing.Color.Transparent
        Me.HeaderPictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.HeaderPictureBox.Dock = System.Windows.Forms.DockStyle.Right
        Me.HeaderPictureBox.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.HeaderPictureBox.Location = New System.Drawing.Point(600, 0)
        Me.HeaderPictureBox.Name = "PictureBox1"
        Me.HeaderPictureBox.Size = New System.Drawing.Size(46, 73)
        Me.HeaderPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.HeaderPictureBox.TabIndex = 0
        Me.HeaderPictureBox.TabStop = False
        '
        'HeaderLabel
        '
        Me.HeaderLabel.BackColor = System.Drawing.Color.Transparent
        Me.HeaderLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HeaderLabel.Location = New System.Drawing.Point(3, 4)
        Me.HeaderLabel.Name = "lblHeader"
        Me.HeaderLabel.Size = New System.Drawing.Size(544, 20)
        Me.HeaderLabel.TabIndex = 1
        Me.HeaderLabel.Text = "Label6"
        '
        'SubSplit
        '
        Me.SubSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SubSplit.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SubSplit.IsSplitterFixed = True
        Me.SubSplit.Location = New System.Drawing.Point(0, 0)
        Me.SubSplit.Name = "SubPanel"
        '
        'SubSplit.Panel1
        '
        Me.SubSplit.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.SubSplit.Panel1.BackgroundImage = CType(resources.GetObject("SubPanel.Panel1.BackgroundImage"), System.Drawing.Image)
        Me.SubSplit.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.SubSplit.Panel1.Controls.Add(Me.SidePictureBox)
        Me.SubSplit.Panel1.Controls.Add(Me.LogoPictureBox)
        Me.SubSplit.Panel1MinSize = 10
        '
        'SubSplit.Panel2
        '
        Me.SubSplit.Panel2.Controls.Add(Me.ViewsSplit)
        Me.SubSplit.Size = New System.Drawing.Size(646, 340)
        Me.SubSplit.SplitterDistance = 176
        Me.SubSplit.TabIndex = 1
        '
        'SidePictureBox
        '
        Me.SidePictureBox.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.SidePictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.SidePictureBox.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.SidePictureBox.Location = New System.Drawing.Point(55, 9)
        Me.SidePictureBox.Name = "PictureBox4"
        Me.SidePictureBox.Size = New System.Drawing.Size(91, 91)
        Me.SidePictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.SidePictureBox.TabIndex = 2
        Me.SidePictureBox.TabStop = False
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.BackColor = System.Drawing.Color.Transparent
        Me.LogoPictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.LogoPictureBox.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.LogoPictureBox.Location = New System.Drawing.Point(70, 15)
        Me.LogoPictureBox.Name = "PictureBox3"
        Me.LogoPictureBox.Size = New System.Drawing.Size(76, 56)
        Me.LogoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.LogoPictureBox.TabIndex = 1
        Me.LogoPictureBox.TabStop = False
        '
        'ViewsSplit
        '
        Me.ViewsSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ViewsSplit.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.ViewsSplit.IsSplitterFixed = True
        Me.ViewsSplit.Location = New System.Drawing.Point(0, 0)
        Me.ViewsSplit.Name = "ViewsPanel"
        Me.ViewsSplit.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'ViewsSplit.Panel1
        '
        Me.ViewsSplit.Panel1.Controls.Add(Me.EnumerationPanel)
        Me.ViewsSplit.Panel1.Controls.Add(Me.EmptyPanel)
        Me.ViewsSplit.Panel1.Controls.Add(Me.SqlPanel)
        Me.ViewsSplit.Panel1.Controls.Add(Me.ForestPanel)
        '
        'ViewsSplit.Panel2
        '
        Me.ViewsSplit.Panel2.Controls.Add(Me.ShowAtStartupCheckBox)
        Me.ViewsSplit.Panel2.Controls.Add(Me.BottomGroupBox)
        Me.ViewsSplit.Panel2.Controls.Add(Me.CancelButton)
        Me.ViewsSplit.Panel2.Controls.Add(Me.FinishButton)
        Me.ViewsSplit.Panel2.Controls.Add(Me.NextButton)
        Me.ViewsSplit.Panel2.Controls.Add(Me.BackButton)
        Me.ViewsSplit.Size = New System.Drawing.Size(466, 340)
        Me.ViewsSplit.SplitterDistance = 301
        Me.ViewsSplit.TabIndex = 0
        '
        'EmptyPanel
        '
        Me.EmptyPanel.Controls.Add(Me.WizardTitleLabel)
        Me.EmptyPanel.Controls.Add(Me.EmptyDetailsLabel)
        Me.EmptyPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmptyPanel.Location = New System.Drawing.Point(0, 0)
        Me.EmptyPanel.Name = "pnlEmpty"
        Me.EmptyPanel.Size = New System.Drawing.Size(466, 301)
        Me.EmptyPanel.TabIndex = 29
        '
        'WizardTitleLabel
        '
        Me.WizardTitleLabel.AutoSize = True
        Me.WizardTitleLabel.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WizardTitleLabel.Location = New System.Drawing.Point(27, 35)
        Me.WizardTitleLabel.Name = "Label5"
        Me.WizardTitleLabel.Size = New System.Drawing.Size(365, 19)
        Me.WizardTitleLabel.TabIndex = 1
        Me.WizardTitleLabel.Text = "NTFS Security Auditor Configuration Wizard"
        '
        'EmptyDetailsLabel
        '
        Me.EmptyDetailsLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EmptyDetailsLabel.Location = New System.Drawing.Point(28, 66)
        Me.EmptyDetailsLabel.Name = "lblemptydetails"
        Me.EmptyDetailsLabel.Size = New System.Drawing.Size(402, 40)
        Me.EmptyDetailsLabel.TabIndex = 0
        Me.EmptyDetailsLabel.Text = "Welcome to NTFS Security Manager configuration wizard, which will guide you throu" & _
            "gh the process of configuring NTFS Security Manager."
        '
        'SqlPanel
        '
        Me.SqlPanel.Controls.Add(Me.SqlGroupBox)
        Me.SqlPanel.Controls.Add(Me.DatabaseChoicePanel)
        Me.SqlPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SqlPanel.Location = New System.Drawing.Point(0, 0)
        Me.SqlPanel.Name = "pnlSQL"
        Me.SqlPanel.Size = New System.Drawing.Size(466, 301)
        Me.SqlPanel.TabIndex = 27
        '
        'SqlGroupBox
        '
        Me.SqlGroupBox.Controls.Add(Me.SqlPasswordBox)
        Me.SqlGroupBox.Controls.Add(Me.SqlUserComboBox)
        Me.SqlGroupBox.Controls.Add(Me.SqlPasswordLabel)
        Me.SqlGroupBox.Controls.Add(Me.SqlUserLabel)
        Me.SqlGroupBox.Controls.Add(Me.SqlAuthOptionButton)
        Me.SqlGroupBox.Controls.Add(Me.WindowsAuthOptionButton)
        Me.SqlGroupBox.Controls.Add(Me.AuthModeLabel)
        Me.SqlGroupBox.Controls.Add(Me.AuthIconBox)
        Me.SqlGroupBox.Controls.Add(Me.ServerGroupBox)
        Me.SqlGroupBox.Controls.Add(Me.SqlServerNameBox)
        Me.SqlGroupBox.Controls.Add(Me.SqlServerExampleLabel)
        Me.SqlGroupBox.Controls.Add(Me.SqlServerLabel)
        Me.SqlGroupBox.Location = New System.Drawing.Point(40, 63)
        Me.SqlGroupBox.Name = "GroupBox1"
        Me.SqlGroupBox.Size = New System.Drawing.Size(386, 192)
        Me.SqlGroupBox.TabIndex = 49
        Me.SqlGroupBox.TabStop = False
        '
        'SqlPasswordBox
        '
        Me.SqlPasswordBox.Location = New System.Drawing.Point(184, 168)
        Me.SqlPasswordBox.Name = "txtSQLPassword"
        Me.SqlPasswordBox.Size = New System.Drawing.Size(194, 20)
        Me.SqlPasswordBox.TabIndex = 59
        Me.SqlPasswordBox.UseSystemPasswordChar = True
        '
        'SqlUserComboBox
        '
        Me.SqlUserComboBox.FormattingEnabled = True
        Me.SqlUserComboBox.Location = New System.Drawing.Point(184, 139)
        Me.SqlUserComboBox.Name = "cboSQLUserName"
        Me.SqlUserComboBox.Size = New System.Drawing.Size(194, 21)
        Me.SqlUserComboBox.TabIndex = 58
        '
        'SqlPasswordLabel
        '
        Me.SqlPasswordLabel.AutoSize = True
        Me.SqlPasswordLabel.Location = New System.Drawing.Point(122, 171)
        Me.SqlPasswordLabel.Name = "Label4"
        Me.SqlPasswordLabel.Size = New System.Drawing.Size(56, 13)
        Me.SqlPasswordLabel.TabIndex = 57
        Me.SqlPasswordLabel.Text = "Password:"
        Me.SqlPasswordLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SqlUserLabel
        '
        Me.SqlUserLabel.AutoSize = True
        Me.SqlUserLabel.Location = New System.Drawing.Point(115, 142)
        Me.SqlUserLabel.Name = "Label3"
        Me.SqlUserLabel.Size = New System.Drawing.Size(63, 13)
        Me.SqlUserLabel.TabIndex = 56
        Me.SqlUserLabel.Text = "User Name:"
        Me.SqlUserLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SqlAuthOptionButton
        '
        Me.SqlAuthOptionButton.AutoSize = True
        Me.SqlAuthOptionButton.Location = New System.Drawing.Point(77, 115)
        Me.SqlAuthOptionButton.Name = "optSqlAuth"
        Me.SqlAuthOptionButton.Size = New System.Drawing.Size(151, 17)
        Me.SqlAuthOptionButton.TabIndex = 55
        Me.SqlAuthOptionButton.Text = "SQL Server Authentication"
        Me.SqlAuthOptionButton.UseVisualStyleBackColor = True
        '
        'WindowsAuthOptionButton
        '
        Me.WindowsAuthOptionButton.AutoSize = True
        Me.WindowsAuthOptionButton.Location = New System.Drawing.Point(77, 91)
        Me.WindowsAuthOptionButton.Name = "optWinAuth"
        Me.WindowsAuthOptionButton.Size = New System.Drawing.Size(263, 17)
        Me.WindowsAuthOptionButton.TabIndex = 54
        Me.WindowsAuthOptionButton.Text = "Windows Authentication (Currently logged on user)"
        Me.WindowsAuthOptionButton.UseVisualStyleBackColor = True
        '
        'AuthModeLabel
        '
        Me.AuthModeLabel.AutoSize = True
        Me.AuthModeLabel.Location = New System.Drawing.Point(55, 73)
        Me.AuthModeLabel.Name = "Label2"
        Me.AuthModeLabel.Size = New System.Drawing.Size(108, 13)
        Me.AuthModeLabel.TabIndex = 53
        Me.AuthModeLabel.Text = "Authentication Mode:"
        '
        'AuthIconBox
        '
        Me.AuthIconBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.AuthIconBox.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.AuthIconBox.Location = New System.Drawing.Point(38, 68)
        Me.AuthIconBox.Name = "PictureBox2"
        Me.AuthIconBox.Size = New System.Drawing.Size(16, 21)
        Me.AuthIconBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.AuthIconBox.TabIndex = 52
        Me.AuthIconBox.TabStop = False
        '
        'ServerGroupBox
        '
        Me.ServerGroupBox.Location = New System.Drawing.Point(32, 60)
        Me.ServerGroupBox.Name = "GroupBox2"
        Me.ServerGroupBox.Size = New System.Drawing.Size(377, 2)
        Me.ServerGroupBox.TabIndex = 51
        Me.ServerGroupBox.TabStop = False
        Me.ServerGroupBox.Text = "GroupBox2"
        '
        'SqlServerNameBox
        '
        Me.SqlServerNameBox.Location = New System.Drawing.Point(99, 17)
        Me.SqlServerNameBox.Name = "txtSQLSerName"
        Me.SqlServerNameBox.Size = New System.Drawing.Size(279, 20)
        Me.SqlServerNameBox.TabIndex = 50
        '
        'SqlServerExampleLabel
        '
        Me.SqlServerExampleLabel.AutoSize = True
        Me.SqlServerExampleLabel.Location = New System.Drawing.Point(103, 41)
        Me.SqlServerExampleLabel.Name = "lblsqleg"
        Me.SqlServerExampleLabel.Size = New System.Drawing.Size(96, 13)
        Me.SqlServerExampleLabel.TabIndex = 49
        Me.SqlServerExampleLabel.Text = "e.g., MSSQLSRV1"
        '
        'SqlServerLabel
        '
        Me.SqlServerLabel.AutoSize = True
        Me.SqlServerLabel.Location = New System.Drawing.Point(28, 20)
        Me.SqlServerLabel.Name = "lblSqlServer"
        Me.SqlServerLabel.Size = New System.Drawing.Size(65, 13)
        Me.SqlServerLabel.TabIndex = 48
        Me.SqlServerLabel.Text = "SQL Server:"
        Me.SqlServerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'DatabaseChoicePanel
        '
        Me.DatabaseChoicePanel.Controls.Add(Me.AccessOptionButton)
        Me.DatabaseChoicePanel.Controls.Add(Me.SqlServerOptionButton)
        Me.DatabaseChoicePanel.Location = New System.Drawing.Point(5, 5)
        Me.DatabaseChoicePanel.Name = "Panel2"
        Me.DatabaseChoicePanel.Size = New System.Drawing.Size(417, 55)
        Me.DatabaseChoicePanel.TabIndex = 48
        '
        'AccessOptionButton
        '
        Me.AccessOptionButton.AutoSize = True
        Me.AccessOptionButton.Location = New System.Drawing.Point(7, 10)
        Me.AccessOptionButton.Name = "optMDBDatabase"
        Me.AccessOptionButton.Size = New System.Drawing.Size(101, 17)
        Me.AccessOptionButton.TabIndex = 13
        Me.AccessOptionButton.Text = "Use MS Access"
        Me.AccessOptionButton.UseVisualStyleBackColor = True
        '
        'SqlServerOptionButton
        '
        Me.SqlServerOptionButton.AutoSize = True
        Me.SqlServerOptionButton.Location = New System.Drawing.Point(7, 34)
        Me.SqlServerOptionButton.Name = "optSQLDatabase"
        Me.SqlServerOptionButton.Size = New System.Drawing.Size(102, 17)
        Me.SqlServerOptionButton.TabIndex = 14
        Me.SqlServerOptionButton.Text = "Use SQL Server"
        Me.SqlServerOptionButton.UseVisualStyleBackColor = True
        '
        'EnumerationPanel
        '
        Me.EnumerationPanel.Controls.Add(Me.ADDescriptionLabel)
        Me.EnumerationPanel.Controls.Add(Me.BrowserDescriptionLabel)
        Me.EnumerationPanel.Controls.Add(Me.ConnectionPanel)
        Me.EnumerationPanel.Controls.Add(Me.BrowserOptionButton)
        Me.EnumerationPanel.Controls.Add(Me.ADOptionButton)
        Me.EnumerationPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EnumerationPanel.Location = New System.Drawing.Point(0, 0)
        Me.EnumerationPanel.Name = "pnlEnumeration"
        Me.EnumerationPanel.Size = New System.Drawing.Size(466, 301)
        Me.EnumerationPanel.TabIndex = 26
        '
        'ADDescriptionLabel
        '
        Me.ADDescriptionLabel.Location = New System.Drawing.Point(408, 44)
        Me.ADDescriptionLabel.Name = "lblADDesc"
        Me.ADDescriptionLabel.Size = New System.Drawing.Size(10, 10)
        Me.ADDescriptionLabel.TabIndex = 3
        Me.ADDescriptionLabel.Text = "Uses Active Directory Services (ADSI) to connect to the" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Directory Se" & _
            "rver (Domain Controller) of the Active Directory domain to" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "enumerate its servers." & _
            Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.ADDescriptionLabel.Visible = False
        '
        'BrowserDescriptionLabel
        '
        Me.BrowserDescriptionLabel.Location = New System.Drawing.Point(432, 46)
        Me.BrowserDescriptionLabel.Name = "lblNetBrowserDesc"
        Me.BrowserDescriptionLabel.Size = New System.Drawing.Size(10, 10)
        Me.BrowserDescriptionLabel.TabIndex = 2
        Me.BrowserDescriptionLabel.Text = "Uses Windows Network API to enumerate servers in a domain. Displays the" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "same" & _
            " set of domains and the list of servers as in ""My Network Places"" in" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Windows Explorer."
        Me.BrowserDescriptionLabel.Visible = False
        '
        'BrowserOptionButton
        '
        Me.BrowserOptionButton.AutoSize = True
        Me.BrowserOptionButton.Location = New System.Drawing.Point(16, 15)
        Me.BrowserOptionButton.Name = "optNetBrowser"
        Me.BrowserOptionButton.Size = New System.Drawing.Size(124, 17)
        Me.BrowserOptionButton.TabIndex = 1
        Me.BrowserOptionButton.Text = "Use Browser Service"
        Me.BrowserOptionButton.UseVisualStyleBackColor = True
        '
        'ADOptionButton
        '
        Me.ADOptionButton.AutoSize = True
        Me.ADOptionButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ADOptionButton.Location = New System.Drawing.Point(16, 44)
        Me.ADOptionButton.Name = "optAD"
        Me.ADOptionButton.Size = New System.Drawing.Size(166, 17)
        Me.ADOptionButton.TabIndex = 0
        Me.ADOptionButton.Text = "Use Active Directory Services"
        Me.ADOptionButton.UseVisualStyleBackColor = True
        '
        'ConnectionPanel
        '
        Me.ConnectionPanel.Controls.Add(Me.ConnectionsGrid)
        Me.ConnectionPanel.Controls.Add(Me.ConnectionsToolbar)
        Me.ConnectionPanel.Location = New System.Drawing.Point(31, 67)
        Me.ConnectionPanel.Name = "pnlConMGR"
        Me.ConnectionPanel.Size = New System.Drawing.Size(432, 231)
        Me.ConnectionPanel.TabIndex = 28
        '
        'ConnectionsGrid
        '
        Me.ConnectionsGrid.AllowUserToAddRows = False
        Me.ConnectionsGrid.AllowUserToDeleteRows = False
        Me.ConnectionsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ConnectionsGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        Me.ConnectionsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ConnectionsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ConnForestNameColumn, Me.ConnDomainColumn, Me.ConnDcColumn, Me.ConnUserColumn, Me.ConnPasswordColumn, Me.ConnStatusColumn})
        CellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        CellStyle1.BackColor = System.Drawing.SystemColors.Window
        CellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        CellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        CellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        CellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        CellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ConnectionsGrid.DefaultCellStyle = CellStyle1
        Me.ConnectionsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConnectionsGrid.Location = New System.Drawing.Point(0, 25)
        Me.ConnectionsGrid.MultiSelect = False
        Me.ConnectionsGrid.Name = "dgConnections"
        Me.ConnectionsGrid.ReadOnly = True
        Me.ConnectionsGrid.RowHeadersVisible = False
        Me.ConnectionsGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.ConnectionsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ConnectionsGrid.Size = New System.Drawing.Size(432, 206)
        Me.ConnectionsGrid.TabIndex = 121
        Me.ConnectionsGrid.TabStop = False
        '
        'ConnectionsToolbar
        '
        Me.ConnectionsToolbar.CanOverflow = False
        Me.ConnectionsToolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ConnectionsToolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.newconnection, Me.AddEditSeparator, Me.editconnection, Me.EditDeleteSeparator, Me.deleteconnection, Me.DeleteRefreshSeparator, Me.ConnectButton, Me.ImportSeparator, Me.AddDomainsButton, Me.RefreshConnectionsButton, Me.RefreshConnectSeparator})
        Me.ConnectionsToolbar.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ConnectionsToolbar.Location = New System.Drawing.Point(0, 0)
        Me.ConnectionsToolbar.Name = "ConMgrOptions"
        Me.ConnectionsToolbar.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.ConnectionsToolbar.Size = New System.Drawing.Size(432, 25)
        Me.ConnectionsToolbar.TabIndex = 0
        Me.ConnectionsToolbar.TabStop = True
        Me.ConnectionsToolbar.Text = "ToolStrip1"
        '
        'newconnection
        '
        Me.newconnection.Image = CType(resources.GetObject("newconnection.Image"), System.Drawing.Image)
        Me.newconnection.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.newconnection.Name = Global.NTFSMANAGER.frmStartupWizard_temp.NEW_CONNECTION
        Me.newconnection.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.newconnection.Size = New System.Drawing.Size(46, 22)
        Me.newconnection.Tag = Global.NTFSMANAGER.frmStartupWizard_temp.NEW_CONNECTION
        Me.newconnection.Text = "Add"
        '
        'AddEditSeparator
        '
        Me.AddEditSeparator.Name = "ToolStripSeparator2"
        Me.AddEditSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'editconnection
        '
        Me.editconnection.Image = CType(resources.GetObject("editconnection.Image"), System.Drawing.Image)
        Me.editconnection.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.editconnection.Name = Global.NTFSMANAGER.frmStartupWizard_temp.EDIT_CONNECTION
        Me.editconnection.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.editconnection.Size = New System.Drawing.Size(45, 22)
        Me.editconnection.Tag = Global.NTFSMANAGER.frmStartupWizard_temp.EDIT_CONNECTION
        Me.editconnection.Text = "Edit"
        '
        'EditDeleteSeparator
        '
        Me.EditDeleteSeparator.Name = "ToolStripSeparator3"
        Me.EditDeleteSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'deleteconnection
        '
        Me.deleteconnection.Image = CType(resources.GetObject("deleteconnection.Image"), System.Drawing.Image)
        Me.deleteconnection.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.deleteconnection.Name = Global.NTFSMANAGER.frmStartupWizard_temp.DELETE_CONNECTION
        Me.deleteconnection.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.deleteconnection.Size = New System.Drawing.Size(58, 22)
        Me.deleteconnection.Tag = Global.NTFSMANAGER.frmStartupWizard_temp.DELETE_CONNECTION
        Me.deleteconnection.Text = "Delete"
        '
        'DeleteRefreshSeparator
        '
        Me.DeleteRefreshSeparator.Name = "ToolStripSeparator4"
        Me.DeleteRefreshSeparator.Size = New System.Drawing.Size(6, 25)
        Me.DeleteRefreshSeparator.Visible = False
        '
        'RefreshConnectionsButton
        '
        Me.RefreshConnectionsButton.Image = CType(resources.GetObject("RefreshConnections.Image"), System.Drawing.Image)
        Me.RefreshConnectionsButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RefreshConnectionsButton.Name = "RefreshConnections"
        Me.RefreshConnectionsButton.Size = New System.Drawing.Size(65, 22)
        Me.RefreshConnectionsButton.Tag = "refresh"
        Me.RefreshConnectionsButton.Text = "Refresh"
        Me.RefreshConnectionsButton.Visible = False
        '
        'RefreshConnectSeparator
        '
        Me.RefreshConnectSeparator.Name = "ToolStripSeparator5"
        Me.RefreshConnectSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'ConnectButton
        '
        Me.ConnectButton.Image = CType(resources.GetObject("Connect.Image"), System.Drawing.Image)
        Me.ConnectButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ConnectButton.Name = "Connect"
        Me.ConnectButton.Size = New System.Drawing.Size(67, 22)
        Me.ConnectButton.Tag = "Connect"
        Me.ConnectButton.Text = "Connect"
        '
        'ForestPanel
        '
        Me.ForestPanel.Controls.Add(Me.ForestsGrid)
        Me.ForestPanel.Controls.Add(Me.ForestToolbar)
        Me.ForestPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ForestPanel.Location = New System.Drawing.Point(0, 0)
        Me.ForestPanel.Name = "pnlForestSettings"
        Me.ForestPanel.Size = New System.Drawing.Size(466, 301)
        Me.ForestPanel.TabIndex = 25
        '
        'ForestsGrid
        '
        Me.ForestsGrid.AllowUserToAddRows = False
        Me.ForestsGrid.AllowUserToDeleteRows = False
        Me.ForestsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ForestsGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        Me.ForestsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ForestsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ForestGridNameColumn, Me.ForestGridDcColumn, Me.ForestGridUserColumn, Me.ForestGridPasswordColumn, Me.ForestGridStatusColumn})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ForestsGrid.DefaultCellStyle = DataGridViewCellStyle1
        Me.ForestsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ForestsGrid.Location = New System.Drawing.Point(0, 25)
        Me.ForestsGrid.MultiSelect = False
        Me.ForestsGrid.Name = "dgForest"
        Me.ForestsGrid.ReadOnly = True
        Me.ForestsGrid.RowHeadersVisible = False
        Me.ForestsGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.ForestsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ForestsGrid.Size = New System.Drawing.Size(466, 276)
        Me.ForestsGrid.TabIndex = 121
        Me.ForestsGrid.TabStop = False
        '
        'ForestToolbar
        '
        Me.ForestToolbar.CanOverflow = False
        Me.ForestToolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ForestToolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.newforest, Me.AddEditForestSeparator, Me.editForest, Me.EditDeleteForestSeparator, Me.DeleteForest, Me.DeleteRefreshForestSeparator, Me.RefreshForestButton, Me.RefreshConnectForestSeparator, Me.ConnectForestButton})
        Me.ForestToolbar.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ForestToolbar.Location = New System.Drawing.Point(0, 0)
        Me.ForestToolbar.Name = "forestMGROptions"
        Me.ForestToolbar.Size = New System.Drawing.Size(466, 25)
        Me.ForestToolbar.TabIndex = 0
        Me.ForestToolbar.TabStop = True
        Me.ForestToolbar.Text = "ToolStrip1"
        '
        'newforest
        '
        Me.newforest.Image = CType(resources.GetObject("newforest.Image"), System.Drawing.Image)
        Me.newforest.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.newforest.Name = Global.NTFSMANAGER.frmStartupWizard_temp.NEW_FOREST
        Me.newforest.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.newforest.Size = New System.Drawing.Size(46, 22)
        Me.newforest.Tag = Global.NTFSMANAGER.frmStartupWizard_temp.NEW_CONNECTION
        Me.newforest.Text = "Add"
        '
        'AddEditForestSeparator
        '
        Me.AddEditForestSeparator.Name = "ToolStripSeparator6"
        Me.AddEditForestSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'editForest
        '
        Me.editForest.Image = CType(resources.GetObject("editForest.Image"), System.Drawing.Image)
        Me.editForest.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.editForest.Name = "editForest"
        Me.editForest.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.editForest.Size = New System.Drawing.Size(45, 22)
        Me.editForest.Tag = Global.NTFSMANAGER.frmStartupWizard_temp.EDIT_CONNECTION
        Me.editForest.Text = "Edit"
        '
        'EditDeleteForestSeparator
        '
        Me.EditDeleteForestSeparator.Name = "ToolStripSeparator7"
        Me.EditDeleteForestSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'DeleteForest
        '
        Me.DeleteForest.Image = CType(resources.GetObject("DeleteForest.Image"), System.Drawing.Image)
        Me.DeleteForest.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.DeleteForest.Name = "DeleteForest"
        Me.DeleteForest.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.DeleteForest.Size = New System.Drawing.Size(58, 22)
        Me.DeleteForest.Tag = Global.NTFSMANAGER.frmStartupWizard_temp.DELETE_CONNECTION
        Me.DeleteForest.Text = "Delete"
        '
        'DeleteRefreshForestSeparator
        '
        Me.DeleteRefreshForestSeparator.Name = "ToolStripSeparator8"
        Me.DeleteRefreshForestSeparator.Size = New System.Drawing.Size(6, 25)
        Me.DeleteRefreshForestSeparator.Visible = False
        '
        'RefreshForestButton
        '
        Me.RefreshForestButton.Image = CType(resources.GetObject("RefreshForest.Image"), System.Drawing.Image)
        Me.RefreshForestButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RefreshForestButton.Name = "RefreshForest"
        Me.RefreshForestButton.Size = New System.Drawing.Size(65, 22)
        Me.RefreshForestButton.Tag = "refresh"
        Me.RefreshForestButton.Text = "Refresh"
        Me.RefreshForestButton.Visible = False
        '
        'RefreshConnectForestSeparator
        '
        Me.RefreshConnectForestSeparator.Name = "ToolStripSeparator9"
        Me.RefreshConnectForestSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'ConnectForestButton
        '
        Me.ConnectForestButton.Image = CType(resources.GetObject("ConnectForest.Image"), System.Drawing.Image)
        Me.ConnectForestButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ConnectForestButton.Name = "ConnectForest"
        Me.ConnectForestButton.Size = New System.Drawing.Size(67, 22)
        Me.ConnectForestButton.Tag = "Connect"
        Me.ConnectForestButton.Text = "Connect"
        '
        'ShowAtStartupCheckBox
        '
        Me.ShowAtStartupCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ShowAtStartupCheckBox.Location = New System.Drawing.Point(7, 11)
        Me.ShowAtStartupCheckBox.Name = "chkStartup"
        Me.ShowAtStartupCheckBox.Size = New System.Drawing.Size(104, 24)
        Me.ShowAtStartupCheckBox.TabIndex = 5
        Me.ShowAtStartupCheckBox.Text = "Show at startup"
        Me.ShowAtStartupCheckBox.UseVisualStyleBackColor = True
        '
        'BottomGroupBox
        '
        Me.BottomGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BottomGroupBox.Location = New System.Drawing.Point(2, 5)
        Me.BottomGroupBox.Name = "GroupBox3"
        Me.BottomGroupBox.Size = New System.Drawing.Size(461, 3)
        Me.BottomGroupBox.TabIndex = 4
        Me.BottomGroupBox.TabStop = False
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.Location = New System.Drawing.Point(386, 10)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 24)
        Me.CancelButton.TabIndex = 3
        Me.CancelButton.Text = "Cance&l"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'FinishButton
        '
        Me.FinishButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FinishButton.Location = New System.Drawing.Point(305, 10)
        Me.FinishButton.Name = "cmdFinish"
        Me.FinishButton.Size = New System.Drawing.Size(75, 24)
        Me.FinishButton.TabIndex = 2
        Me.FinishButton.Text = "Fini&sh"
        Me.FinishButton.UseVisualStyleBackColor = True
        '
        'NextButton
        '
        Me.NextButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NextButton.Location = New System.Drawing.Point(223, 10)
        Me.NextButton.Name = "cmdNext"
        Me.NextButton.Size = New System.Drawing.Size(75, 24)
        Me.NextButton.TabIndex = 1
        Me.NextButton.Text = "&Next >"
        Me.NextButton.UseVisualStyleBackColor = True
        '
        'BackButton
        '
        Me.BackButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BackButton.Location = New System.Drawing.Point(142, 10)
        Me.BackButton.Name = "cmdBack"
        Me.BackButton.Size = New System.Drawing.Size(75, 24)
        Me.BackButton.TabIndex = 0
        Me.BackButton.Text = "< Bac&k"
        Me.BackButton.UseVisualStyleBackColor = True
        '
        'ValidationToolTip
        '
        Me.ValidationToolTip.AutomaticDelay = 100
        Me.ValidationToolTip.BackColor = System.Drawing.Color.AliceBlue
        Me.ValidationToolTip.IsBalloon = False
        Me.ValidationToolTip.StripAmpersands = True
        Me.ValidationToolTip.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ValidationToolTip.ToolTipTitle = "NTFS Security Auditor Settings"
        '
        'ForestGridNameColumn
        '
        Me.ForestGridNameColumn.HeaderText = "Forest Name"
        Me.ForestGridNameColumn.Name = "ForestName1"
        Me.ForestGridNameColumn.ReadOnly = True
        '
        'ForestGridDcColumn
        '
        Me.ForestGridDcColumn.HeaderText = "DC Name"
        Me.ForestGridDcColumn.Name = "forestDCName"
        Me.ForestGridDcColumn.ReadOnly = True
        '
        'ForestGridUserColumn
        '
        Me.ForestGridUserColumn.HeaderText = "User Name"
        Me.ForestGridUserColumn.Name = "forestUserName"
        Me.ForestGridUserColumn.ReadOnly = True
        '
        'ForestGridPasswordColumn
        '
        Me.ForestGridPasswordColumn.HeaderText = "Password"
        Me.ForestGridPasswordColumn.Name = "forestPassword"
        Me.ForestGridPasswordColumn.ReadOnly = True
        Me.ForestGridPasswordColumn.Visible = False
        '
        'ForestGridStatusColumn
        '
        Me.ForestGridStatusColumn.HeaderText = "Status"
        Me.ForestGridStatusColumn.Name = "forestConnectionStatus"
        Me.ForestGridStatusColumn.ReadOnly = True
        '
        'ConnForestNameColumn
        '
        Me.ConnForestNameColumn.HeaderText = "Forest Name"
        Me.ConnForestNameColumn.Name = "ForestName"
        Me.ConnForestNameColumn.ReadOnly = True
        '
        'ConnDomainColumn
        '
        Me.ConnDomainColumn.HeaderText = "Domain Name"
        Me.ConnDomainColumn.Name = "DomainName"
        Me.ConnDomainColumn.ReadOnly = True
        '
        'ConnDcColumn
        '
        Me.ConnDcColumn.HeaderText = "DC Name"
        Me.ConnDcColumn.Name = "DCName"
        Me.ConnDcColumn.ReadOnly = True
        '
        'ConnUserColumn
        '
        Me.ConnUserColumn.HeaderText = "User Name"
        Me.ConnUserColumn.Name = "UserName"
        Me.ConnUserColumn.ReadOnly = True
        '
        'ConnPasswordColumn
        '
        Me.ConnPasswordColumn.HeaderText = "Password"
        Me.ConnPasswordColumn.Name = "Password"
        Me.ConnPasswordColumn.ReadOnly = True
        Me.ConnPasswordColumn.Visible = False
        '
        'ConnStatusColumn
        '
        Me.ConnStatusColumn.HeaderText = "Status"
        Me.ConnStatusColumn.Name = "ConnectionStatus"
        Me.ConnStatusColumn.ReadOnly = True
        '
        'ImportSeparator
        '
        Me.ImportSeparator.Name = "ToolStripSeparator1"
        Me.ImportSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'AddDomainsButton
        '
        Me.AddDomainsButton.Image = CType(resources.GetObject("tsbAddForest.Image"), System.Drawing.Image)
        Me.AddDomainsButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AddDomainsButton.Name = "tsbAddForest"
        Me.AddDomainsButton.Size = New System.Drawing.Size(157, 22)
        Me.AddDomainsButton.Text = "Add domains from forest..."
        '
        'frmStartupWizard_temp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(646, 417)
        Me.Controls.Add(Me.RootSplit)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmStartupWizard"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "NTFS Security Auditor Configuration Wizard"
        Me.RootSplit.Panel1.ResumeLayout(False)
        Me.RootSplit.Panel2.ResumeLayout(False)
        Me.RootSplit.ResumeLayout(False)
        Me.HeaderPanel.ResumeLayout(False)
        CType(Me.HeaderPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SubSplit.Panel1.ResumeLayout(False)
        Me.SubSplit.Panel2.ResumeLayout(False)
        Me.SubSplit.ResumeLayout(False)
        CType(Me.SidePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ViewsSplit.Panel1.ResumeLayout(False)
        Me.ViewsSplit.Panel2.ResumeLayout(False)
        Me.ViewsSplit.ResumeLayout(False)
        Me.EmptyPanel.ResumeLayout(False)
        Me.EmptyPanel.PerformLayout()
        Me.SqlPanel.ResumeLayout(False)
        Me.SqlGroupBox.ResumeLayout(False)
        Me.SqlGroupBox.PerformLayout()
        CType(Me.AuthIconBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DatabaseChoicePanel.ResumeLayout(False)
        Me.DatabaseChoicePanel.PerformLayout()
        Me.EnumerationPanel.ResumeLayout(False)
        Me.EnumerationPanel.PerformLayout()
        Me.ConnectionPanel.ResumeLayout(False)
        Me.ConnectionPanel.PerformLayout()
        CType(Me.ConnectionsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ConnectionsToolbar.ResumeLayout(False)
        Me.ConnectionsToolbar.PerformLayout()
        Me.ForestPanel.ResumeLayout(False)
        Me.ForestPanel.PerformLayout()
        CType(Me.ForestsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ForestToolbar.ResumeLayout(False)
        Me.ForestToolbar.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RootSplit As System.Windows.Forms.SplitContainer
    Friend WithEvents SubSplit As System.Windows.Forms.SplitContainer
    Friend WithEvents ViewsSplit As System.Windows.Forms.SplitContainer
    Friend WithEvents ConnectionPanel As System.Windows.Forms.Panel
    Friend WithEvents ConnectionsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ConnectionsToolbar As System.Windows.Forms.ToolStrip
    Public WithEvents newconnection As System.Windows.Forms.ToolStripButton
    Friend WithEvents AddEditSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents editconnection As System.Windows.Forms.ToolStripButton
    Friend WithEvents EditDeleteSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents deleteconnection As System.Windows.Forms.ToolStripButton
    Friend WithEvents DeleteRefreshSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RefreshConnectionsButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RefreshConnectSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ConnectButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ForestPanel As System.Windows.Forms.Panel
    Friend WithEvents ForestsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ForestToolbar As System.Windows.Forms.ToolStrip
    Public WithEvents newforest As System.Windows.Forms.ToolStripButton
    Friend WithEvents AddEditForestSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents editForest As System.Windows.Forms.ToolStripButton
    Friend WithEvents EditDeleteForestSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents DeleteForest As System.Windows.Forms.ToolStripButton
    Friend WithEvents DeleteRefreshForestSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RefreshForestButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RefreshConnectForestSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ConnectForestButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents EnumerationPanel As System.Windows.Forms.Panel
    Friend WithEvents ADDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents BrowserDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents BrowserOptionButton As System.Windows.Forms.RadioButton
    Friend WithEvents ADOptionButton As System.Windows.Forms.RadioButton
    Friend WithEvents SqlPanel As System.Windows.Forms.Panel
    Friend WithEvents SqlGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents SqlPasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents SqlUserComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents SqlPasswordLabel As System.Windows.Forms.Label
    Friend WithEvents SqlUserLabel As System.Windows.Forms.Label
    Friend WithEvents SqlAuthOptionButton As System.Windows.Forms.RadioButton
    Friend WithEvents WindowsAuthOptionButton As System.Windows.Forms.RadioButton
    Friend WithEvents AuthModeLabel As System.Windows.Forms.Label
    Friend WithEvents AuthIconBox As System.Windows.Forms.PictureBox
    Friend WithEvents ServerGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents SqlServerNameBox As System.Windows.Forms.TextBox
    Friend WithEvents SqlServerExampleLabel As System.Windows.Forms.Label
    Friend WithEvents SqlServerLabel As System.Windows.Forms.Label
    Friend WithEvents DatabaseChoicePanel As System.Windows.Forms.Panel
    Friend WithEvents AccessOptionButton As System.Windows.Forms.RadioButton
    Friend WithEvents SqlServerOptionButton As System.Windows.Forms.RadioButton
    Friend WithEvents BottomGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents FinishButton As System.Windows.Forms.Button
    Friend WithEvents NextButton As System.Windows.Forms.Button
    Friend WithEvents BackButton As System.Windows.Forms.Button
    Friend WithEvents EmptyPanel As System.Windows.Forms.Panel
    Friend WithEvents WizardTitleLabel As System.Windows.Forms.Label
    Friend WithEvents EmptyDetailsLabel As System.Windows.Forms.Label
    Friend WithEvents HeaderPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents HeaderDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents ValidationToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents SecondToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents HeaderGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents ShowAtStartupCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SidePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents ForestGridNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestGridDcColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestGridUserColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestGridPasswordColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestGridStatusColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnForestNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnDomainColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnDcColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnUserColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnPasswordColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnStatusColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ImportSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AddDomainsButton As System.Windows.Forms.ToolStripButton
End Class
End Namespace
