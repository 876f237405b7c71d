Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAccountSelectionforReplace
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAccountSelectionforReplace))
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.ReplaceButton = New System.Windows.Forms.Button()
        Me.DomainServerLabel = New System.Windows.Forms.Label()
        Me.AccountNameLabel = New System.Windows.Forms.Label()
        Me.lblSpecifyAccountName = New System.Windows.Forms.Label()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.SavedProfilesComboBox = New System.Windows.Forms.ComboBox()
        Me.RemoveAccountsButton = New System.Windows.Forms.Button()
        Me.AccountNameTextBox = New System.Windows.Forms.TextBox()
        Me.lvwSelectedAccounts = New System.Windows.Forms.ListView()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.MainToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.OptionsGroupBox = New System.Windows.Forms.GroupBox()
        Me.DescriptionPanel = New System.Windows.Forms.Panel()
        Me.DescriptionGroupBox = New System.Windows.Forms.GroupBox()
        Me.lblBanner = New System.Windows.Forms.Label()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.InfoToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.IncludeFilesCheckBox = New System.Windows.Forms.CheckBox()
        Me.SearchPatternButton = New System.Windows.Forms.Button()
        Me.AddToListButton = New System.Windows.Forms.Button()
        Me.UserAcctInfoButton = New System.Windows.Forms.Button()
        Me.ProfileTipButton = New System.Windows.Forms.Button()
        Me.cmdEditFolderLevels = New System.Windows.Forms.Button()
        Me.ReplaceDescendantsCheckBox = New System.Windows.Forms.CheckBox()
        Me.DescriptionPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(488, 356)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(65, 23)
        Me.CancelButton.TabIndex = 173
        Me.CancelButton.Text = "&Cancel"
        '
        'ReplaceButton
        '
        Me.ReplaceButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ReplaceButton.Location = New System.Drawing.Point(410, 356)
        Me.ReplaceButton.Name = "cmdOK"
        Me.ReplaceButton.Size = New System.Drawing.Size(64, 23)
        Me.ReplaceButton.TabIndex = 172
        Me.ReplaceButton.Text = "R&eplace"
        '
        'DomainServerLabel
        '
        Me.DomainServerLabel.AutoSize = True
        Me.DomainServerLabel.Location = New System.Drawing.Point(82, 81)
        Me.DomainServerLabel.Name = "Label5"
        Me.DomainServerLabel.Size = New System.Drawing.Size(149, 13)
        Me.DomainServerLabel.TabIndex = 170
        Me.DomainServerLabel.Text = "Accounts from domain\server:"
        '
        'AccountNameLabel
        '
        Me.AccountNameLabel.AutoSize = True
        Me.AccountNameLabel.Location = New System.Drawing.Point(124, 52)
        Me.AccountNameLabel.Name = "Label7"
        Me.AccountNameLabel.Size = New System.Drawing.Size(106, 13)
        Me.AccountNameLabel.TabIndex = 169
        Me.AccountNameLabel.Text = "Enter account name:"
        '
        'lblSpecifyAccountName
        '
        Me.lblSpecifyAccountName.AutoSize = True
        Me.lblSpecifyAccountName.Location = New System.Drawing.Point(14, 109)
        Me.lblSpecifyAccountName.Name = "lblSpecifyAccountName"
        Me.lblSpecifyAccountName.Size = New System.Drawing.Size(218, 13)
        Me.lblSpecifyAccountName.TabIndex = 168
        Me.lblSpecifyAccountName.Text = "Accounts from Scan Profiles (Users/Groups):"
        '
        'ResetButton
        '
        Me.ResetButton.Location = New System.Drawing.Point(464, 209)
        Me.ResetButton.Name = "cmdReset"
        Me.ResetButton.Size = New System.Drawing.Size(92, 23)
        Me.ResetButton.TabIndex = 167
        Me.ResetButton.Text = "Re&set"
        Me.ResetButton.UseVisualStyleBackColor = True
        '
        'BrowseButton
        '
        Me.BrowseButton.Location = New System.Drawing.Point(238, 76)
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
        Me.SavedProfilesComboBox.Location = New System.Drawing.Point(238, 106)
        Me.SavedProfilesComboBox.Name = "cboSavedUserProfiiles"
        Me.SavedProfilesComboBox.Size = New System.Drawing.Size(214, 21)
        Me.SavedProfilesComboBox.TabIndex = 158
        '
        'RemoveAccountsButton
        '
        Me.RemoveAccountsButton.Location = New System.Drawing.Point(464, 150)
        Me.RemoveAccountsButton.Name = "cmdRemoveAccounts"
        Me.RemoveAccountsButton.Size = New System.Drawing.Size(92, 23)
        Me.RemoveAccountsButton.TabIndex = 164
        Me.RemoveAccountsButton.Text = " Rem&ove"
        Me.RemoveAccountsButton.UseVisualStyleBackColor = True
        '
        'AccountNameTextBox
        '
        Me.AccountNameTextBox.Location = New System.Drawing.Point(238, 49)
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
        Me.lvwSelectedAccounts.Location = New System.Drawing.Point(6, 150)
        Me.lvwSelectedAccounts.Name = "lvwSelectedAccounts"
        Me.lvwSelectedAccounts.Size = New System.Drawing.Size(446, 146)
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
        Me.Label4.Location = New System.Drawing.Point(4, 129)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(207, 15)
        Me.Label4.TabIndex = 135
        Me.Label4.Text = "Selected Accounts"
        '
        'OptionsGroupBox
        '
        Me.OptionsGroupBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OptionsGroupBox.Location = New System.Drawing.Point(1, 349)
        Me.OptionsGroupBox.Name = "GroupBox1"
        Me.OptionsGroupBox.Size = New System.Drawing.Size(586, 3)
        Me.OptionsGroupBox.TabIndex = 174
        Me.OptionsGroupBox.TabStop = False
        Me.OptionsGroupBox.Text = "GroupBox1"
        '
        'DescriptionPanel
        '
        Me.DescriptionPanel.BackColor = System.Drawing.SystemColors.Window
        Me.DescriptionPanel.Controls.Add(Me.DescriptionGroupBox)
        Me.DescriptionPanel.Controls.Add(Me.lblBanner)
        Me.DescriptionPanel.Controls.Add(Me.DescriptionLabel)
        Me.DescriptionPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionPanel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionPanel.Name = "pnldescription"
        Me.DescriptionPanel.Size = New System.Drawing.Size(587, 44)
        Me.DescriptionPanel.TabIndex = 175
        '
        'DescriptionGroupBox
        '
        Me.DescriptionGroupBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DescriptionGroupBox.Location = New System.Drawing.Point(1, 41)
        Me.DescriptionGroupBox.Name = "GroupBox2"
        Me.DescriptionGroupBox.Size = New System.Drawing.Size(586, 3)
        Me.DescriptionGroupBox.TabIndex = 176
        Me.DescriptionGroupBox.TabStop = False
        Me.DescriptionGroupBox.Text = "GroupBox2"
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
        Me.DescriptionLabel.Text = "Select the user and/or group accounts for which you would like to Replace the per" & _
    "missions on Shares/folders." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'IncludeFilesCheckBox
        '
        Me.IncludeFilesCheckBox.AutoSize = True
        Me.IncludeFilesCheckBox.Location = New System.Drawing.Point(6, 324)
        Me.IncludeFilesCheckBox.Name = "chkIncludeFiles"
        Me.IncludeFilesCheckBox.Size = New System.Drawing.Size(184, 17)
        Me.IncludeFilesCheckBox.TabIndex = 178
        Me.IncludeFilesCheckBox.Text = "Include files present inside folders"
        Me.IncludeFilesCheckBox.UseVisualStyleBackColor = True
        '
        'SearchPatternButton
        '
        Me.SearchPatternButton.Enabled = False
        Me.SearchPatternButton.Location = New System.Drawing.Point(208, 308)
        Me.SearchPatternButton.Name = "btnSearchPattern"
        Me.SearchPatternButton.Size = New System.Drawing.Size(123, 26)
        Me.SearchPatternButton.TabIndex = 179
        Me.SearchPatternButton.Text = "Set Search Pattern"
        Me.SearchPatternButton.UseVisualStyleBackColor = True
        '
        'AddToListButton
        '
        Me.AddToListButton.Image = CType(resources.GetObject("cmdAdUserAccounts.Image"), System.Drawing.Image)
        Me.AddToListButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.AddToListButton.Location = New System.Drawing.Point(458, 47)
        Me.AddToListButton.Name = "cmdAdUserAccounts"
        Me.AddToListButton.Size = New System.Drawing.Size(93, 23)
        Me.AddToListButton.TabIndex = 151
        Me.AddToListButton.Text = "A&dd to list"
        Me.AddToListButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AddToListButton.UseVisualStyleBackColor = True
        '
        'UserAcctInfoButton
        '
        Me.UserAcctInfoButton.AutoSize = True
        Me.UserAcctInfoButton.BackColor = System.Drawing.SystemColors.Control
        Me.UserAcctInfoButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UserAcctInfoButton.FlatAppearance.BorderSize = 0
        Me.UserAcctInfoButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.UserAcctInfoButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.UserAcctInfoButton.Image = CType(resources.GetObject("cmdUserAcctInfo.Image"), System.Drawing.Image)
        Me.UserAcctInfoButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.UserAcctInfoButton.Location = New System.Drawing.Point(557, 47)
        Me.UserAcctInfoButton.Name = "cmdUserAcctInfo"
        Me.UserAcctInfoButton.Size = New System.Drawing.Size(22, 22)
        Me.UserAcctInfoButton.TabIndex = 152
        Me.UserAcctInfoButton.UseVisualStyleBackColor = False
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
        Me.ProfileTipButton.Location = New System.Drawing.Point(457, 107)
        Me.ProfileTipButton.Name = "Button1"
        Me.ProfileTipButton.Size = New System.Drawing.Size(22, 22)
        Me.ProfileTipButton.TabIndex = 171
        Me.ProfileTipButton.UseVisualStyleBackColor = False
        '
        'cmdEditFolderLevels
        '
        Me.cmdEditFolderLevels.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEditFolderLevels.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEditFolderLevels.Enabled = False
        Me.cmdEditFolderLevels.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEditFolderLevels.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEditFolderLevels.Location = New System.Drawing.Point(337, 308)
        Me.cmdEditFolderLevels.Name = "cmdEditFolderLevels"
        Me.cmdEditFolderLevels.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEditFolderLevels.Size = New System.Drawing.Size(115, 26)
        Me.cmdEditFolderLevels.TabIndex = 180
        Me.cmdEditFolderLevels.Text = "Set Folder Levels"
        Me.cmdEditFolderLevels.UseVisualStyleBackColor = False
        '
        'ReplaceDescendantsCheckBox
        '
        Me.ReplaceDescendantsCheckBox.AutoSize = True
        Me.ReplaceDescendantsCheckBox.Location = New System.Drawing.Point(6, 302)
        Me.ReplaceDescendantsCheckBox.Name = "chkReplaceDescendants"
        Me.ReplaceDescendantsCheckBox.Size = New System.Drawing.Size(185, 17)
        Me.ReplaceDescendantsCheckBox.TabIndex = 181
        Me.ReplaceDescendantsCheckBox.Text = "Replace accounts on sub-folders "
        Me.ReplaceDescendantsCheckBox.UseVisualStyleBackColor = True
        '
        'frmAccountSelectionforReplace
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(587, 383)
        Me.Controls.Add(Me.ReplaceDescendantsCheckBox)
        Me.Controls.Add(Me.cmdEditFolderLevels)
        Me.Controls.Add(Me.SearchPatternButton)
        Me.Controls.Add(Me.IncludeFilesCheckBox)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lvwSelectedAccounts)
        Me.Controls.Add(Me.AddToListButton)
        Me.Controls.Add(Me.UserAcctInfoButton)
        Me.Controls.Add(Me.RemoveAccountsButton)
        Me.Controls.Add(Me.SavedProfilesComboBox)
        Me.Controls.Add(Me.BrowseButton)
        Me.Controls.Add(Me.ResetButton)
        Me.Controls.Add(Me.lblSpecifyAccountName)
        Me.Controls.Add(Me.AccountNameLabel)
        Me.Controls.Add(Me.DomainServerLabel)
        Me.Controls.Add(Me.ProfileTipButton)
        Me.Controls.Add(Me.ReplaceButton)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.AccountNameTextBox)
        Me.Controls.Add(Me.OptionsGroupBox)
        Me.Controls.Add(Me.DescriptionPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAccountSelectionforReplace"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Accounts Selection"
        Me.DescriptionPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ProfileTipButton As System.Windows.Forms.Button
    Friend WithEvents DomainServerLabel As System.Windows.Forms.Label
    Friend WithEvents AccountNameLabel As System.Windows.Forms.Label
    Friend WithEvents lblSpecifyAccountName As System.Windows.Forms.Label
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents SavedProfilesComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents RemoveAccountsButton As System.Windows.Forms.Button
    Friend WithEvents UserAcctInfoButton As System.Windows.Forms.Button
    Friend WithEvents AddToListButton As System.Windows.Forms.Button
    Friend WithEvents AccountNameTextBox As System.Windows.Forms.TextBox
    Public WithEvents lvwSelectedAccounts As System.Windows.Forms.ListView
    Public WithEvents Label4 As System.Windows.Forms.Label
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents ReplaceButton As System.Windows.Forms.Button
    Friend WithEvents MainToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents OptionsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents DescriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Public WithEvents lblBanner As System.Windows.Forms.Label
    Friend WithEvents DescriptionGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents InfoToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents IncludeFilesCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SearchPatternButton As System.Windows.Forms.Button
    Public WithEvents cmdEditFolderLevels As System.Windows.Forms.Button
    Friend WithEvents ReplaceDescendantsCheckBox As System.Windows.Forms.CheckBox
End Class
End Namespace
