Namespace NTFSManagerDomainScanner
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ServerSelection
    Inherits Pelvera.Windows.Application.UI.FormView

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ServerSelection))
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("PC01")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("DOMAINA", New System.Windows.Forms.TreeNode() {TreeNode1})
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("PC02")
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("PC03")
        Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("PC04")
        Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("DOMAINB", New System.Windows.Forms.TreeNode() {TreeNode3, TreeNode4, TreeNode5})
        Dim TreeNode7 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("DC1")
        Dim TreeNode8 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("DC2")
        Dim TreeNode9 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("WKS02")
        Dim TreeNode10 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("WKS21")
        Dim TreeNode11 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("WKS19")
        Dim TreeNode12 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("WKS04")
        Dim TreeNode13 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("WKS07")
        Dim TreeNode14 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("DOMAINC", New System.Windows.Forms.TreeNode() {TreeNode7, TreeNode8, TreeNode9, TreeNode10, TreeNode11, TreeNode12, TreeNode13})
        Me.ServersRadio = New System.Windows.Forms.RadioButton()
        Me.ProfileRadio = New System.Windows.Forms.RadioButton()
        Me.EnterpriseTree = New System.Windows.Forms.TreeView()
        Me.cboScanprofiles = New System.Windows.Forms.ComboBox()
        Me.NewProfileButton = New System.Windows.Forms.Button()
        Me.EditProfileButton = New System.Windows.Forms.Button()
        Me.HiddenSourceTree = New System.Windows.Forms.TreeView()
        Me.InfoToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ProfileNameLabel = New System.Windows.Forms.Label()
        Me.AddDomainsButton = New System.Windows.Forms.Button()
        Me.AddToolButton = New System.Windows.Forms.Button()
        Me.InfoButton = New System.Windows.Forms.Button()
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ServersRadio
        '
        Me.ServersRadio.AutoSize = True
        Me.ServersRadio.Checked = True
        Me.ServersRadio.Location = New System.Drawing.Point(13, 3)
        Me.ServersRadio.Name = "optServers"
        Me.ServersRadio.Size = New System.Drawing.Size(92, 17)
        Me.ServersRadio.TabIndex = 0
        Me.ServersRadio.TabStop = True
        Me.ServersRadio.Text = "Select servers"
        Me.ServersRadio.UseVisualStyleBackColor = True
        '
        'ProfileRadio
        '
        Me.ProfileRadio.AutoSize = True
        Me.ProfileRadio.Location = New System.Drawing.Point(13, 291)
        Me.ProfileRadio.Name = "optSelectProfile"
        Me.ProfileRadio.Size = New System.Drawing.Size(183, 17)
        Me.ProfileRadio.TabIndex = 1
        Me.ProfileRadio.TabStop = True
        Me.ProfileRadio.Text = "Select a Scan Profile (Computers)"
        Me.ProfileRadio.UseVisualStyleBackColor = True
        '
        'EnterpriseTree
        '
        Me.EnterpriseTree.CheckBoxes = True
        Me.EnterpriseTree.Location = New System.Drawing.Point(27, 46)
        Me.EnterpriseTree.Name = "tvwEnterprise"
        TreeNode1.Name = "Node1"
        TreeNode1.Text = "PC01"
        TreeNode2.Name = "Node0"
        TreeNode2.Text = "DOMAINA"
        TreeNode3.Name = "Node3"
        TreeNode3.Text = "PC02"
        TreeNode4.Name = "Node4"
        TreeNode4.Text = "PC03"
        TreeNode5.Name = "Node5"
        TreeNode5.Text = "PC04"
        TreeNode6.Name = "Node2"
        TreeNode6.Text = "DOMAINB"
        TreeNode7.Name = "Node7"
        TreeNode7.Text = "DC1"
        TreeNode8.Name = "Node8"
        TreeNode8.Text = "DC2"
        TreeNode9.Name = "Node9"
        TreeNode9.Text = "WKS02"
        TreeNode10.Name = "Node12"
        TreeNode10.Text = "WKS21"
        TreeNode11.Name = "Node13"
        TreeNode11.Text = "WKS19"
        TreeNode12.Name = "Node14"
        TreeNode12.Text = "WKS04"
        TreeNode13.Name = "Node15"
        TreeNode13.Text = "WKS07"
        TreeNode14.Name = "Node6"
        TreeNode14.Text = "DOMAINC"
        Me.EnterpriseTree.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode2, TreeNode6, TreeNode14})
        Me.EnterpriseTree.Size = New System.Drawing.Size(327, 239)
        Me.EnterpriseTree.TabIndex = 2
        '
        'cboScanprofiles
        '
        Me.cboScanprofiles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboScanprofiles.FormattingEnabled = True
        Me.cboScanprofiles.Items.AddRange(New Object() {"TEST1", "TEST2", "TEST3", "TEST4"})
        Me.cboScanprofiles.Location = New System.Drawing.Point(112, 312)
        Me.cboScanprofiles.Name = "cboScanprofiles"
        Me.cboScanprofiles.Size = New System.Drawing.Size(242, 21)
        Me.cboScanprofiles.TabIndex = 3
        '
        'NewProfileButton
        '
        Me.NewProfileButton.Image = CType(resources.GetObject("cmdNewProfile.Image"), System.Drawing.Image)
        Me.NewProfileButton.Location = New System.Drawing.Point(489, 291)
        Me.NewProfileButton.Name = "cmdNewProfile"
        Me.NewProfileButton.Size = New System.Drawing.Size(35, 23)
        Me.NewProfileButton.TabIndex = 4
        Me.InfoToolTip.SetToolTip(Me.NewProfileButton, "New Profile")
        Me.NewProfileButton.UseVisualStyleBackColor = True
        Me.NewProfileButton.Visible = False
        '
        'EditProfileButton
        '
        Me.EditProfileButton.Image = CType(resources.GetObject("cmdEditProfile.Image"), System.Drawing.Image)
        Me.EditProfileButton.Location = New System.Drawing.Point(530, 291)
        Me.EditProfileButton.Name = "cmdEditProfile"
        Me.EditProfileButton.Size = New System.Drawing.Size(31, 23)
        Me.EditProfileButton.TabIndex = 5
        Me.InfoToolTip.SetToolTip(Me.EditProfileButton, "Edit Profile")
        Me.EditProfileButton.UseVisualStyleBackColor = True
        Me.EditProfileButton.Visible = False
        '
        'HiddenSourceTree
        '
        Me.HiddenSourceTree.Location = New System.Drawing.Point(437, 81)
        Me.HiddenSourceTree.Name = "tvwHiddenSource"
        Me.HiddenSourceTree.Size = New System.Drawing.Size(10, 10)
        Me.HiddenSourceTree.TabIndex = 6
        Me.HiddenSourceTree.Visible = False
        '
        'ProfileNameLabel
        '
        Me.ProfileNameLabel.AutoSize = True
        Me.ProfileNameLabel.Location = New System.Drawing.Point(35, 315)
        Me.ProfileNameLabel.Name = "lblProfileName"
        Me.ProfileNameLabel.Size = New System.Drawing.Size(70, 13)
        Me.ProfileNameLabel.TabIndex = 7
        Me.ProfileNameLabel.Text = "Profile Name:"
        Me.ProfileNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'AddDomainsButton
        '
        Me.AddDomainsButton.Image = CType(resources.GetObject("cmdNewContext.Image"), System.Drawing.Image)
        Me.AddDomainsButton.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.AddDomainsButton.Location = New System.Drawing.Point(437, 39)
        Me.AddDomainsButton.Name = "cmdNewContext"
        Me.AddDomainsButton.Size = New System.Drawing.Size(10, 10)
        Me.AddDomainsButton.TabIndex = 8
        Me.AddDomainsButton.Text = "Add Domains"
        Me.AddDomainsButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AddDomainsButton.UseVisualStyleBackColor = True
        Me.AddDomainsButton.Visible = False
        '
        'AddToolButton
        '
        Me.AddToolButton.Image = CType(resources.GetObject("tspAdd.Image"), System.Drawing.Image)
        Me.AddToolButton.Location = New System.Drawing.Point(260, 17)
        Me.AddToolButton.Name = "tspAdd"
        Me.AddToolButton.Size = New System.Drawing.Size(94, 23)
        Me.AddToolButton.TabIndex = 9
        Me.AddToolButton.Text = "Add Domains"
        Me.AddToolButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AddToolButton.UseVisualStyleBackColor = True
        '
        'InfoButton
        '
        Me.InfoButton.BackColor = System.Drawing.Color.Transparent
        Me.InfoButton.Image = CType(resources.GetObject("cmdInfo.Image"), System.Drawing.Image)
        Me.InfoButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.InfoButton.Location = New System.Drawing.Point(360, 312)
        Me.InfoButton.Name = "cmdInfo"
        Me.InfoButton.Size = New System.Drawing.Size(27, 23)
        Me.InfoButton.TabIndex = 107
        Me.InfoButton.UseVisualStyleBackColor = False
        '
        'ServerSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.InfoButton)
        Me.Controls.Add(Me.AddToolButton)
        Me.Controls.Add(Me.AddDomainsButton)
        Me.Controls.Add(Me.ProfileNameLabel)
        Me.Controls.Add(Me.HiddenSourceTree)
        Me.Controls.Add(Me.EditProfileButton)
        Me.Controls.Add(Me.NewProfileButton)
        Me.Controls.Add(Me.cboScanprofiles)
        Me.Controls.Add(Me.EnterpriseTree)
        Me.Controls.Add(Me.ProfileRadio)
        Me.Controls.Add(Me.ServersRadio)
        Me.Description = "Select servers or a Scan Profile (Computers) to retrieve available users and grou" & _
            "ps."
        Me.Name = "ServerSelection"
        Me.Size = New System.Drawing.Size(621, 356)
        Me.Title = "Select servers to view Users and Groups"
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ServersRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ProfileRadio As System.Windows.Forms.RadioButton
    Friend WithEvents EnterpriseTree As System.Windows.Forms.TreeView
    Friend WithEvents NewProfileButton As System.Windows.Forms.Button
    Friend WithEvents EditProfileButton As System.Windows.Forms.Button
    Friend WithEvents HiddenSourceTree As System.Windows.Forms.TreeView
    Friend WithEvents InfoToolTip As System.Windows.Forms.ToolTip
    Public WithEvents cboScanprofiles As System.Windows.Forms.ComboBox
    Friend WithEvents ProfileNameLabel As System.Windows.Forms.Label
    Friend WithEvents AddDomainsButton As System.Windows.Forms.Button
    Friend WithEvents AddToolButton As System.Windows.Forms.Button
    Friend WithEvents InfoButton As System.Windows.Forms.Button

End Class
End Namespace
