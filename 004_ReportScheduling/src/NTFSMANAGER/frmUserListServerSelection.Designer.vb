Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUserListServerSelection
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUserListServerSelection))
        Me.ButtonLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.pnlUserListServerSelection = New System.Windows.Forms.Panel()
        Me.ServerGroupBox = New System.Windows.Forms.GroupBox()
        Me.ServerOption = New System.Windows.Forms.RadioButton()
        Me.tvwUserListServers = New System.Windows.Forms.TreeView()
        Me.ProfileNameLabel = New System.Windows.Forms.Label()
        Me.ComputerProfileOption = New System.Windows.Forms.RadioButton()
        Me.EditProfileButton = New System.Windows.Forms.Button()
        Me.SavedProfilesComboBox = New System.Windows.Forms.ComboBox()
        Me.NewProfileButton = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkGlobalGroup = New System.Windows.Forms.CheckBox()
        Me.chkLocalGroup = New System.Windows.Forms.CheckBox()
        Me.chkUser = New System.Windows.Forms.CheckBox()
        Me.tvwSelected = New System.Windows.Forms.TreeView()
        Me.lblUserSelection = New System.Windows.Forms.Label()
        Me.BottomGroupBox = New System.Windows.Forms.GroupBox()
        Me.ButtonLayout.SuspendLayout()
        Me.pnlUserListServerSelection.SuspendLayout()
        Me.ServerGroupBox.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonLayout
        '
        Me.ButtonLayout.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonLayout.ColumnCount = 2
        Me.ButtonLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayout.Controls.Add(Me.OkButton, 0, 0)
        Me.ButtonLayout.Controls.Add(Me.CancelBtn, 1, 0)
        Me.ButtonLayout.Location = New System.Drawing.Point(213, 312)
        Me.ButtonLayout.Name = "TableLayoutPanel1"
        Me.ButtonLayout.RowCount = 1
        Me.ButtonLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayout.Size = New System.Drawing.Size(146, 29)
        Me.ButtonLayout.TabIndex = 0
        '
        'OkButton
        '
        Me.OkButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OkButton.Location = New System.Drawing.Point(3, 3)
        Me.OkButton.Name = "cmdok"
        Me.OkButton.Size = New System.Drawing.Size(67, 23)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = "&OK"
        '
        'CancelBtn
        '
        Me.CancelBtn.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.Location = New System.Drawing.Point(76, 3)
        Me.CancelBtn.Name = "cmdCancel"
        Me.CancelBtn.Size = New System.Drawing.Size(67, 23)
        Me.CancelBtn.TabIndex = 1
        Me.CancelBtn.Text = "&Cancel"
        '
        'pnlUserListServerSelection
        '
        Me.pnlUserListServerSelection.BackColor = System.Drawing.SystemColors.Control
        Me.pnlUserListServerSelection.Controls.Add(Me.ServerGroupBox)
        Me.pnlUserListServerSelection.Controls.Add(Me.GroupBox2)
        Me.pnlUserListServerSelection.Controls.Add(Me.tvwSelected)
        Me.pnlUserListServerSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.pnlUserListServerSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlUserListServerSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlUserListServerSelection.Location = New System.Drawing.Point(8, 3)
        Me.pnlUserListServerSelection.Name = "pnlUserListServerSelection"
        Me.pnlUserListServerSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnlUserListServerSelection.Size = New System.Drawing.Size(355, 301)
        Me.pnlUserListServerSelection.TabIndex = 139
        Me.pnlUserListServerSelection.Text = "Domains/Servers: "
        '
        'ServerGroupBox
        '
        Me.ServerGroupBox.Controls.Add(Me.ServerOption)
        Me.ServerGroupBox.Controls.Add(Me.tvwUserListServers)
        Me.ServerGroupBox.Controls.Add(Me.ProfileNameLabel)
        Me.ServerGroupBox.Controls.Add(Me.ComputerProfileOption)
        Me.ServerGroupBox.Controls.Add(Me.EditProfileButton)
        Me.ServerGroupBox.Controls.Add(Me.SavedProfilesComboBox)
        Me.ServerGroupBox.Controls.Add(Me.NewProfileButton)
        Me.ServerGroupBox.Location = New System.Drawing.Point(4, 4)
        Me.ServerGroupBox.Name = "GroupBox3"
        Me.ServerGroupBox.Size = New System.Drawing.Size(344, 290)
        Me.ServerGroupBox.TabIndex = 135
        Me.ServerGroupBox.TabStop = False
        '
        'ServerOption
        '
        Me.ServerOption.AutoSize = True
        Me.ServerOption.Checked = True
        Me.ServerOption.Location = New System.Drawing.Point(6, 12)
        Me.ServerOption.Name = "optSelectServer"
        Me.ServerOption.Size = New System.Drawing.Size(262, 18)
        Me.ServerOption.TabIndex = 86
        Me.ServerOption.TabStop = True
        Me.ServerOption.Text = "Select a server to view all the available accounts"
        Me.ServerOption.UseVisualStyleBackColor = True
        '
        'tvwUserListServers
        '
        Me.tvwUserListServers.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwUserListServers.HideSelection = False
        Me.tvwUserListServers.Indent = 24
        Me.tvwUserListServers.ItemHeight = 20
        Me.tvwUserListServers.Location = New System.Drawing.Point(22, 35)
        Me.tvwUserListServers.Name = "tvwUserListServers"
        Me.tvwUserListServers.Size = New System.Drawing.Size(318, 192)
        Me.tvwUserListServers.TabIndex = 24
        '
        'ProfileNameLabel
        '
        Me.ProfileNameLabel.AutoSize = True
        Me.ProfileNameLabel.Location = New System.Drawing.Point(9, 258)
        Me.ProfileNameLabel.Name = "Label4"
        Me.ProfileNameLabel.Size = New System.Drawing.Size(70, 14)
        Me.ProfileNameLabel.TabIndex = 102
        Me.ProfileNameLabel.Text = "Profile Name:"
        '
        'ComputerProfileOption
        '
        Me.ComputerProfileOption.AutoSize = True
        Me.ComputerProfileOption.Location = New System.Drawing.Point(6, 233)
        Me.ComputerProfileOption.Name = "optProfComputer"
        Me.ComputerProfileOption.Size = New System.Drawing.Size(188, 18)
        Me.ComputerProfileOption.TabIndex = 87
        Me.ComputerProfileOption.Text = "Select a Scan Profile (Computers)"
        Me.ComputerProfileOption.UseVisualStyleBackColor = True
        '
        'EditProfileButton
        '
        Me.EditProfileButton.Image = CType(resources.GetObject("cmdEditProfile.Image"), System.Drawing.Image)
        Me.EditProfileButton.Location = New System.Drawing.Point(313, 254)
        Me.EditProfileButton.Name = "cmdEditProfile"
        Me.EditProfileButton.Size = New System.Drawing.Size(27, 23)
        Me.EditProfileButton.TabIndex = 90
        Me.EditProfileButton.UseVisualStyleBackColor = True
        '
        'SavedProfilesComboBox
        '
        Me.SavedProfilesComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SavedProfilesComboBox.FormattingEnabled = True
        Me.SavedProfilesComboBox.Location = New System.Drawing.Point(85, 255)
        Me.SavedProfilesComboBox.Name = "cboSavedProfiles"
        Me.SavedProfilesComboBox.Size = New System.Drawing.Size(189, 22)
        Me.SavedProfilesComboBox.TabIndex = 88
        '
        'NewProfileButton
        '
        Me.NewProfileButton.Image = CType(resources.GetObject("cmdNewProfile.Image"), System.Drawing.Image)
        Me.NewProfileButton.Location = New System.Drawing.Point(280, 254)
        Me.NewProfileButton.Name = "cmdNewProfile"
        Me.NewProfileButton.Size = New System.Drawing.Size(27, 23)
        Me.NewProfileButton.TabIndex = 89
        Me.NewProfileButton.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox2.Controls.Add(Me.chkGlobalGroup)
        Me.GroupBox2.Controls.Add(Me.chkLocalGroup)
        Me.GroupBox2.Controls.Add(Me.chkUser)
        Me.GroupBox2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GroupBox2.Location = New System.Drawing.Point(11, 317)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupBox2.Size = New System.Drawing.Size(358, 1)
        Me.GroupBox2.TabIndex = 134
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Account Type"
        Me.GroupBox2.Visible = False
        '
        'chkGlobalGroup
        '
        Me.chkGlobalGroup.AutoSize = True
        Me.chkGlobalGroup.BackColor = System.Drawing.SystemColors.Control
        Me.chkGlobalGroup.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkGlobalGroup.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkGlobalGroup.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkGlobalGroup.Location = New System.Drawing.Point(243, 20)
        Me.chkGlobalGroup.Name = "chkGlobalGroup"
        Me.chkGlobalGroup.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkGlobalGroup.Size = New System.Drawing.Size(92, 17)
        Me.chkGlobalGroup.TabIndex = 56
        Me.chkGlobalGroup.Text = "Global Groups"
        Me.chkGlobalGroup.UseVisualStyleBackColor = False
        '
        'chkLocalGroup
        '
        Me.chkLocalGroup.AutoSize = True
        Me.chkLocalGroup.BackColor = System.Drawing.SystemColors.Control
        Me.chkLocalGroup.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkLocalGroup.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLocalGroup.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkLocalGroup.Location = New System.Drawing.Point(112, 20)
        Me.chkLocalGroup.Name = "chkLocalGroup"
        Me.chkLocalGroup.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkLocalGroup.Size = New System.Drawing.Size(125, 17)
        Me.chkLocalGroup.TabIndex = 55
        Me.chkLocalGroup.Text = "Domain Local Groups"
        Me.chkLocalGroup.UseVisualStyleBackColor = False
        '
        'chkUser
        '
        Me.chkUser.AutoSize = True
        Me.chkUser.BackColor = System.Drawing.SystemColors.Control
        Me.chkUser.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkUser.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUser.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkUser.Location = New System.Drawing.Point(12, 20)
        Me.chkUser.Name = "chkUser"
        Me.chkUser.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkUser.Size = New System.Drawing.Size(95, 17)
        Me.chkUser.TabIndex = 54
        Me.chkUser.Text = "User Accounts"
        Me.chkUser.UseVisualStyleBackColor = False
        '
        'tvwSelected
        '
        Me.tvwSelected.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tvwSelected.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwSelected.Indent = 24
        Me.tvwSelected.ItemHeight = 20
        Me.tvwSelected.Location = New System.Drawing.Point(431, 203)
        Me.tvwSelected.Name = "tvwSelected"
        Me.tvwSelected.Size = New System.Drawing.Size(35, 10)
        Me.tvwSelected.TabIndex = 84
        Me.tvwSelected.Visible = False
        '
        'lblUserSelection
        '
        Me.lblUserSelection.BackColor = System.Drawing.SystemColors.Control
        Me.lblUserSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUserSelection.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUserSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUserSelection.Location = New System.Drawing.Point(9, 323)
        Me.lblUserSelection.Name = "lblUserSelection"
        Me.lblUserSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUserSelection.Size = New System.Drawing.Size(51, 10)
        Me.lblUserSelection.TabIndex = 85
        Me.lblUserSelection.Text = "Select a server to view all the available accounts"
        Me.lblUserSelection.Visible = False
        '
        'BottomGroupBox
        '
        Me.BottomGroupBox.Location = New System.Drawing.Point(-1, 306)
        Me.BottomGroupBox.Name = "GroupBox1"
        Me.BottomGroupBox.Size = New System.Drawing.Size(368, 3)
        Me.BottomGroupBox.TabIndex = 140
        Me.BottomGroupBox.TabStop = False
        '
        'frmUserListServerSelection
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelBtn
        Me.ClientSize = New System.Drawing.Size(365, 345)
        Me.Controls.Add(Me.BottomGroupBox)
        Me.Controls.Add(Me.pnlUserListServerSelection)
        Me.Controls.Add(Me.ButtonLayout)
        Me.Controls.Add(Me.lblUserSelection)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUserListServerSelection"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Server Selection"
        Me.ButtonLayout.ResumeLayout(False)
        Me.pnlUserListServerSelection.ResumeLayout(False)
        Me.ServerGroupBox.ResumeLayout(False)
        Me.ServerGroupBox.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Public WithEvents pnlUserListServerSelection As System.Windows.Forms.Panel
    Friend WithEvents ProfileNameLabel As System.Windows.Forms.Label
    Friend WithEvents EditProfileButton As System.Windows.Forms.Button
    Friend WithEvents NewProfileButton As System.Windows.Forms.Button
    Friend WithEvents SavedProfilesComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ComputerProfileOption As System.Windows.Forms.RadioButton
    Friend WithEvents ServerOption As System.Windows.Forms.RadioButton
    Public WithEvents tvwUserListServers As System.Windows.Forms.TreeView
    Public WithEvents tvwSelected As System.Windows.Forms.TreeView
    Public WithEvents lblUserSelection As System.Windows.Forms.Label
    Friend WithEvents BottomGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ServerGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Public WithEvents chkGlobalGroup As System.Windows.Forms.CheckBox
    Public WithEvents chkLocalGroup As System.Windows.Forms.CheckBox
    Public WithEvents chkUser As System.Windows.Forms.CheckBox
End Class
End Namespace
