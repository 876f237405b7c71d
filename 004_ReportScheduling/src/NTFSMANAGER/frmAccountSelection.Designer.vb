Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAccountSelection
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAccountSelection))
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.AddButton = New System.Windows.Forms.Button()
        Me.ProfileTipButton = New System.Windows.Forms.Button()
        Me.DomainLabel = New System.Windows.Forms.Label()
        Me.AccountNameLabel = New System.Windows.Forms.Label()
        Me.ProfileAccountsLabel = New System.Windows.Forms.Label()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.SavedProfilesComboBox = New System.Windows.Forms.ComboBox()
        Me.RemoveAccountsButton = New System.Windows.Forms.Button()
        Me.UserInfoButton = New System.Windows.Forms.Button()
        Me.AddUserAccountsButton = New System.Windows.Forms.Button()
        Me.AccountNameTextBox = New System.Windows.Forms.TextBox()
        Me.lvwSelectedAccounts = New System.Windows.Forms.ListView()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.BottomSeparator = New System.Windows.Forms.GroupBox()
        Me.HeaderPanel = New System.Windows.Forms.Panel()
        Me.HeaderSeparator = New System.Windows.Forms.GroupBox()
        Me.lblBanner = New System.Windows.Forms.Label()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.InfoToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.HeaderPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(502, 327)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(65, 23)
        Me.CancelButton.TabIndex = 173
        Me.CancelButton.Text = "&Cancel"
        '
        'AddButton
        '
        Me.AddButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.AddButton.Location = New System.Drawing.Point(410, 327)
        Me.AddButton.Name = "cmdOK"
        Me.AddButton.Size = New System.Drawing.Size(64, 23)
        Me.AddButton.TabIndex = 172
        Me.AddButton.Text = "&Add"
        '
        'ProfileTipButton
        '
        Me.ProfileTipButton.AutoSize = True
        Me.ProfileTipButton.BackColor = System.Drawing.SystemColors.Control
        Me.ProfileTipButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ProfileTipButton.FlatAppearance.BorderSize = 0
        Me.ProfileTipButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ProfileTipButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ProfileTipButton.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.ProfileTipButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ProfileTipButton.Location = New System.Drawing.Point(457, 119)
        Me.ProfileTipButton.Name = "Button1"
        Me.ProfileTipButton.Size = New System.Drawing.Size(22, 22)
        Me.ProfileTipButton.TabIndex = 171
        Me.ProfileTipButton.UseVisualStyleBackColor = False
        '
        'DomainLabel
        '
        Me.DomainLabel.AutoSize = True
        Me.DomainLabel.Location = New System.Drawing.Point(82, 89)
        Me.DomainLabel.Name = "Label5"
        Me.DomainLabel.Size = New System.Drawing.Size(149, 13)
        Me.DomainLabel.TabIndex = 170
        Me.DomainLabel.Text = "Accounts from domain\server:"
        '
        'AccountNameLabel
        '
        Me.AccountNameLabel.AutoSize = True
        Me.AccountNameLabel.Location = New System.Drawing.Point(124, 56)
        Me.AccountNameLabel.Name = "Label7"
        Me.AccountNameLabel.Size = New System.Drawing.Size(106, 13)
        Me.AccountNameLabel.TabIndex = 169
        Me.AccountNameLabel.Text = "Enter account name:"
        '
        'ProfileAccountsLabel
        '
        Me.ProfileAccountsLabel.AutoSize = True
        Me.ProfileAccountsLabel.Location = New System.Drawing.Point(14, 121)
        Me.ProfileAccountsLabel.Name = "lblSpecifyAccountName"
        Me.ProfileAccountsLabel.Size = New System.Drawing.Size(218, 13)
        Me.ProfileAccountsLabel.TabIndex = 168
        Me.ProfileAccountsLabel.Text = "Accounts from Scan Profiles (Users/Groups):"
        '
        'ResetButton
        '
        Me.ResetButton.Location = New System.Drawing.Point(464, 228)
        Me.ResetButton.Name = "cmdReset"
        Me.ResetButton.Size = New System.Drawing.Size(92, 23)
        Me.ResetButton.TabIndex = 167
        Me.ResetButton.Text = "Re&set"
        Me.ResetButton.UseVisualStyleBackColor = True
        '
        'BrowseButton
        '
        Me.BrowseButton.Location = New System.Drawing.Point(238, 84)
        Me.BrowseButton.Name = "cmdBrowse"
        Me.BrowseButton.Size = New System.Drawing.Size(214, 22)
        Me.BrowseButton.TabIndex = 165
        Me.BrowseButton.Text = "B&rowse and Select"
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'SavedProfilesComboBox
        '
        Me.SavedProfilesComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SavedProfilesComboBox.FormattingEnabled = True
        Me.SavedProfilesComboBox.Location = New System.Drawing.Point(238, 118)
        Me.SavedProfilesComboBox.Name = "cboSavedUserProfiiles"
        Me.SavedProfilesComboBox.Size = New System.Drawing.Size(214, 21)
        Me.SavedProfilesComboBox.TabIndex = 158
        '
        'RemoveAccountsButton
        '
        Me.RemoveAccountsButton.Location = New System.Drawing.Point(464, 169)
        Me.RemoveAccountsButton.Name = "cmdRemoveAccounts"
        Me.RemoveAccountsButton.Size = New System.Drawing.Size(92, 23)
        Me.RemoveAccountsButton.TabIndex = 164
        Me.RemoveAccountsButton.Text = " Rem&ove"
        Me.RemoveAccountsButton.UseVisualStyleBackColor = True
        '
        'UserInfoButton
        '
        Me.UserInfoButton.AutoSize = True
        Me.UserInfoButton.BackColor = System.Drawing.SystemColors.Control
        Me.UserInfoButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UserInfoButton.FlatAppearance.BorderSize = 0
        Me.UserInfoButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.UserInfoButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.UserInfoButton.Image = CType(resources.GetObject("cmdUserAcctInfo.Image"), System.Drawing.Image)
        Me.UserInfoButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.UserInfoButton.Location = New System.Drawing.Point(557, 51)
        Me.UserInfoButton.Name = "cmdUserAcctInfo"
        Me.UserInfoButton.Size = New System.Drawing.Size(22, 22)
        Me.UserInfoButton.TabIndex = 152
        Me.UserInfoButton.UseVisualStyleBackColor = False
        '
        'AddUserAccountsButton
        '
        Me.AddUserAccountsButton.Image = CType(resources.GetObject("cmdAdUserAccounts.Image"), System.Drawing.Image)
        Me.AddUserAccountsButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.AddUserAccountsButton.Location = New System.Drawing.Point(458, 51)
        Me.AddUserAccountsButton.Name = "cmdAdUserAccounts"
        Me.AddUserAccountsButton.Size = New System.Drawing.Size(93, 23)
        Me.AddUserAccountsButton.TabIndex = 151
        Me.AddUserAccountsButton.Text = "A&dd to list"
        Me.AddUserAccountsButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AddUserAccountsButton.UseVisualStyleBackColor = True
        '
        'AccountNameTextBox
        '
        Me.AccountNameTextBox.Location = New System.Drawing.Point(238, 53)
        Me.AccountNameTextBox.Name = "txtSpecifyAccountName"
        Me.AccountNameTextBox.Size = New System.Drawing.Size(214, 20)
        Me.AccountNameTextBox.TabIndex = 150
        '
        'lvwSelectedAccounts
        '
        Me.lvwSelectedAccounts.BackColor = System.Drawing.SystemColors.Window
        Me.lvwSelectedAccounts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSelectedAccounts.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwSelectedAccounts.HideSelection = False
        Me.lvwSelectedAccounts.LabelEdit = True
        Me.lvwSelectedAccounts.Location = New System.Drawing.Point(6, 169)
        Me.lvwSelectedAccounts.Name = "lvwSelectedAccounts"
        Me.lvwSelectedAccounts.Size = New System.Drawing.Size(446, 144)
        Me.lvwSelectedAccounts.TabIndex = 60
        Me.lvwSelectedAccounts.UseCompatibleStateImageBehavior = False
        Me.lvwSelectedAccounts.View = System.Windows.Forms.View.Details
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(4, 148)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(207, 15)
        Me.Label4.TabIndex = 135
        Me.Label4.Text = "Selected Accounts"
        '
        'BottomSeparator
        '
        Me.BottomSeparator.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BottomSeparator.Location = New System.Drawing.Point(1, 319)
        Me.BottomSeparator.Name = "GroupBox1"
        Me.BottomSeparator.Size = New System.Drawing.Size(586, 3)
        Me.BottomSeparator.TabIndex = 174
        Me.BottomSeparator.TabStop = False
        Me.BottomSeparator.Text = "GroupBox1"
        '
        'HeaderPanel
        '
        Me.HeaderPanel.BackColor = System.Drawing.SystemColors.Window
        Me.HeaderPanel.Controls.Add(Me.HeaderSeparator)
        Me.HeaderPanel.Controls.Add(Me.lblBanner)
        Me.HeaderPanel.Controls.Add(Me.DescriptionLabel)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Name = "pnldescription"
        Me.HeaderPanel.Size = New System.Drawing.Size(587, 44)
        Me.HeaderPanel.TabIndex = 175
        '
        'HeaderSeparator
        '
        Me.HeaderSeparator.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HeaderSeparator.Location = New System.Drawing.Point(1, 41)
        Me.HeaderSeparator.Name = "GroupBox2"
        Me.HeaderSeparator.Size = New System.Drawing.Size(586, 3)
        Me.HeaderSeparator.TabIndex = 176
        Me.HeaderSeparator.TabStop = False
        Me.HeaderSeparator.Text = "GroupBox2"
        '
        'lblBanner
        '
        Me.lblBanner.BackColor = System.Drawing.Color.White
        Me.lblBanner.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBanner.Location = New System.Drawing.Point(4, 2)
        Me.lblBanner.Name = "lblBanner"
        Me.lblBanner.Size = New System.Drawing.Size(530, 18)
        Me.lblBanner.TabIndex = 171
        Me.lblBanner.Text = "Select User/Group Account(s)"
        Me.lblBanner.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Location = New System.Drawing.Point(15, 23)
        Me.DescriptionLabel.Name = "Label2"
        Me.DescriptionLabel.Size = New System.Drawing.Size(583, 15)
        Me.DescriptionLabel.TabIndex = 1
        Me.DescriptionLabel.Text = "Select the user and/or group accounts for which you would like to Grant the permi" & _
            "ssions on Shares/folders." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'frmAccountSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(587, 355)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lvwSelectedAccounts)
        Me.Controls.Add(Me.AddUserAccountsButton)
        Me.Controls.Add(Me.UserInfoButton)
        Me.Controls.Add(Me.RemoveAccountsButton)
        Me.Controls.Add(Me.SavedProfilesComboBox)
        Me.Controls.Add(Me.BrowseButton)
        Me.Controls.Add(Me.ResetButton)
        Me.Controls.Add(Me.ProfileAccountsLabel)
        Me.Controls.Add(Me.AccountNameLabel)
        Me.Controls.Add(Me.DomainLabel)
        Me.Controls.Add(Me.ProfileTipButton)
        Me.Controls.Add(Me.AddButton)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.AccountNameTextBox)
        Me.Controls.Add(Me.BottomSeparator)
        Me.Controls.Add(Me.HeaderPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAccountSelection"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Accounts Selection"
        Me.HeaderPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ProfileTipButton As System.Windows.Forms.Button
    Friend WithEvents DomainLabel As System.Windows.Forms.Label
    Friend WithEvents AccountNameLabel As System.Windows.Forms.Label
    Friend WithEvents ProfileAccountsLabel As System.Windows.Forms.Label
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents SavedProfilesComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents RemoveAccountsButton As System.Windows.Forms.Button
    Friend WithEvents UserInfoButton As System.Windows.Forms.Button
    Friend WithEvents AddUserAccountsButton As System.Windows.Forms.Button
    Friend WithEvents AccountNameTextBox As System.Windows.Forms.TextBox
    Public WithEvents lvwSelectedAccounts As System.Windows.Forms.ListView
    Public WithEvents Label4 As System.Windows.Forms.Label
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents HelpToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents BottomSeparator As System.Windows.Forms.GroupBox
    Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Public WithEvents lblBanner As System.Windows.Forms.Label
    Friend WithEvents HeaderSeparator As System.Windows.Forms.GroupBox
    Friend WithEvents InfoToolTip As System.Windows.Forms.ToolTip
End Class
End Namespace
