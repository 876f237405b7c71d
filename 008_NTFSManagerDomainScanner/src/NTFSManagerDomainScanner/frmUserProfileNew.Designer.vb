Namespace NTFSManagerDomainScanner
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUserProfileNew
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUserProfileNew))
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.AccountsFromDomainLabel = New System.Windows.Forms.Label()
        Me.ProfileNameTextBox = New System.Windows.Forms.TextBox()
        Me.ProfileNameLabel = New System.Windows.Forms.Label()
        Me.SelectedAccountsLabel = New System.Windows.Forms.Label()
        Me.lvwSelectedAccounts = New System.Windows.Forms.ListView()
        Me.RemoveAccountButton = New System.Windows.Forms.Button()
        Me.AddAccountsGroupBox = New System.Windows.Forms.GroupBox()
        Me.InfoButton = New System.Windows.Forms.Button()
        Me.AddAccountButton = New System.Windows.Forms.Button()
        Me.AccountNameTextBox = New System.Windows.Forms.TextBox()
        Me.AccountNameLabel = New System.Windows.Forms.Label()
        Me.BannerPanel = New System.Windows.Forms.Panel()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.StepLabel = New System.Windows.Forms.Label()
        Me.TopRuleGroupBox = New System.Windows.Forms.GroupBox()
        Me.BottomRuleGroupBox = New System.Windows.Forms.GroupBox()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.InfoToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.AddAccountsGroupBox.SuspendLayout()
        Me.BannerPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'BrowseButton
        '
        Me.BrowseButton.Location = New System.Drawing.Point(175, 153)
        Me.BrowseButton.Name = "cmdBrowse"
        Me.BrowseButton.Size = New System.Drawing.Size(153, 23)
        Me.BrowseButton.TabIndex = 22
        Me.BrowseButton.Text = "Browse and Select"
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'AccountsFromDomainLabel
        '
        Me.AccountsFromDomainLabel.AutoSize = True
        Me.AccountsFromDomainLabel.Location = New System.Drawing.Point(12, 159)
        Me.AccountsFromDomainLabel.Name = "Label1"
        Me.AccountsFromDomainLabel.Size = New System.Drawing.Size(149, 13)
        Me.AccountsFromDomainLabel.TabIndex = 21
        Me.AccountsFromDomainLabel.Text = "Accounts from domain\server:"
        '
        'ProfileNameTextBox
        '
        Me.ProfileNameTextBox.Location = New System.Drawing.Point(95, 64)
        Me.ProfileNameTextBox.Name = "txtProfileName"
        Me.ProfileNameTextBox.Size = New System.Drawing.Size(252, 20)
        Me.ProfileNameTextBox.TabIndex = 20
        '
        'ProfileNameLabel
        '
        Me.ProfileNameLabel.AutoSize = True
        Me.ProfileNameLabel.Location = New System.Drawing.Point(12, 67)
        Me.ProfileNameLabel.Name = "lblProfileName"
        Me.ProfileNameLabel.Size = New System.Drawing.Size(70, 13)
        Me.ProfileNameLabel.TabIndex = 19
        Me.ProfileNameLabel.Text = "Profile Name:"
        '
        'SelectedAccountsLabel
        '
        Me.SelectedAccountsLabel.AutoSize = True
        Me.SelectedAccountsLabel.Location = New System.Drawing.Point(12, 182)
        Me.SelectedAccountsLabel.Name = "lblSelectedAccounts"
        Me.SelectedAccountsLabel.Size = New System.Drawing.Size(100, 13)
        Me.SelectedAccountsLabel.TabIndex = 18
        Me.SelectedAccountsLabel.Text = "Selected Accounts:"
        '
        'lvwSelectedAccounts
        '
        Me.lvwSelectedAccounts.HideSelection = False
        Me.lvwSelectedAccounts.Location = New System.Drawing.Point(15, 198)
        Me.lvwSelectedAccounts.Name = "lvwSelectedAccounts"
        Me.lvwSelectedAccounts.Size = New System.Drawing.Size(424, 186)
        Me.lvwSelectedAccounts.TabIndex = 17
        Me.lvwSelectedAccounts.UseCompatibleStateImageBehavior = False
        Me.lvwSelectedAccounts.View = System.Windows.Forms.View.Details
        '
        'RemoveAccountButton
        '
        Me.RemoveAccountButton.Location = New System.Drawing.Point(453, 200)
        Me.RemoveAccountButton.Name = "cmdRemoveAccntFromList"
        Me.RemoveAccountButton.Size = New System.Drawing.Size(69, 23)
        Me.RemoveAccountButton.TabIndex = 16
        Me.RemoveAccountButton.Text = "R&emove"
        Me.RemoveAccountButton.UseVisualStyleBackColor = True
        '
        'AddAccountsGroupBox
        '
        Me.AddAccountsGroupBox.Controls.Add(Me.InfoButton)
        Me.AddAccountsGroupBox.Controls.Add(Me.AddAccountButton)
        Me.AddAccountsGroupBox.Controls.Add(Me.AccountNameTextBox)
        Me.AddAccountsGroupBox.Controls.Add(Me.AccountNameLabel)
        Me.AddAccountsGroupBox.Location = New System.Drawing.Point(6, 90)
        Me.AddAccountsGroupBox.Name = "grpAddAccounts"
        Me.AddAccountsGroupBox.Size = New System.Drawing.Size(433, 57)
        Me.AddAccountsGroupBox.TabIndex = 15
        Me.AddAccountsGroupBox.TabStop = False
        Me.AddAccountsGroupBox.Text = "Add Accounts"
        '
        'InfoButton
        '
        Me.InfoButton.BackColor = System.Drawing.Color.Transparent
        Me.InfoButton.Image = CType(resources.GetObject("cmdInfo.Image"), System.Drawing.Image)
        Me.InfoButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.InfoButton.Location = New System.Drawing.Point(400, 22)
        Me.InfoButton.Name = "cmdInfo"
        Me.InfoButton.Size = New System.Drawing.Size(27, 23)
        Me.InfoButton.TabIndex = 3
        Me.InfoButton.UseVisualStyleBackColor = False
        '
        'AddAccountButton
        '
        Me.AddAccountButton.Image = CType(resources.GetObject("cmdAddAccount.Image"), System.Drawing.Image)
        Me.AddAccountButton.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.AddAccountButton.Location = New System.Drawing.Point(341, 22)
        Me.AddAccountButton.Name = "cmdAddAccount"
        Me.AddAccountButton.Size = New System.Drawing.Size(53, 23)
        Me.AddAccountButton.TabIndex = 2
        Me.AddAccountButton.Text = "Add"
        Me.AddAccountButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.AddAccountButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AddAccountButton.UseVisualStyleBackColor = True
        '
        'AccountNameTextBox
        '
        Me.AccountNameTextBox.Location = New System.Drawing.Point(83, 24)
        Me.AccountNameTextBox.Name = "txtSpecifyAccountName"
        Me.AccountNameTextBox.Size = New System.Drawing.Size(252, 20)
        Me.AccountNameTextBox.TabIndex = 1
        '
        'AccountNameLabel
        '
        Me.AccountNameLabel.AutoSize = True
        Me.AccountNameLabel.Location = New System.Drawing.Point(6, 28)
        Me.AccountNameLabel.Name = "lblAccountName"
        Me.AccountNameLabel.Size = New System.Drawing.Size(81, 13)
        Me.AccountNameLabel.TabIndex = 0
        Me.AccountNameLabel.Text = "Account Name:"
        '
        'BannerPanel
        '
        Me.BannerPanel.BackColor = System.Drawing.Color.White
        Me.BannerPanel.Controls.Add(Me.DescriptionLabel)
        Me.BannerPanel.Controls.Add(Me.StepLabel)
        Me.BannerPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.BannerPanel.Location = New System.Drawing.Point(0, 0)
        Me.BannerPanel.Name = "pnlBanner"
        Me.BannerPanel.Size = New System.Drawing.Size(525, 50)
        Me.BannerPanel.TabIndex = 23
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Location = New System.Drawing.Point(12, 11)
        Me.DescriptionLabel.Name = "lblDescription"
        Me.DescriptionLabel.Size = New System.Drawing.Size(523, 24)
        Me.DescriptionLabel.TabIndex = 1
        Me.DescriptionLabel.Text = "Select the user and/or group accounts for which you would like to view the permis" & _
            "sions on files/folders."""
        '
        'StepLabel
        '
        Me.StepLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StepLabel.Location = New System.Drawing.Point(3, 6)
        Me.StepLabel.Name = "lblStep"
        Me.StepLabel.Size = New System.Drawing.Size(475, 23)
        Me.StepLabel.TabIndex = 0
        '
        'TopRuleGroupBox
        '
        Me.TopRuleGroupBox.Location = New System.Drawing.Point(0, 54)
        Me.TopRuleGroupBox.Name = "GroupBox1"
        Me.TopRuleGroupBox.Size = New System.Drawing.Size(539, 3)
        Me.TopRuleGroupBox.TabIndex = 24
        Me.TopRuleGroupBox.TabStop = False
        '
        'BottomRuleGroupBox
        '
        Me.BottomRuleGroupBox.Location = New System.Drawing.Point(0, 390)
        Me.BottomRuleGroupBox.Name = "GroupBox2"
        Me.BottomRuleGroupBox.Size = New System.Drawing.Size(539, 3)
        Me.BottomRuleGroupBox.TabIndex = 25
        Me.BottomRuleGroupBox.TabStop = False
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(358, 399)
        Me.OkButton.Name = "cmdOK"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 26
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(446, 399)
        Me.CancelButton.Name = "Button2"
        Me.CancelButton.Size = New System.Drawing.Size(77, 23)
        Me.CancelButton.TabIndex = 27
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'frmUserProfileNew
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(525, 424)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.BottomRuleGroupBox)
        Me.Controls.Add(Me.TopRuleGroupBox)
        Me.Controls.Add(Me.BannerPanel)
        Me.Controls.Add(Me.BrowseButton)
        Me.Controls.Add(Me.AccountsFromDomainLabel)
        Me.Controls.Add(Me.ProfileNameTextBox)
        Me.Controls.Add(Me.ProfileNameLabel)
        Me.Controls.Add(Me.SelectedAccountsLabel)
        Me.Controls.Add(Me.lvwSelectedAccounts)
        Me.Controls.Add(Me.RemoveAccountButton)
        Me.Controls.Add(Me.AddAccountsGroupBox)
        Me.Name = "frmUserProfileNew"
        Me.Text = "Select User/Group Account(s)"
        Me.AddAccountsGroupBox.ResumeLayout(False)
        Me.AddAccountsGroupBox.PerformLayout()
        Me.BannerPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents AccountsFromDomainLabel As System.Windows.Forms.Label
    Friend WithEvents ProfileNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ProfileNameLabel As System.Windows.Forms.Label
    Friend WithEvents SelectedAccountsLabel As System.Windows.Forms.Label
    Public WithEvents lvwSelectedAccounts As System.Windows.Forms.ListView
    Friend WithEvents RemoveAccountButton As System.Windows.Forms.Button
    Friend WithEvents AddAccountsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents InfoButton As System.Windows.Forms.Button
    Friend WithEvents AddAccountButton As System.Windows.Forms.Button
    Friend WithEvents AccountNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents AccountNameLabel As System.Windows.Forms.Label
    Friend WithEvents BannerPanel As System.Windows.Forms.Panel
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents StepLabel As System.Windows.Forms.Label
    Friend WithEvents TopRuleGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents BottomRuleGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents InfoToolTip As System.Windows.Forms.ToolTip
End Class
End Namespace
