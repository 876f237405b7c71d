Namespace NTFSManagerDomainScanner
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AccountSelection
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AccountSelection))
        Me.InfoButton = New System.Windows.Forms.Button()
        Me.AddAccountButton = New System.Windows.Forms.Button()
        Me.AccountNameTextBox = New System.Windows.Forms.TextBox()
        Me.AccountNameLabel = New System.Windows.Forms.Label()
        Me.RemoveAccountButton = New System.Windows.Forms.Button()
        Me.lvwSelectedAccounts = New System.Windows.Forms.ListView()
        Me.SelectedAccountsLabel = New System.Windows.Forms.Label()
        Me.BalloonToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ProfileNameLabel = New System.Windows.Forms.Label()
        Me.ProfileNameTextBox = New System.Windows.Forms.TextBox()
        Me.AddButtonToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.DomainHintLabel = New System.Windows.Forms.Label()
        Me.BrowseButton = New System.Windows.Forms.Button()
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'InfoButton
        '
        Me.InfoButton.BackColor = System.Drawing.Color.Transparent
        Me.InfoButton.Image = CType(resources.GetObject("cmdInfo.Image"), System.Drawing.Image)
        Me.InfoButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.InfoButton.Location = New System.Drawing.Point(423, 30)
        Me.InfoButton.Name = "cmdInfo"
        Me.InfoButton.Size = New System.Drawing.Size(27, 23)
        Me.InfoButton.TabIndex = 4
        Me.InfoButton.UseVisualStyleBackColor = False
        '
        'AddAccountButton
        '
        Me.AddAccountButton.Image = CType(resources.GetObject("cmdAddAccount.Image"), System.Drawing.Image)
        Me.AddAccountButton.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.AddAccountButton.Location = New System.Drawing.Point(365, 30)
        Me.AddAccountButton.Name = "cmdAddAccount"
        Me.AddAccountButton.Size = New System.Drawing.Size(52, 23)
        Me.AddAccountButton.TabIndex = 3
        Me.AddAccountButton.Text = "A&dd"
        Me.AddAccountButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.AddAccountButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AddButtonToolTip.SetToolTip(Me.AddAccountButton, "Add account")
        Me.AddAccountButton.UseVisualStyleBackColor = True
        '
        'AccountNameTextBox
        '
        Me.AccountNameTextBox.Location = New System.Drawing.Point(107, 30)
        Me.AccountNameTextBox.Name = "txtSpecifyAccountName"
        Me.AccountNameTextBox.Size = New System.Drawing.Size(252, 20)
        Me.AccountNameTextBox.TabIndex = 2
        '
        'AccountNameLabel
        '
        Me.AccountNameLabel.AutoSize = True
        Me.AccountNameLabel.Location = New System.Drawing.Point(20, 33)
        Me.AccountNameLabel.Name = "lblAccountName"
        Me.AccountNameLabel.Size = New System.Drawing.Size(81, 13)
        Me.AccountNameLabel.TabIndex = 0
        Me.AccountNameLabel.Text = "Account Name:"
        '
        'RemoveAccountButton
        '
        Me.RemoveAccountButton.Enabled = False
        Me.RemoveAccountButton.Location = New System.Drawing.Point(493, 104)
        Me.RemoveAccountButton.Name = "cmdRemoveAccntFromList"
        Me.RemoveAccountButton.Size = New System.Drawing.Size(66, 23)
        Me.RemoveAccountButton.TabIndex = 7
        Me.RemoveAccountButton.Text = "R&emove"
        Me.RemoveAccountButton.UseVisualStyleBackColor = True
        '
        'lvwSelectedAccounts
        '
        Me.lvwSelectedAccounts.HideSelection = False
        Me.lvwSelectedAccounts.Location = New System.Drawing.Point(23, 104)
        Me.lvwSelectedAccounts.Name = "lvwSelectedAccounts"
        Me.lvwSelectedAccounts.Size = New System.Drawing.Size(465, 215)
        Me.lvwSelectedAccounts.TabIndex = 6
        Me.lvwSelectedAccounts.UseCompatibleStateImageBehavior = False
        Me.lvwSelectedAccounts.View = System.Windows.Forms.View.Details
        '
        'SelectedAccountsLabel
        '
        Me.SelectedAccountsLabel.AutoSize = True
        Me.SelectedAccountsLabel.Location = New System.Drawing.Point(20, 88)
        Me.SelectedAccountsLabel.Name = "lblSelectedAccounts"
        Me.SelectedAccountsLabel.Size = New System.Drawing.Size(100, 13)
        Me.SelectedAccountsLabel.TabIndex = 10
        Me.SelectedAccountsLabel.Text = "Selected Accounts:"
        '
        'ProfileNameLabel
        '
        Me.ProfileNameLabel.AutoSize = True
        Me.ProfileNameLabel.Location = New System.Drawing.Point(20, 6)
        Me.ProfileNameLabel.Name = "lblProfileName"
        Me.ProfileNameLabel.Size = New System.Drawing.Size(70, 13)
        Me.ProfileNameLabel.TabIndex = 4
        Me.ProfileNameLabel.Text = "Profile Name:"
        '
        'ProfileNameTextBox
        '
        Me.ProfileNameTextBox.Location = New System.Drawing.Point(107, 3)
        Me.ProfileNameTextBox.Name = "txtProfileName"
        Me.ProfileNameTextBox.Size = New System.Drawing.Size(252, 20)
        Me.ProfileNameTextBox.TabIndex = 1
        '
        'DomainHintLabel
        '
        Me.DomainHintLabel.AutoSize = True
        Me.DomainHintLabel.Location = New System.Drawing.Point(20, 62)
        Me.DomainHintLabel.Name = "Label1"
        Me.DomainHintLabel.Size = New System.Drawing.Size(171, 13)
        Me.DomainHintLabel.TabIndex = 13
        Me.DomainHintLabel.Text = "Add Accounts from domain\server:"
        '
        'BrowseButton
        '
        Me.BrowseButton.Location = New System.Drawing.Point(197, 57)
        Me.BrowseButton.Name = "cmdBrowse"
        Me.BrowseButton.Size = New System.Drawing.Size(153, 23)
        Me.BrowseButton.TabIndex = 5
        Me.BrowseButton.Text = "B&rowse and Select"
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'AccountSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.InfoButton)
        Me.Controls.Add(Me.BrowseButton)
        Me.Controls.Add(Me.AddAccountButton)
        Me.Controls.Add(Me.DomainHintLabel)
        Me.Controls.Add(Me.AccountNameTextBox)
        Me.Controls.Add(Me.AccountNameLabel)
        Me.Controls.Add(Me.ProfileNameTextBox)
        Me.Controls.Add(Me.ProfileNameLabel)
        Me.Controls.Add(Me.SelectedAccountsLabel)
        Me.Controls.Add(Me.lvwSelectedAccounts)
        Me.Controls.Add(Me.RemoveAccountButton)
        Me.Description = "Select the User and/or Group accounts for which you would like to create a profil" & _
    "e."
        Me.DoubleBuffered = True
        Me.Name = "AccountSelection"
        Me.Size = New System.Drawing.Size(621, 356)
        Me.Title = "Select User/Group Account(s)"
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents AccountNameLabel As System.Windows.Forms.Label
    Friend WithEvents AddAccountButton As System.Windows.Forms.Button
    Friend WithEvents AccountNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents InfoButton As System.Windows.Forms.Button
    Friend WithEvents RemoveAccountButton As System.Windows.Forms.Button
    Friend WithEvents SelectedAccountsLabel As System.Windows.Forms.Label
    Friend WithEvents BalloonToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ProfileNameLabel As System.Windows.Forms.Label
    Friend WithEvents ProfileNameTextBox As System.Windows.Forms.TextBox
    Public WithEvents lvwSelectedAccounts As System.Windows.Forms.ListView
    Friend WithEvents AddButtonToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents DomainHintLabel As System.Windows.Forms.Label
    Friend WithEvents BrowseButton As System.Windows.Forms.Button

End Class
End Namespace
