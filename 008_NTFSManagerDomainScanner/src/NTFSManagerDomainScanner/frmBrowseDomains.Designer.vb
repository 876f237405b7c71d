Namespace NTFSManagerDomainScanner
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBrowseDomains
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBrowseDomains))
        Me.RootContainer = New System.Windows.Forms.SplitContainer()
        Me.TopDivider = New System.Windows.Forms.GroupBox()
        Me.BottomDivider = New System.Windows.Forms.GroupBox()
        Me.RefreshButton = New System.Windows.Forms.Button()
        Me.DescriptionPanel = New System.Windows.Forms.Panel()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.DomainsToolStrip = New System.Windows.Forms.ToolStrip()
        Me.AddDomainButton = New System.Windows.Forms.ToolStripButton()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.TreePanel = New System.Windows.Forms.Panel()
        Me.DomainsTreeView = New System.Windows.Forms.TreeView()
        Me.AdsiRadioButton = New System.Windows.Forms.RadioButton()
        Me.BrowserServiceRadioButton = New System.Windows.Forms.RadioButton()
        Me.img16by16 = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.RootContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RootContainer.Panel2.SuspendLayout()
        Me.RootContainer.SuspendLayout()
        Me.DescriptionPanel.SuspendLayout()
        Me.DomainsToolStrip.SuspendLayout()
        Me.TreePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'RootContainer
        '
        Me.RootContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RootContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.RootContainer.Location = New System.Drawing.Point(0, 0)
        Me.RootContainer.Name = "RootContainer"
        Me.RootContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.RootContainer.Panel1Collapsed = True
        '
        'RootContainer.Panel2
        '
        Me.RootContainer.Panel2.Controls.Add(Me.TopDivider)
        Me.RootContainer.Panel2.Controls.Add(Me.BottomDivider)
        Me.RootContainer.Panel2.Controls.Add(Me.RefreshButton)
        Me.RootContainer.Panel2.Controls.Add(Me.DescriptionPanel)
        Me.RootContainer.Panel2.Controls.Add(Me.DomainsToolStrip)
        Me.RootContainer.Panel2.Controls.Add(Me.OkButton)
        Me.RootContainer.Panel2.Controls.Add(Me.CancelButton)
        Me.RootContainer.Panel2.Controls.Add(Me.TreePanel)
        Me.RootContainer.Panel2.Controls.Add(Me.AdsiRadioButton)
        Me.RootContainer.Panel2.Controls.Add(Me.BrowserServiceRadioButton)
        Me.RootContainer.Size = New System.Drawing.Size(350, 354)
        Me.RootContainer.SplitterDistance = 30
        Me.RootContainer.TabIndex = 0
        '
        'TopDivider
        '
        Me.TopDivider.Location = New System.Drawing.Point(3, 39)
        Me.TopDivider.Name = "GroupBox2"
        Me.TopDivider.Size = New System.Drawing.Size(352, 3)
        Me.TopDivider.TabIndex = 6
        Me.TopDivider.TabStop = False
        '
        'BottomDivider
        '
        Me.BottomDivider.Location = New System.Drawing.Point(3, 319)
        Me.BottomDivider.Name = "GroupBox1"
        Me.BottomDivider.Size = New System.Drawing.Size(352, 3)
        Me.BottomDivider.TabIndex = 5
        Me.BottomDivider.TabStop = False
        '
        'RefreshButton
        '
        Me.RefreshButton.Location = New System.Drawing.Point(273, 74)
        Me.RefreshButton.Name = "cmdRefresh"
        Me.RefreshButton.Size = New System.Drawing.Size(74, 20)
        Me.RefreshButton.TabIndex = 2
        Me.RefreshButton.Text = "Refresh"
        Me.RefreshButton.UseVisualStyleBackColor = True
        '
        'DescriptionPanel
        '
        Me.DescriptionPanel.Controls.Add(Me.DescriptionLabel)
        Me.DescriptionPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionPanel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionPanel.Name = "pnlDescription"
        Me.DescriptionPanel.Size = New System.Drawing.Size(350, 34)
        Me.DescriptionPanel.TabIndex = 4
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DescriptionLabel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionLabel.Name = "lblDescription"
        Me.DescriptionLabel.Size = New System.Drawing.Size(350, 34)
        Me.DescriptionLabel.TabIndex = 0
        Me.DescriptionLabel.Text = "Select either Browser Service or ADSI for enumerating domains in network. Click R" & _
            "efresh for loading the domains for the selected option."
        '
        'DomainsToolStrip
        '
        Me.DomainsToolStrip.AutoSize = False
        Me.DomainsToolStrip.CanOverflow = False
        Me.DomainsToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.DomainsToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.DomainsToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddDomainButton})
        Me.DomainsToolStrip.Location = New System.Drawing.Point(263, 48)
        Me.DomainsToolStrip.Name = "tsDomains"
        Me.DomainsToolStrip.Size = New System.Drawing.Size(84, 20)
        Me.DomainsToolStrip.TabIndex = 1
        Me.DomainsToolStrip.Text = "ToolStrip1"
        '
        'AddDomainButton
        '
        Me.AddDomainButton.Image = CType(resources.GetObject("tsbAddDomain.Image"), System.Drawing.Image)
        Me.AddDomainButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AddDomainButton.Name = "tsbAddDomain"
        Me.AddDomainButton.Size = New System.Drawing.Size(99, 17)
        Me.AddDomainButton.Text = "Add Domains"
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(192, 328)
        Me.OkButton.Name = "cmdOK"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 1
        Me.OkButton.Text = "OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(273, 328)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 2
        Me.CancelButton.Text = "Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'TreePanel
        '
        Me.TreePanel.Controls.Add(Me.DomainsTreeView)
        Me.TreePanel.Location = New System.Drawing.Point(12, 74)
        Me.TreePanel.Name = "Panel1"
        Me.TreePanel.Size = New System.Drawing.Size(255, 238)
        Me.TreePanel.TabIndex = 3
        '
        'DomainsTreeView
        '
        Me.DomainsTreeView.CheckBoxes = True
        Me.DomainsTreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DomainsTreeView.Location = New System.Drawing.Point(0, 0)
        Me.DomainsTreeView.Name = "trvDomains"
        Me.DomainsTreeView.Size = New System.Drawing.Size(255, 238)
        Me.DomainsTreeView.TabIndex = 0
        '
        'AdsiRadioButton
        '
        Me.AdsiRadioButton.AutoSize = True
        Me.AdsiRadioButton.Location = New System.Drawing.Point(160, 49)
        Me.AdsiRadioButton.Name = "optADSI"
        Me.AdsiRadioButton.Size = New System.Drawing.Size(72, 17)
        Me.AdsiRadioButton.TabIndex = 1
        Me.AdsiRadioButton.Text = "Use ADSI"
        Me.AdsiRadioButton.UseVisualStyleBackColor = True
        '
        'BrowserServiceRadioButton
        '
        Me.BrowserServiceRadioButton.AutoSize = True
        Me.BrowserServiceRadioButton.Checked = True
        Me.BrowserServiceRadioButton.Location = New System.Drawing.Point(12, 49)
        Me.BrowserServiceRadioButton.Name = "optBrowserService"
        Me.BrowserServiceRadioButton.Size = New System.Drawing.Size(124, 17)
        Me.BrowserServiceRadioButton.TabIndex = 0
        Me.BrowserServiceRadioButton.TabStop = True
        Me.BrowserServiceRadioButton.Text = "Use Browser Service"
        Me.BrowserServiceRadioButton.UseVisualStyleBackColor = True
        '
        'img16by16
        '
        Me.img16by16.ImageStream = CType(resources.GetObject("img16by16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.img16by16.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.img16by16.Images.SetKeyName(0, "computers")
        Me.img16by16.Images.SetKeyName(1, "net")
        '
        'frmBrowseDomains
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(350, 354)
        Me.Controls.Add(Me.RootContainer)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBrowseDomains"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Browse Domains"
        Me.RootContainer.Panel2.ResumeLayout(False)
        Me.RootContainer.Panel2.PerformLayout()
        CType(Me.RootContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RootContainer.ResumeLayout(False)
        Me.DescriptionPanel.ResumeLayout(False)
        Me.DomainsToolStrip.ResumeLayout(False)
        Me.DomainsToolStrip.PerformLayout()
        Me.TreePanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RootContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents RefreshButton As System.Windows.Forms.Button
    Friend WithEvents AdsiRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents BrowserServiceRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents TreePanel As System.Windows.Forms.Panel
    Friend WithEvents DomainsTreeView As System.Windows.Forms.TreeView
    Friend WithEvents DomainsToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents AddDomainButton As System.Windows.Forms.ToolStripButton
    Public WithEvents img16by16 As System.Windows.Forms.ImageList
    Friend WithEvents DescriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents BottomDivider As System.Windows.Forms.GroupBox
    Friend WithEvents TopDivider As System.Windows.Forms.GroupBox
End Class
End Namespace
