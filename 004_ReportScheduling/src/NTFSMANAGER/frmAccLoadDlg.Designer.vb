Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAccLoadDlg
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAccLoadDlg))
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.HintLabel = New System.Windows.Forms.Label()
        Me.tvwUserListServers = New System.Windows.Forms.TreeView()
        Me.DescriptionPanel = New System.Windows.Forms.Panel()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.TopGroupBox = New System.Windows.Forms.GroupBox()
        Me.SearchGroupBox = New System.Windows.Forms.GroupBox()
        Me.FindLabel = New System.Windows.Forms.Label()
        Me.SearchBox = New System.Windows.Forms.TextBox()
        Me.FindButton = New System.Windows.Forms.Button()
        Me.ClearButton = New System.Windows.Forms.Button()
        Me.AddDomainsButton = New System.Windows.Forms.Button()
        Me.DescriptionPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OkButton.Location = New System.Drawing.Point(341, 321)
        Me.OkButton.Name = "cmdOK"
        Me.OkButton.Size = New System.Drawing.Size(64, 23)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = "&OK"
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(412, 321)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(65, 23)
        Me.CancelButton.TabIndex = 1
        Me.CancelButton.Text = "&Cancel"
        '
        'HintLabel
        '
        Me.HintLabel.AutoSize = True
        Me.HintLabel.Location = New System.Drawing.Point(12, 41)
        Me.HintLabel.Name = "Label5"
        Me.HintLabel.Size = New System.Drawing.Size(0, 13)
        Me.HintLabel.TabIndex = 110
        '
        'tvwUserListServers
        '
        Me.tvwUserListServers.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwUserListServers.HideSelection = False
        Me.tvwUserListServers.Indent = 24
        Me.tvwUserListServers.ItemHeight = 20
        Me.tvwUserListServers.Location = New System.Drawing.Point(7, 77)
        Me.tvwUserListServers.Name = "tvwUserListServers"
        Me.tvwUserListServers.Size = New System.Drawing.Size(470, 226)
        Me.tvwUserListServers.TabIndex = 107
        '
        'DescriptionPanel
        '
        Me.DescriptionPanel.BackColor = System.Drawing.SystemColors.Window
        Me.DescriptionPanel.Controls.Add(Me.DescriptionLabel)
        Me.DescriptionPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionPanel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionPanel.Name = "pnldescription"
        Me.DescriptionPanel.Size = New System.Drawing.Size(481, 38)
        Me.DescriptionPanel.TabIndex = 111
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Location = New System.Drawing.Point(4, 5)
        Me.DescriptionLabel.Name = "Label2"
        Me.DescriptionLabel.Size = New System.Drawing.Size(461, 21)
        Me.DescriptionLabel.TabIndex = 1
        Me.DescriptionLabel.Text = "View and Select Accounts (Users/Groups) available from computers displayed below." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'TopGroupBox
        '
        Me.TopGroupBox.Location = New System.Drawing.Point(0, 41)
        Me.TopGroupBox.Name = "GroupBox2"
        Me.TopGroupBox.Size = New System.Drawing.Size(555, 3)
        Me.TopGroupBox.TabIndex = 113
        Me.TopGroupBox.TabStop = False
        Me.TopGroupBox.Text = "GroupBox2"
        '
        'SearchGroupBox
        '
        Me.SearchGroupBox.Location = New System.Drawing.Point(0, 308)
        Me.SearchGroupBox.Name = "GroupBox1"
        Me.SearchGroupBox.Size = New System.Drawing.Size(555, 3)
        Me.SearchGroupBox.TabIndex = 114
        Me.SearchGroupBox.TabStop = False
        Me.SearchGroupBox.Text = "GroupBox1"
        '
        'FindLabel
        '
        Me.FindLabel.AutoSize = True
        Me.FindLabel.Location = New System.Drawing.Point(15, 324)
        Me.FindLabel.Name = "Label1"
        Me.FindLabel.Size = New System.Drawing.Size(30, 13)
        Me.FindLabel.TabIndex = 115
        Me.FindLabel.Text = "Find:"
        '
        'SearchBox
        '
        Me.SearchBox.Location = New System.Drawing.Point(51, 321)
        Me.SearchBox.Name = "txtSearch"
        Me.SearchBox.Size = New System.Drawing.Size(154, 20)
        Me.SearchBox.TabIndex = 116
        '
        'FindButton
        '
        Me.FindButton.Image = CType(resources.GetObject("cmdFind.Image"), System.Drawing.Image)
        Me.FindButton.Location = New System.Drawing.Point(211, 315)
        Me.FindButton.Name = "cmdFind"
        Me.FindButton.Size = New System.Drawing.Size(32, 29)
        Me.FindButton.TabIndex = 117
        Me.FindButton.UseVisualStyleBackColor = True
        '
        'ClearButton
        '
        Me.ClearButton.Location = New System.Drawing.Point(248, 321)
        Me.ClearButton.Name = "cmdClear"
        Me.ClearButton.Size = New System.Drawing.Size(44, 23)
        Me.ClearButton.TabIndex = 118
        Me.ClearButton.Text = "Cl&ear"
        Me.ClearButton.UseVisualStyleBackColor = True
        '
        'AddDomainsButton
        '
        Me.AddDomainsButton.Image = CType(resources.GetObject("tsAdd.Image"), System.Drawing.Image)
        Me.AddDomainsButton.Location = New System.Drawing.Point(377, 51)
        Me.AddDomainsButton.Name = "tsAdd"
        Me.AddDomainsButton.Size = New System.Drawing.Size(100, 23)
        Me.AddDomainsButton.TabIndex = 121
        Me.AddDomainsButton.Text = "Add &Domains"
        Me.AddDomainsButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AddDomainsButton.UseVisualStyleBackColor = True
        '
        'frmAccLoadDlg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(481, 347)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.AddDomainsButton)
        Me.Controls.Add(Me.ClearButton)
        Me.Controls.Add(Me.FindButton)
        Me.Controls.Add(Me.SearchBox)
        Me.Controls.Add(Me.FindLabel)
        Me.Controls.Add(Me.SearchGroupBox)
        Me.Controls.Add(Me.TopGroupBox)
        Me.Controls.Add(Me.DescriptionPanel)
        Me.Controls.Add(Me.HintLabel)
        Me.Controls.Add(Me.tvwUserListServers)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAccLoadDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Accounts"
        Me.DescriptionPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents HintLabel As System.Windows.Forms.Label
    Public WithEvents tvwUserListServers As System.Windows.Forms.TreeView
    Friend WithEvents DescriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents TopGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents SearchGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents FindLabel As System.Windows.Forms.Label
    Friend WithEvents SearchBox As System.Windows.Forms.TextBox
    Friend WithEvents FindButton As System.Windows.Forms.Button
    Friend WithEvents ClearButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents AddDomainsButton As System.Windows.Forms.Button
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
End Class
End Namespace
