<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConnectionManager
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConnectionManager))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.CmdOK = New System.Windows.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.OptionsStrip = New System.Windows.Forms.ToolStrip()
        Me.NewConnection = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.EditConnection = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.DeleteConnection = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbConnect = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbAddForest = New System.Windows.Forms.ToolStripButton()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.dgConnectEntries = New System.Windows.Forms.DataGridView()
        Me.DomainName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.UserName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Password = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnectionStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.OptionsStrip.SuspendLayout()
        CType(Me.dgConnectEntries, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdCancel)
        Me.GroupBox1.Controls.Add(Me.CmdOK)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox1.Location = New System.Drawing.Point(0, 325)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(550, 42)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(472, 12)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 24)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "&Close"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'CmdOK
        '
        Me.CmdOK.Location = New System.Drawing.Point(391, 13)
        Me.CmdOK.Name = "CmdOK"
        Me.CmdOK.Size = New System.Drawing.Size(75, 24)
        Me.CmdOK.TabIndex = 0
        Me.CmdOK.Text = "C&onnect"
        Me.CmdOK.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupBox2)
        Me.SplitContainer1.Panel1.Controls.Add(Me.lblDescription)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)
        Me.SplitContainer1.Size = New System.Drawing.Size(550, 325)
        Me.SplitContainer1.SplitterDistance = 94
        Me.SplitContainer1.TabIndex = 2
        '
        'GroupBox2
        '
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox2.Location = New System.Drawing.Point(0, 91)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(550, 3)
        Me.GroupBox2.TabIndex = 4
        Me.GroupBox2.TabStop = False
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.SystemColors.Window
        Me.lblDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDescription.Location = New System.Drawing.Point(0, 0)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(550, 94)
        Me.lblDescription.TabIndex = 2
        Me.lblDescription.Text = resources.GetString("lblDescription.Text")
        '
        'SplitContainer2
        '
        Me.SplitContainer2.IsSplitterFixed = True
        Me.SplitContainer2.Location = New System.Drawing.Point(6, -1)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.OptionsStrip)
        Me.SplitContainer2.Panel1.Controls.Add(Me.TabControl1)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.dgConnectEntries)
        Me.SplitContainer2.Size = New System.Drawing.Size(541, 271)
        Me.SplitContainer2.SplitterDistance = 29
        Me.SplitContainer2.SplitterWidth = 1
        Me.SplitContainer2.TabIndex = 0
        '
        'OptionsStrip
        '
        Me.OptionsStrip.AutoSize = False
        Me.OptionsStrip.CanOverflow = False
        Me.OptionsStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.OptionsStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.OptionsStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewConnection, Me.ToolStripSeparator4, Me.EditConnection, Me.ToolStripSeparator1, Me.DeleteConnection, Me.ToolStripSeparator2, Me.tsbConnect, Me.ToolStripSeparator3, Me.tsbAddForest})
        Me.OptionsStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.OptionsStrip.Location = New System.Drawing.Point(3, 1)
        Me.OptionsStrip.Name = "OptionsStrip"
        Me.OptionsStrip.Size = New System.Drawing.Size(287, 26)
        Me.OptionsStrip.TabIndex = 0
        Me.OptionsStrip.Text = "ToolStrip1"
        '
        'NewConnection
        '
        Me.NewConnection.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.NewConnection.Image = CType(resources.GetObject("NewConnection.Image"), System.Drawing.Image)
        Me.NewConnection.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.NewConnection.Name = "NewConnection"
        Me.NewConnection.Size = New System.Drawing.Size(23, 23)
        Me.NewConnection.Tag = "newconnection"
        Me.NewConnection.Text = "ToolStripButton1"
        Me.NewConnection.ToolTipText = "New Connection"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 26)
        '
        'EditConnection
        '
        Me.EditConnection.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.EditConnection.Image = CType(resources.GetObject("EditConnection.Image"), System.Drawing.Image)
        Me.EditConnection.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.EditConnection.Name = "EditConnection"
        Me.EditConnection.Size = New System.Drawing.Size(23, 23)
        Me.EditConnection.Tag = "editconnection"
        Me.EditConnection.Text = "ToolStripButton2"
        Me.EditConnection.ToolTipText = "Edit Connection"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 26)
        '
        'DeleteConnection
        '
        Me.DeleteConnection.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.DeleteConnection.Image = CType(resources.GetObject("DeleteConnection.Image"), System.Drawing.Image)
        Me.DeleteConnection.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.DeleteConnection.Name = "DeleteConnection"
        Me.DeleteConnection.Size = New System.Drawing.Size(23, 23)
        Me.DeleteConnection.Tag = "deleteconnection"
        Me.DeleteConnection.ToolTipText = "Delete Connection"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 26)
        '
        'tsbConnect
        '
        Me.tsbConnect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbConnect.Image = CType(resources.GetObject("tsbConnect.Image"), System.Drawing.Image)
        Me.tsbConnect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbConnect.Name = "tsbConnect"
        Me.tsbConnect.Size = New System.Drawing.Size(23, 23)
        Me.tsbConnect.Text = "Connect"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 26)
        '
        'tsbAddForest
        '
        Me.tsbAddForest.Image = CType(resources.GetObject("tsbAddForest.Image"), System.Drawing.Image)
        Me.tsbAddForest.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbAddForest.Name = "tsbAddForest"
        Me.tsbAddForest.Size = New System.Drawing.Size(157, 23)
        Me.tsbAddForest.Text = "Add domains from forest..."
        '
        'TabControl1
        '
        Me.TabControl1.Location = New System.Drawing.Point(296, 43)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(47, 10)
        Me.TabControl1.TabIndex = 3
        '
        'dgConnectEntries
        '
        Me.dgConnectEntries.AllowUserToAddRows = False
        Me.dgConnectEntries.AllowUserToDeleteRows = False
        Me.dgConnectEntries.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgConnectEntries.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        Me.dgConnectEntries.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgConnectEntries.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DomainName, Me.ForestName, Me.UserName, Me.Password, Me.ConnectionStatus})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgConnectEntries.DefaultCellStyle = DataGridViewCellStyle1
        Me.dgConnectEntries.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgConnectEntries.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.dgConnectEntries.Location = New System.Drawing.Point(0, 0)
        Me.dgConnectEntries.MultiSelect = False
        Me.dgConnectEntries.Name = "dgConnectEntries"
        Me.dgConnectEntries.ReadOnly = True
        Me.dgConnectEntries.RowHeadersVisible = False
        Me.dgConnectEntries.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.dgConnectEntries.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgConnectEntries.Size = New System.Drawing.Size(541, 241)
        Me.dgConnectEntries.StandardTab = True
        Me.dgConnectEntries.TabIndex = 0
        '
        'DomainName
        '
        Me.DomainName.HeaderText = "Domain Name"
        Me.DomainName.Name = "DomainName"
        Me.DomainName.ReadOnly = True
        '
        'ForestName
        '
        Me.ForestName.HeaderText = "Forest Name"
        Me.ForestName.Name = "ForestName"
        Me.ForestName.ReadOnly = True
        '
        'UserName
        '
        Me.UserName.HeaderText = "User Name"
        Me.UserName.Name = "UserName"
        Me.UserName.ReadOnly = True
        '
        'Password
        '
        Me.Password.HeaderText = "Password"
        Me.Password.Name = "Password"
        Me.Password.ReadOnly = True
        Me.Password.Visible = False
        '
        'ConnectionStatus
        '
        Me.ConnectionStatus.HeaderText = "Status"
        Me.ConnectionStatus.Name = "ConnectionStatus"
        Me.ConnectionStatus.ReadOnly = True
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "t")
        '
        'frmConnectionManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(550, 367)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.GroupBox1)
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConnectionManager"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Domain Credentials"
        Me.GroupBox1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.ResumeLayout(False)
        Me.OptionsStrip.ResumeLayout(False)
        Me.OptionsStrip.PerformLayout()
        CType(Me.dgConnectEntries, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents CmdOK As System.Windows.Forms.Button
    Public WithEvents OptionsStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents NewConnection As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents EditConnection As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DeleteConnection As System.Windows.Forms.ToolStripButton
    Friend WithEvents dgConnectEntries As System.Windows.Forms.DataGridView
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tsbConnect As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbAddForest As System.Windows.Forms.ToolStripButton
    Friend WithEvents DomainName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents UserName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Password As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnectionStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
End Class
