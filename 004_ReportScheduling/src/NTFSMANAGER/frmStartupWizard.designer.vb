Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStartupWizard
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStartupWizard))
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.HeaderSeparatorGroupBox = New System.Windows.Forms.GroupBox()
        Me.HeaderPanel = New System.Windows.Forms.Panel()
        Me.HeaderDescriptionLabel = New System.Windows.Forms.Label()
        Me.HeaderPictureBox = New System.Windows.Forms.PictureBox()
        Me.HeaderLabel = New System.Windows.Forms.Label()
        Me.EmptyPanel = New System.Windows.Forms.Panel()
        Me.IntroLabel = New System.Windows.Forms.Label()
        Me.EmptyDetailsLabel = New System.Windows.Forms.Label()
        Me.StartupGroupBox = New System.Windows.Forms.GroupBox()
        Me.StartupCheckBox = New System.Windows.Forms.CheckBox()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.FinishButton = New System.Windows.Forms.Button()
        Me.NextButton = New System.Windows.Forms.Button()
        Me.BackButton = New System.Windows.Forms.Button()
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ValidationToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.EnumerationPanel = New System.Windows.Forms.Panel()
        Me.DaysLabel = New System.Windows.Forms.Label()
        Me.IncludeLastlogonCheckBox = New System.Windows.Forms.CheckBox()
        Me.LastlogonDaysNumeric = New System.Windows.Forms.NumericUpDown()
        Me.AdDescriptionLabel = New System.Windows.Forms.Label()
        Me.NetBrowserDescriptionLabel = New System.Windows.Forms.Label()
        Me.NetBrowserRadio = New System.Windows.Forms.RadioButton()
        Me.AdRadio = New System.Windows.Forms.RadioButton()
        Me.ConnectionsPanel = New System.Windows.Forms.Panel()
        Me.ConnectionsGrid = New System.Windows.Forms.DataGridView()
        Me.DomainNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.UserNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PasswordColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnectionStatusColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnectionsToolStrip = New System.Windows.Forms.ToolStrip()
        Me.newconnection = New System.Windows.Forms.ToolStripButton()
        Me.AddEditSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.editconnection = New System.Windows.Forms.ToolStripButton()
        Me.EditDeleteSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.deleteconnection = New System.Windows.Forms.ToolStripButton()
        Me.DeleteConnectSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ConnectButton = New System.Windows.Forms.ToolStripButton()
        Me.ConnectAddForestSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.AddForestDomainsButton = New System.Windows.Forms.ToolStripButton()
        Me.RefreshConnectionsButton = New System.Windows.Forms.ToolStripButton()
        Me.ConnectionsRefreshSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ButtonPanel = New System.Windows.Forms.Panel()
        Me.SqlPanel = New System.Windows.Forms.Panel()
        Me.SqlGroupBox = New System.Windows.Forms.GroupBox()
        Me.SqlPasswordTextBox = New System.Windows.Forms.TextBox()
        Me.SqlUserNameComboBox = New System.Windows.Forms.ComboBox()
        Me.SqlPasswordLabel = New System.Windows.Forms.Label()
        Me.SqlUserNameLabel = New System.Windows.Forms.Label()
        Me.SqlAuthRadio = New System.Windows.Forms.RadioButton()
        Me.WindowsAuthRadio = New System.Windows.Forms.RadioButton()
        Me.AuthModeLabel = New System.Windows.Forms.Label()
        Me.AuthModePictureBox = New System.Windows.Forms.PictureBox()
        Me.SqlServerGroupBox = New System.Windows.Forms.GroupBox()
        Me.SqlServerNameTextBox = New System.Windows.Forms.TextBox()
        Me.SqlServerExampleLabel = New System.Windows.Forms.Label()
        Me.SqlServerLabel = New System.Windows.Forms.Label()
        Me.DatabaseOptionsPanel = New System.Windows.Forms.Panel()
        Me.AccessDatabaseRadio = New System.Windows.Forms.RadioButton()
        Me.SqlDatabaseRadio = New System.Windows.Forms.RadioButton()
        Me.ForestSettingsPanel = New System.Windows.Forms.Panel()
        Me.ForestsGrid = New System.Windows.Forms.DataGridView()
        Me.ForestsNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestsDcNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestsUserNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestsPasswordColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestsStatusColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestsToolStrip = New System.Windows.Forms.ToolStrip()
        Me.newforest = New System.Windows.Forms.ToolStripButton()
        Me.ForestAddSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.editForest = New System.Windows.Forms.ToolStripButton()
        Me.ForestEditSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.DeleteForest = New System.Windows.Forms.ToolStripButton()
        Me.ForestDeleteSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.RefreshForestButton = New System.Windows.Forms.ToolStripButton()
        Me.ForestRefreshSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ConnectForestButton = New System.Windows.Forms.ToolStripButton()
        Me.HeaderPanel.SuspendLayout()
        CType(Me.HeaderPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EmptyPanel.SuspendLayout()
        Me.MainPanel.SuspendLayout()
        Me.EnumerationPanel.SuspendLayout()
        CType(Me.LastlogonDaysNumeric, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ConnectionsPanel.SuspendLayout()
        CType(Me.ConnectionsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ConnectionsToolStrip.SuspendLayout()
        Me.ButtonPanel.SuspendLayout()
        Me.SqlPanel.SuspendLayout()
        Me.SqlGroupBox.SuspendLayout()
        CType(Me.AuthModePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DatabaseOptionsPanel.SuspendLayout()
        Me.ForestSettingsPanel.SuspendLayout()
        CType(Me.ForestsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ForestsToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderSeparatorGroupBox
        '
        Me.HeaderSeparatorGroupBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderSeparatorGroupBox.Location = New System.Drawing.Point(0, 108)
        Me.HeaderSeparatorGroupBox.Name = "GroupBox4"
        Me.HeaderSeparatorGroupBox.Size = New System.Drawing.Size(580, 5)
        Me.HeaderSeparatorGroupBox.TabIndex = 5
        Me.HeaderSeparatorGroupBox.TabStop = False
        '
        'HeaderPanel
        '
        Me.HeaderPanel.BackColor = System.Drawing.Color.Transparent
        Me.HeaderPanel.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.HeaderPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.HeaderPanel.Controls.Add(Me.HeaderDescriptionLabel)
        Me.HeaderPanel.Controls.Add(Me.HeaderPictureBox)
        Me.HeaderPanel.Controls.Add(Me.HeaderLabel)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Name = "Panel1"
        Me.HeaderPanel.Size = New System.Drawing.Size(580, 108)
        Me.HeaderPanel.TabIndex = 3
        '
        'HeaderDescriptionLabel
        '
        Me.HeaderDescriptionLabel.BackColor = System.Drawing.Color.Transparent
        Me.HeaderDescriptionLabel.Location = New System.Drawing.Point(3, 24)
        Me.HeaderDescriptionLabel.Name = "lblHeaderDescription"
        Me.HeaderDescriptionLabel.Size = New System.Drawing.Size(525, 84)
        Me.HeaderDescriptionLabel.TabIndex = 2
        Me.HeaderDescriptionLabel.Text = "Label7"
        '
        'HeaderPictureBox
        '
        Me.HeaderPictureBox.BackColor = System.Drawing.Color.Transparent
        Me.HeaderPictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.HeaderPictureBox.Dock = System.Windows.Forms.DockStyle.Right
        Me.HeaderPictureBox.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.HeaderPictureBox.Location = New System.Drawing.Point(534, 0)
        Me.HeaderPictureBox.Name = "PictureBox1"
        Me.HeaderPictureBox.Size = New System.Drawing.Size(46, 108)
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
        Me.HeaderLabel.Size = New System.Drawing.Size(525, 20)
        Me.HeaderLabel.TabIndex = 1
        Me.HeaderLabel.Text = "Label6"
        '
        'EmptyPanel
        '
        Me.EmptyPanel.Controls.Add(Me.IntroLabel)
        Me.EmptyPanel.Controls.Add(Me.EmptyDetailsLabel)
        Me.EmptyPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmptyPanel.Location = New System.Drawing.Point(0, 0)
        Me.EmptyPanel.Name = "pnlEmpty"
        Me.EmptyPanel.Size = New System.Drawing.Size(580, 441)
        Me.EmptyPanel.TabIndex = 29
        '
        'IntroLabel
        '
        Me.IntroLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.IntroLabel.Location = New System.Drawing.Point(43, 26)
        Me.IntroLabel.Name = "Label1"
        Me.IntroLabel.Size = New System.Drawing.Size(381, 118)
        Me.IntroLabel.TabIndex = 8
        Me.IntroLabel.Text = "This wizard allows you to configure the following:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "1. Computer Enumeration" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "2. Domain Credentials"
        '
        'EmptyDetailsLabel
        '
        Me.EmptyDetailsLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EmptyDetailsLabel.Location = New System.Drawing.Point(19, 53)
        Me.EmptyDetailsLabel.Name = "lblemptydetails"
        Me.EmptyDetailsLabel.Size = New System.Drawing.Size(495, 40)
        Me.EmptyDetailsLabel.TabIndex = 0
        '
        'StartupGroupBox
        '
        Me.StartupGroupBox.Location = New System.Drawing.Point(3, 10)
        Me.StartupGroupBox.Name = "GroupBox5"
        Me.StartupGroupBox.Size = New System.Drawing.Size(587, 3)
        Me.StartupGroupBox.TabIndex = 6
        Me.StartupGroupBox.TabStop = False
        '
        'StartupCheckBox
        '
        Me.StartupCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.StartupCheckBox.Location = New System.Drawing.Point(3, 21)
        Me.StartupCheckBox.Name = "chkStartup"
        Me.StartupCheckBox.Size = New System.Drawing.Size(104, 24)
        Me.StartupCheckBox.TabIndex = 5
        Me.StartupCheckBox.Text = "Show at startup"
        Me.StartupCheckBox.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.Location = New System.Drawing.Point(496, 20)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 24)
        Me.CancelButton.TabIndex = 3
        Me.CancelButton.Text = "Clos&e"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'FinishButton
        '
        Me.FinishButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FinishButton.Location = New System.Drawing.Point(415, 21)
        Me.FinishButton.Name = "cmdFinish"
        Me.FinishButton.Size = New System.Drawing.Size(75, 24)
        Me.FinishButton.TabIndex = 2
        Me.FinishButton.Text = "Fini&sh"
        Me.FinishButton.UseVisualStyleBackColor = True
        '
        'NextButton
        '
        Me.NextButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NextButton.Location = New System.Drawing.Point(334, 20)
        Me.NextButton.Name = "cmdNext"
        Me.NextButton.Size = New System.Drawing.Size(75, 24)
        Me.NextButton.TabIndex = 1
        Me.NextButton.Text = "&Next >"
        Me.NextButton.UseVisualStyleBackColor = True
        '
        'BackButton
        '
        Me.BackButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BackButton.Location = New System.Drawing.Point(253, 20)
        Me.BackButton.Name = "cmdBack"
        Me.BackButton.Size = New System.Drawing.Size(75, 24)
        Me.BackButton.TabIndex = 0
        Me.BackButton.Text = "< Bac&k"
        Me.BackButton.UseVisualStyleBackColor = True
        '
        'HelpToolTip
        '
        Me.HelpToolTip.AutomaticDelay = 100
        Me.HelpToolTip.BackColor = System.Drawing.Color.AliceBlue
        Me.HelpToolTip.StripAmpersands = True
        Me.HelpToolTip.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.HelpToolTip.ToolTipTitle = "NTFS Security Auditor Settings"
        '
        'MainPanel
        '
        Me.MainPanel.Controls.Add(Me.ConnectionsPanel)
        Me.MainPanel.Controls.Add(Me.EnumerationPanel)
        Me.MainPanel.Controls.Add(Me.ButtonPanel)
        Me.MainPanel.Controls.Add(Me.SqlPanel)
        Me.MainPanel.Controls.Add(Me.ForestSettingsPanel)
        Me.MainPanel.Controls.Add(Me.HeaderSeparatorGroupBox)
        Me.MainPanel.Controls.Add(Me.HeaderPanel)
        Me.MainPanel.Controls.Add(Me.EmptyPanel)
        Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanel.Location = New System.Drawing.Point(0, 0)
        Me.MainPanel.Name = "Panel3"
        Me.MainPanel.Size = New System.Drawing.Size(580, 441)
        Me.MainPanel.TabIndex = 9
        '
        'EnumerationPanel
        '
        Me.EnumerationPanel.Controls.Add(Me.DaysLabel)
        Me.EnumerationPanel.Controls.Add(Me.IncludeLastlogonCheckBox)
        Me.EnumerationPanel.Controls.Add(Me.LastlogonDaysNumeric)
        Me.EnumerationPanel.Controls.Add(Me.AdDescriptionLabel)
        Me.EnumerationPanel.Controls.Add(Me.NetBrowserDescriptionLabel)
        Me.EnumerationPanel.Controls.Add(Me.NetBrowserRadio)
        Me.EnumerationPanel.Controls.Add(Me.AdRadio)
        Me.EnumerationPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EnumerationPanel.Location = New System.Drawing.Point(0, 113)
        Me.EnumerationPanel.Name = "pnlEnumeration"
        Me.EnumerationPanel.Size = New System.Drawing.Size(580, 279)
        Me.EnumerationPanel.TabIndex = 33
        '
        'DaysLabel
        '
        Me.DaysLabel.AutoSize = True
        Me.DaysLabel.Location = New System.Drawing.Point(406, 179)
        Me.DaysLabel.Name = "lblDays"
        Me.DaysLabel.Size = New System.Drawing.Size(32, 13)
        Me.DaysLabel.TabIndex = 7
        Me.DaysLabel.Text = "days "
        '
        'IncludeLastlogonCheckBox
        '
        Me.IncludeLastlogonCheckBox.AutoSize = True
        Me.IncludeLastlogonCheckBox.Checked = True
        Me.IncludeLastlogonCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.IncludeLastlogonCheckBox.Location = New System.Drawing.Point(77, 178)
        Me.IncludeLastlogonCheckBox.Name = "chkIncludeLastlogonFilterDate"
        Me.IncludeLastlogonCheckBox.Size = New System.Drawing.Size(284, 17)
        Me.IncludeLastlogonCheckBox.TabIndex = 5
        Me.IncludeLastlogonCheckBox.Text = "Enumerate computers that have been active in the last"
        Me.IncludeLastlogonCheckBox.UseVisualStyleBackColor = True
        '
        'LastlogonDaysNumeric
        '
        Me.LastlogonDaysNumeric.Location = New System.Drawing.Point(363, 177)
        Me.LastlogonDaysNumeric.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.LastlogonDaysNumeric.Name = "numLastlogonFilterDate"
        Me.LastlogonDaysNumeric.Size = New System.Drawing.Size(40, 20)
        Me.LastlogonDaysNumeric.TabIndex = 4
        Me.LastlogonDaysNumeric.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'AdDescriptionLabel
        '
        Me.AdDescriptionLabel.Location = New System.Drawing.Point(75, 138)
        Me.AdDescriptionLabel.Name = "lblADDesc"
        Me.AdDescriptionLabel.Size = New System.Drawing.Size(404, 40)
        Me.AdDescriptionLabel.TabIndex = 3
        Me.AdDescriptionLabel.Text = "Queries your Directory Server to enumerate its computers. This option requires Dom" & _
            "ain Administrator privilege to connect to your domain controller. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'NetBrowserDescriptionLabel
        '
        Me.NetBrowserDescriptionLabel.Location = New System.Drawing.Point(75, 46)
        Me.NetBrowserDescriptionLabel.Name = "lblNetBrowserDesc"
        Me.NetBrowserDescriptionLabel.Size = New System.Drawing.Size(403, 53)
        Me.NetBrowserDescriptionLabel.TabIndex = 2
        Me.NetBrowserDescriptionLabel.Text = resources.GetString("lblNetBrowserDesc.Text")
        '
        'NetBrowserRadio
        '
        Me.NetBrowserRadio.AutoSize = True
        Me.NetBrowserRadio.Location = New System.Drawing.Point(46, 25)
        Me.NetBrowserRadio.Name = "optNetBrowser"
        Me.NetBrowserRadio.Size = New System.Drawing.Size(172, 17)
        Me.NetBrowserRadio.TabIndex = 1
        Me.NetBrowserRadio.Text = "Use Computer Browser Service"
        Me.NetBrowserRadio.UseVisualStyleBackColor = True
        '
        'AdRadio
        '
        Me.AdRadio.AutoSize = True
        Me.AdRadio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AdRadio.Location = New System.Drawing.Point(46, 115)
        Me.AdRadio.Name = "optAD"
        Me.AdRadio.Size = New System.Drawing.Size(166, 17)
        Me.AdRadio.TabIndex = 0
        Me.AdRadio.Text = "Use Active Directory Services"
        Me.AdRadio.UseVisualStyleBackColor = True
        '
        'ConnectionsPanel
        '
        Me.ConnectionsPanel.Controls.Add(Me.ConnectionsGrid)
        Me.ConnectionsPanel.Controls.Add(Me.ConnectionsToolStrip)
        Me.ConnectionsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConnectionsPanel.Location = New System.Drawing.Point(0, 113)
        Me.ConnectionsPanel.Name = "pnlConMGR"
        Me.ConnectionsPanel.Size = New System.Drawing.Size(580, 279)
        Me.ConnectionsPanel.TabIndex = 32
        '
        'ConnectionsGrid
        '
        Me.ConnectionsGrid.AllowUserToAddRows = False
        Me.ConnectionsGrid.AllowUserToDeleteRows = False
        Me.ConnectionsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ConnectionsGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        Me.ConnectionsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ConnectionsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DomainNameColumn, Me.ForestNameColumn, Me.UserNameColumn, Me.PasswordColumn, Me.ConnectionStatusColumn})
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ConnectionsGrid.DefaultCellStyle = DataGridViewCellStyle3
        Me.ConnectionsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConnectionsGrid.Location = New System.Drawing.Point(0, 25)
        Me.ConnectionsGrid.MultiSelect = False
        Me.ConnectionsGrid.Name = "dgConnections"
        Me.ConnectionsGrid.ReadOnly = True
        Me.ConnectionsGrid.RowHeadersVisible = False
        Me.ConnectionsGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.ConnectionsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ConnectionsGrid.Size = New System.Drawing.Size(580, 254)
        Me.ConnectionsGrid.TabIndex = 121
        Me.ConnectionsGrid.TabStop = False
        '
        'DomainNameColumn
        '
        Me.DomainNameColumn.HeaderText = "Domain Name"
        Me.DomainNameColumn.Name = "DomainName"
        Me.DomainNameColumn.ReadOnly = True
        '
        'ForestNameColumn
        '
        Me.ForestNameColumn.HeaderText = "Forest Name"
        Me.ForestNameColumn.Name = "ForestName"
        Me.ForestNameColumn.ReadOnly = True
        '
        'UserNameColumn
        '
        Me.UserNameColumn.HeaderText = "User Name"
        Me.UserNameColumn.Name = "UserName"
        Me.UserNameColumn.ReadOnly = True
        '
        'PasswordColumn
        '
        Me.PasswordColumn.HeaderText = "Password"
        Me.PasswordColumn.Name = "Password"
        Me.PasswordColumn.ReadOnly = True
        Me.PasswordColumn.Visible = False
        '
        'ConnectionStatusColumn
        '
        Me.ConnectionStatusColumn.HeaderText = "Status"
        Me.ConnectionStatusColumn.Name = "ConnectionStatus"
        Me.ConnectionStatusColumn.ReadOnly = True
        '
        'ConnectionsToolStrip
        '
        Me.ConnectionsToolStrip.CanOverflow = False
        Me.ConnectionsToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ConnectionsToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.newconnection, Me.AddEditSeparator, Me.editconnection, Me.EditDeleteSeparator, Me.deleteconnection, Me.DeleteConnectSeparator, Me.ConnectButton, Me.ConnectAddForestSeparator, Me.AddForestDomainsButton, Me.RefreshConnectionsButton, Me.ConnectionsRefreshSeparator})
        Me.ConnectionsToolStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ConnectionsToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ConnectionsToolStrip.Name = "ConMgrOptions"
        Me.ConnectionsToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.ConnectionsToolStrip.Size = New System.Drawing.Size(580, 25)
        Me.ConnectionsToolStrip.TabIndex = 0
        Me.ConnectionsToolStrip.TabStop = True
        Me.ConnectionsToolStrip.Text = "ToolStrip1"
        '
        'newconnection
        '
        Me.newconnection.Image = CType(resources.GetObject("newconnection.Image"), System.Drawing.Image)
        Me.newconnection.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.newconnection.Name = "newconnection"
        Me.newconnection.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.newconnection.Size = New System.Drawing.Size(49, 22)
        Me.newconnection.Tag = "newconnection"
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
        Me.editconnection.Name = "editconnection"
        Me.editconnection.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.editconnection.Size = New System.Drawing.Size(47, 22)
        Me.editconnection.Tag = "editconnection"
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
        Me.deleteconnection.Name = "deleteconnection"
        Me.deleteconnection.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.deleteconnection.Size = New System.Drawing.Size(60, 22)
        Me.deleteconnection.Tag = "deleteconnection"
        Me.deleteconnection.Text = "Delete"
        '
        'DeleteConnectSeparator
        '
        Me.DeleteConnectSeparator.Name = "ToolStripSeparator4"
        Me.DeleteConnectSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'ConnectButton
        '
        Me.ConnectButton.Image = CType(resources.GetObject("Connect.Image"), System.Drawing.Image)
        Me.ConnectButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ConnectButton.Name = "Connect"
        Me.ConnectButton.Size = New System.Drawing.Size(72, 22)
        Me.ConnectButton.Tag = "Connect"
        Me.ConnectButton.Text = "Connect"
        '
        'ConnectAddForestSeparator
        '
        Me.ConnectAddForestSeparator.Name = "ToolStripSeparator1"
        Me.ConnectAddForestSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'AddForestDomainsButton
        '
        Me.AddForestDomainsButton.Image = CType(resources.GetObject("tsbAddForest.Image"), System.Drawing.Image)
        Me.AddForestDomainsButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AddForestDomainsButton.Name = "tsbAddForest"
        Me.AddForestDomainsButton.Size = New System.Drawing.Size(169, 22)
        Me.AddForestDomainsButton.Text = "Add domains from forest..."
        '
        'RefreshConnectionsButton
        '
        Me.RefreshConnectionsButton.Image = CType(resources.GetObject("RefreshConnections.Image"), System.Drawing.Image)
        Me.RefreshConnectionsButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RefreshConnectionsButton.Name = "RefreshConnections"
        Me.RefreshConnectionsButton.Size = New System.Drawing.Size(66, 22)
        Me.RefreshConnectionsButton.Tag = "refresh"
        Me.RefreshConnectionsButton.Text = "Refresh"
        Me.RefreshConnectionsButton.Visible = False
        '
        'ConnectionsRefreshSeparator
        '
        Me.ConnectionsRefreshSeparator.Name = "ToolStripSeparator5"
        Me.ConnectionsRefreshSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'ButtonPanel
        '
        Me.ButtonPanel.Controls.Add(Me.CancelButton)
        Me.ButtonPanel.Controls.Add(Me.StartupCheckBox)
        Me.ButtonPanel.Controls.Add(Me.FinishButton)
        Me.ButtonPanel.Controls.Add(Me.StartupGroupBox)
        Me.ButtonPanel.Controls.Add(Me.NextButton)
        Me.ButtonPanel.Controls.Add(Me.BackButton)
        Me.ButtonPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ButtonPanel.Location = New System.Drawing.Point(0, 392)
        Me.ButtonPanel.Name = "Panel4"
        Me.ButtonPanel.Size = New System.Drawing.Size(580, 49)
        Me.ButtonPanel.TabIndex = 0
        '
        'SqlPanel
        '
        Me.SqlPanel.Controls.Add(Me.SqlGroupBox)
        Me.SqlPanel.Controls.Add(Me.DatabaseOptionsPanel)
        Me.SqlPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SqlPanel.Location = New System.Drawing.Point(0, 113)
        Me.SqlPanel.Name = "pnlSQL"
        Me.SqlPanel.Size = New System.Drawing.Size(580, 328)
        Me.SqlPanel.TabIndex = 31
        '
        'SqlGroupBox
        '
        Me.SqlGroupBox.Controls.Add(Me.SqlPasswordTextBox)
        Me.SqlGroupBox.Controls.Add(Me.SqlUserNameComboBox)
        Me.SqlGroupBox.Controls.Add(Me.SqlPasswordLabel)
        Me.SqlGroupBox.Controls.Add(Me.SqlUserNameLabel)
        Me.SqlGroupBox.Controls.Add(Me.SqlAuthRadio)
        Me.SqlGroupBox.Controls.Add(Me.WindowsAuthRadio)
        Me.SqlGroupBox.Controls.Add(Me.AuthModeLabel)
        Me.SqlGroupBox.Controls.Add(Me.AuthModePictureBox)
        Me.SqlGroupBox.Controls.Add(Me.SqlServerGroupBox)
        Me.SqlGroupBox.Controls.Add(Me.SqlServerNameTextBox)
        Me.SqlGroupBox.Controls.Add(Me.SqlServerExampleLabel)
        Me.SqlGroupBox.Controls.Add(Me.SqlServerLabel)
        Me.SqlGroupBox.Location = New System.Drawing.Point(46, 61)
        Me.SqlGroupBox.Name = "GroupBox1"
        Me.SqlGroupBox.Size = New System.Drawing.Size(456, 214)
        Me.SqlGroupBox.TabIndex = 49
        Me.SqlGroupBox.TabStop = False
        '
        'SqlPasswordTextBox
        '
        Me.SqlPasswordTextBox.Location = New System.Drawing.Point(184, 188)
        Me.SqlPasswordTextBox.Name = "txtSQLPassword"
        Me.SqlPasswordTextBox.Size = New System.Drawing.Size(194, 20)
        Me.SqlPasswordTextBox.TabIndex = 59
        Me.SqlPasswordTextBox.UseSystemPasswordChar = True
        '
        'SqlUserNameComboBox
        '
        Me.SqlUserNameComboBox.FormattingEnabled = True
        Me.SqlUserNameComboBox.Location = New System.Drawing.Point(184, 157)
        Me.SqlUserNameComboBox.Name = "cboSQLUserName"
        Me.SqlUserNameComboBox.Size = New System.Drawing.Size(194, 21)
        Me.SqlUserNameComboBox.TabIndex = 58
        '
        'SqlPasswordLabel
        '
        Me.SqlPasswordLabel.AutoSize = True
        Me.SqlPasswordLabel.Location = New System.Drawing.Point(122, 191)
        Me.SqlPasswordLabel.Name = "Label4"
        Me.SqlPasswordLabel.Size = New System.Drawing.Size(56, 13)
        Me.SqlPasswordLabel.TabIndex = 57
        Me.SqlPasswordLabel.Text = "Password:"
        Me.SqlPasswordLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SqlUserNameLabel
        '
        Me.SqlUserNameLabel.AutoSize = True
        Me.SqlUserNameLabel.Location = New System.Drawing.Point(115, 160)
        Me.SqlUserNameLabel.Name = "Label3"
        Me.SqlUserNameLabel.Size = New System.Drawing.Size(63, 13)
        Me.SqlUserNameLabel.TabIndex = 56
        Me.SqlUserNameLabel.Text = "User Name:"
        Me.SqlUserNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SqlAuthRadio
        '
        Me.SqlAuthRadio.AutoSize = True
        Me.SqlAuthRadio.Location = New System.Drawing.Point(77, 124)
        Me.SqlAuthRadio.Name = "optSqlAuth"
        Me.SqlAuthRadio.Size = New System.Drawing.Size(151, 17)
        Me.SqlAuthRadio.TabIndex = 55
        Me.SqlAuthRadio.Text = "SQL Server Authentication"
        Me.SqlAuthRadio.UseVisualStyleBackColor = True
        '
        'WindowsAuthRadio
        '
        Me.WindowsAuthRadio.AutoSize = True
        Me.WindowsAuthRadio.Location = New System.Drawing.Point(77, 100)
        Me.WindowsAuthRadio.Name = "optWinAuth"
        Me.WindowsAuthRadio.Size = New System.Drawing.Size(263, 17)
        Me.WindowsAuthRadio.TabIndex = 54
        Me.WindowsAuthRadio.Text = "Windows Authentication (Currently logged on user)"
        Me.WindowsAuthRadio.UseVisualStyleBackColor = True
        '
        'AuthModeLabel
        '
        Me.AuthModeLabel.AutoSize = True
        Me.AuthModeLabel.Location = New System.Drawing.Point(55, 82)
        Me.AuthModeLabel.Name = "Label2"
        Me.AuthModeLabel.Size = New System.Drawing.Size(108, 13)
        Me.AuthModeLabel.TabIndex = 53
        Me.AuthModeLabel.Text = "Authentication Mode:"
        '
        'AuthModePictureBox
        '
        Me.AuthModePictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.AuthModePictureBox.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.AuthModePictureBox.Location = New System.Drawing.Point(33, 77)
        Me.AuthModePictureBox.Name = "PictureBox2"
        Me.AuthModePictureBox.Size = New System.Drawing.Size(16, 21)
        Me.AuthModePictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.AuthModePictureBox.TabIndex = 52
        Me.AuthModePictureBox.TabStop = False
        '
        'SqlServerGroupBox
        '
        Me.SqlServerGroupBox.Location = New System.Drawing.Point(32, 69)
        Me.SqlServerGroupBox.Name = "GroupBox2"
        Me.SqlServerGroupBox.Size = New System.Drawing.Size(377, 2)
        Me.SqlServerGroupBox.TabIndex = 51
        Me.SqlServerGroupBox.TabStop = False
        Me.SqlServerGroupBox.Text = "GroupBox2"
        '
        'SqlServerNameTextBox
        '
        Me.SqlServerNameTextBox.Location = New System.Drawing.Point(99, 26)
        Me.SqlServerNameTextBox.Name = "txtSQLSerName"
        Me.SqlServerNameTextBox.Size = New System.Drawing.Size(279, 20)
        Me.SqlServerNameTextBox.TabIndex = 50
        '
        'SqlServerExampleLabel
        '
        Me.SqlServerExampleLabel.AutoSize = True
        Me.SqlServerExampleLabel.Location = New System.Drawing.Point(103, 50)
        Me.SqlServerExampleLabel.Name = "lblsqleg"
        Me.SqlServerExampleLabel.Size = New System.Drawing.Size(96, 13)
        Me.SqlServerExampleLabel.TabIndex = 49
        Me.SqlServerExampleLabel.Text = "e.g., MSSQLSRV1"
        '
        'SqlServerLabel
        '
        Me.SqlServerLabel.AutoSize = True
        Me.SqlServerLabel.Location = New System.Drawing.Point(28, 29)
        Me.SqlServerLabel.Name = "lblSqlServer"
        Me.SqlServerLabel.Size = New System.Drawing.Size(65, 13)
        Me.SqlServerLabel.TabIndex = 48
        Me.SqlServerLabel.Text = "SQL Server:"
        Me.SqlServerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'DatabaseOptionsPanel
        '
        Me.DatabaseOptionsPanel.Controls.Add(Me.AccessDatabaseRadio)
        Me.DatabaseOptionsPanel.Controls.Add(Me.SqlDatabaseRadio)
        Me.DatabaseOptionsPanel.Location = New System.Drawing.Point(6, 3)
        Me.DatabaseOptionsPanel.Name = "Panel2"
        Me.DatabaseOptionsPanel.Size = New System.Drawing.Size(417, 55)
        Me.DatabaseOptionsPanel.TabIndex = 48
        '
        'AccessDatabaseRadio
        '
        Me.AccessDatabaseRadio.AutoSize = True
        Me.AccessDatabaseRadio.Location = New System.Drawing.Point(7, 10)
        Me.AccessDatabaseRadio.Name = "optMDBDatabase"
        Me.AccessDatabaseRadio.Size = New System.Drawing.Size(101, 17)
        Me.AccessDatabaseRadio.TabIndex = 13
        Me.AccessDatabaseRadio.Text = "Use MS Access"
        Me.AccessDatabaseRadio.UseVisualStyleBackColor = True
        '
        'SqlDatabaseRadio
        '
        Me.SqlDatabaseRadio.AutoSize = True
        Me.SqlDatabaseRadio.Location = New System.Drawing.Point(7, 34)
        Me.SqlDatabaseRadio.Name = "optSQLDatabase"
        Me.SqlDatabaseRadio.Size = New System.Drawing.Size(102, 17)
        Me.SqlDatabaseRadio.TabIndex = 14
        Me.SqlDatabaseRadio.Text = "Use SQL Server"
        Me.SqlDatabaseRadio.UseVisualStyleBackColor = True
        '
        'ForestSettingsPanel
        '
        Me.ForestSettingsPanel.Controls.Add(Me.ForestsGrid)
        Me.ForestSettingsPanel.Controls.Add(Me.ForestsToolStrip)
        Me.ForestSettingsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ForestSettingsPanel.Location = New System.Drawing.Point(0, 113)
        Me.ForestSettingsPanel.Name = "pnlForestSettings"
        Me.ForestSettingsPanel.Size = New System.Drawing.Size(580, 328)
        Me.ForestSettingsPanel.TabIndex = 30
        '
        'ForestsGrid
        '
        Me.ForestsGrid.AllowUserToAddRows = False
        Me.ForestsGrid.AllowUserToDeleteRows = False
        Me.ForestsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ForestsGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        Me.ForestsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ForestsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ForestsNameColumn, Me.ForestsDcNameColumn, Me.ForestsUserNameColumn, Me.ForestsPasswordColumn, Me.ForestsStatusColumn})
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ForestsGrid.DefaultCellStyle = DataGridViewCellStyle4
        Me.ForestsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ForestsGrid.Location = New System.Drawing.Point(0, 25)
        Me.ForestsGrid.MultiSelect = False
        Me.ForestsGrid.Name = "dgForest"
        Me.ForestsGrid.ReadOnly = True
        Me.ForestsGrid.RowHeadersVisible = False
        Me.ForestsGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.ForestsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ForestsGrid.Size = New System.Drawing.Size(580, 303)
        Me.ForestsGrid.TabIndex = 121
        Me.ForestsGrid.TabStop = False
        '
        'ForestsNameColumn
        '
        Me.ForestsNameColumn.HeaderText = "Forest Name"
        Me.ForestsNameColumn.Name = "ForestName1"
        Me.ForestsNameColumn.ReadOnly = True
        '
        'ForestsDcNameColumn
        '
        Me.ForestsDcNameColumn.HeaderText = "DC Name"
        Me.ForestsDcNameColumn.Name = "forestDCName"
        Me.ForestsDcNameColumn.ReadOnly = True
        '
        'ForestsUserNameColumn
        '
        Me.ForestsUserNameColumn.HeaderText = "User Name"
        Me.ForestsUserNameColumn.Name = "forestUserName"
        Me.ForestsUserNameColumn.ReadOnly = True
        '
        'ForestsPasswordColumn
        '
        Me.ForestsPasswordColumn.HeaderText = "Password"
        Me.ForestsPasswordColumn.Name = "forestPassword"
        Me.ForestsPasswordColumn.ReadOnly = True
        Me.ForestsPasswordColumn.Visible = False
        '
        'ForestsStatusColumn
        '
        Me.ForestsStatusColumn.HeaderText = "Status"
        Me.ForestsStatusColumn.Name = "forestConnectionStatus"
        Me.ForestsStatusColumn.ReadOnly = True
        '
        'ForestsToolStrip
        '
        Me.ForestsToolStrip.CanOverflow = False
        Me.ForestsToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ForestsToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.newforest, Me.ForestAddSeparator, Me.editForest, Me.ForestEditSeparator, Me.DeleteForest, Me.ForestDeleteSeparator, Me.RefreshForestButton, Me.ForestRefreshSeparator, Me.ConnectForestButton})
        Me.ForestsToolStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ForestsToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ForestsToolStrip.Name = "forestMGROptions"
        Me.ForestsToolStrip.Size = New System.Drawing.Size(580, 25)
        Me.ForestsToolStrip.TabIndex = 0
        Me.ForestsToolStrip.TabStop = True
        Me.ForestsToolStrip.Text = "ToolStrip1"
        '
        'newforest
        '
        Me.newforest.Image = CType(resources.GetObject("newforest.Image"), System.Drawing.Image)
        Me.newforest.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.newforest.Name = "newforest"
        Me.newforest.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.newforest.Size = New System.Drawing.Size(49, 22)
        Me.newforest.Tag = "newconnection"
        Me.newforest.Text = "Add"
        '
        'ForestAddSeparator
        '
        Me.ForestAddSeparator.Name = "ToolStripSeparator6"
        Me.ForestAddSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'editForest
        '
        Me.editForest.Image = CType(resources.GetObject("editForest.Image"), System.Drawing.Image)
        Me.editForest.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.editForest.Name = "editForest"
        Me.editForest.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.editForest.Size = New System.Drawing.Size(47, 22)
        Me.editForest.Tag = "editconnection"
        Me.editForest.Text = "Edit"
        '
        'ForestEditSeparator
        '
        Me.ForestEditSeparator.Name = "ToolStripSeparator7"
        Me.ForestEditSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'DeleteForest
        '
        Me.DeleteForest.Image = CType(resources.GetObject("DeleteForest.Image"), System.Drawing.Image)
        Me.DeleteForest.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.DeleteForest.Name = "DeleteForest"
        Me.DeleteForest.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.DeleteForest.Size = New System.Drawing.Size(60, 22)
        Me.DeleteForest.Tag = "deleteconnection"
        Me.DeleteForest.Text = "Delete"
        '
        'ForestDeleteSeparator
        '
        Me.ForestDeleteSeparator.Name = "ToolStripSeparator8"
        Me.ForestDeleteSeparator.Size = New System.Drawing.Size(6, 25)
        Me.ForestDeleteSeparator.Visible = False
        '
        'RefreshForestButton
        '
        Me.RefreshForestButton.Image = CType(resources.GetObject("RefreshForest.Image"), System.Drawing.Image)
        Me.RefreshForestButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RefreshForestButton.Name = "RefreshForest"
        Me.RefreshForestButton.Size = New System.Drawing.Size(66, 22)
        Me.RefreshForestButton.Tag = "refresh"
        Me.RefreshForestButton.Text = "Refresh"
        Me.RefreshForestButton.Visible = False
        '
        'ForestRefreshSeparator
        '
        Me.ForestRefreshSeparator.Name = "ToolStripSeparator9"
        Me.ForestRefreshSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'ConnectForestButton
        '
        Me.ConnectForestButton.Image = CType(resources.GetObject("ConnectForest.Image"), System.Drawing.Image)
        Me.ConnectForestButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ConnectForestButton.Name = "ConnectForest"
        Me.ConnectForestButton.Size = New System.Drawing.Size(72, 22)
        Me.ConnectForestButton.Tag = "Connect"
        Me.ConnectForestButton.Text = "Connect"
        '
        'frmStartupWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(580, 441)
        Me.Controls.Add(Me.MainPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmStartupWizard"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "NTFS Security Manager Configuration Wizard"
        Me.HeaderPanel.ResumeLayout(False)
        CType(Me.HeaderPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EmptyPanel.ResumeLayout(False)
        Me.MainPanel.ResumeLayout(False)
        Me.EnumerationPanel.ResumeLayout(False)
        Me.EnumerationPanel.PerformLayout()
        CType(Me.LastlogonDaysNumeric, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ConnectionsPanel.ResumeLayout(False)
        Me.ConnectionsPanel.PerformLayout()
        CType(Me.ConnectionsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ConnectionsToolStrip.ResumeLayout(False)
        Me.ConnectionsToolStrip.PerformLayout()
        Me.ButtonPanel.ResumeLayout(False)
        Me.SqlPanel.ResumeLayout(False)
        Me.SqlGroupBox.ResumeLayout(False)
        Me.SqlGroupBox.PerformLayout()
        CType(Me.AuthModePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DatabaseOptionsPanel.ResumeLayout(False)
        Me.DatabaseOptionsPanel.PerformLayout()
        Me.ForestSettingsPanel.ResumeLayout(False)
        Me.ForestSettingsPanel.PerformLayout()
        CType(Me.ForestsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ForestsToolStrip.ResumeLayout(False)
        Me.ForestsToolStrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents FinishButton As System.Windows.Forms.Button
    Friend WithEvents NextButton As System.Windows.Forms.Button
    Friend WithEvents BackButton As System.Windows.Forms.Button
    Friend WithEvents EmptyPanel As System.Windows.Forms.Panel
    Friend WithEvents EmptyDetailsLabel As System.Windows.Forms.Label
    Friend WithEvents HeaderPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents HeaderDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents HelpToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ValidationToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents HeaderSeparatorGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents StartupCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents StartupGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents IntroLabel As System.Windows.Forms.Label
    Friend WithEvents MainPanel As System.Windows.Forms.Panel
    Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents EnumerationPanel As System.Windows.Forms.Panel
    Friend WithEvents AdDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents NetBrowserDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents NetBrowserRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AdRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ConnectionsPanel As System.Windows.Forms.Panel
    Friend WithEvents ConnectionsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents DomainNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents UserNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PasswordColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnectionStatusColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnectionsToolStrip As System.Windows.Forms.ToolStrip
    Public WithEvents newconnection As System.Windows.Forms.ToolStripButton
    Friend WithEvents AddEditSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents editconnection As System.Windows.Forms.ToolStripButton
    Friend WithEvents EditDeleteSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents deleteconnection As System.Windows.Forms.ToolStripButton
    Friend WithEvents DeleteConnectSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ConnectButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ConnectAddForestSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AddForestDomainsButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RefreshConnectionsButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ConnectionsRefreshSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SqlPanel As System.Windows.Forms.Panel
    Friend WithEvents SqlGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents SqlPasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SqlUserNameComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents SqlPasswordLabel As System.Windows.Forms.Label
    Friend WithEvents SqlUserNameLabel As System.Windows.Forms.Label
    Friend WithEvents SqlAuthRadio As System.Windows.Forms.RadioButton
    Friend WithEvents WindowsAuthRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AuthModeLabel As System.Windows.Forms.Label
    Friend WithEvents AuthModePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents SqlServerGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents SqlServerNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SqlServerExampleLabel As System.Windows.Forms.Label
    Friend WithEvents SqlServerLabel As System.Windows.Forms.Label
    Friend WithEvents DatabaseOptionsPanel As System.Windows.Forms.Panel
    Friend WithEvents AccessDatabaseRadio As System.Windows.Forms.RadioButton
    Friend WithEvents SqlDatabaseRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ForestSettingsPanel As System.Windows.Forms.Panel
    Friend WithEvents ForestsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ForestsNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestsDcNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestsUserNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestsPasswordColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestsStatusColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestsToolStrip As System.Windows.Forms.ToolStrip
    Public WithEvents newforest As System.Windows.Forms.ToolStripButton
    Friend WithEvents ForestAddSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents editForest As System.Windows.Forms.ToolStripButton
    Friend WithEvents ForestEditSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents DeleteForest As System.Windows.Forms.ToolStripButton
    Friend WithEvents ForestDeleteSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RefreshForestButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ForestRefreshSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ConnectForestButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ButtonPanel As System.Windows.Forms.Panel
    Friend WithEvents LastlogonDaysNumeric As System.Windows.Forms.NumericUpDown
    Friend WithEvents IncludeLastlogonCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DaysLabel As System.Windows.Forms.Label
End Class
End Namespace
