Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNewUserProfile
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNewUserProfile))
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.HeaderDescriptionLabel = New System.Windows.Forms.Label()
        Me.UserNameLabel = New System.Windows.Forms.Label()
        Me.PasswordLabel = New System.Windows.Forms.Label()
        Me.ConfirmPasswordLabel = New System.Windows.Forms.Label()
        Me.ProfileDescriptionLabel = New System.Windows.Forms.Label()
        Me.HeaderSeparator = New System.Windows.Forms.GroupBox()
        Me.UserNameRequiredLabel = New System.Windows.Forms.Label()
        Me.PasswordRequiredLabel = New System.Windows.Forms.Label()
        Me.ConfirmPasswordRequiredLabel = New System.Windows.Forms.Label()
        Me.txtUserName = New System.Windows.Forms.TextBox()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.txtxConfirmPassword = New System.Windows.Forms.TextBox()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.FooterSeparator = New System.Windows.Forms.GroupBox()
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.UserNameHintLabel = New System.Windows.Forms.Label()
        Me.OpenParenLabel = New System.Windows.Forms.Label()
        Me.CloseParenLabel = New System.Windows.Forms.Label()
        Me.MandatoryNoteLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OkButton.Location = New System.Drawing.Point(250, 257)
        Me.OkButton.Name = "OK_Button"
        Me.OkButton.Size = New System.Drawing.Size(67, 23)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = "&OK"
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(323, 257)
        Me.CancelButton.Name = "Cancel_Button"
        Me.CancelButton.Size = New System.Drawing.Size(67, 23)
        Me.CancelButton.TabIndex = 1
        Me.CancelButton.Text = "C&ancel"
        '
        'HeaderDescriptionLabel
        '
        Me.HeaderDescriptionLabel.Location = New System.Drawing.Point(5, 9)
        Me.HeaderDescriptionLabel.Name = "lblHeaderDescription"
        Me.HeaderDescriptionLabel.Size = New System.Drawing.Size(320, 36)
        Me.HeaderDescriptionLabel.TabIndex = 1
        Me.HeaderDescriptionLabel.Text = "Create a new user profile and store it in windows stored usernames and passwords " & _
    "applet."
        '
        'UserNameLabel
        '
        Me.UserNameLabel.AutoSize = True
        Me.UserNameLabel.Location = New System.Drawing.Point(5, 54)
        Me.UserNameLabel.Name = "lblUsername"
        Me.UserNameLabel.Size = New System.Drawing.Size(63, 13)
        Me.UserNameLabel.TabIndex = 2
        Me.UserNameLabel.Text = "User Name:"
        Me.UserNameLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'PasswordLabel
        '
        Me.PasswordLabel.AutoSize = True
        Me.PasswordLabel.Location = New System.Drawing.Point(5, 95)
        Me.PasswordLabel.Name = "lblPassword"
        Me.PasswordLabel.Size = New System.Drawing.Size(56, 13)
        Me.PasswordLabel.TabIndex = 3
        Me.PasswordLabel.Text = "Password:"
        Me.PasswordLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'ConfirmPasswordLabel
        '
        Me.ConfirmPasswordLabel.AutoSize = True
        Me.ConfirmPasswordLabel.Location = New System.Drawing.Point(5, 124)
        Me.ConfirmPasswordLabel.Name = "lblConfirmPassword"
        Me.ConfirmPasswordLabel.Size = New System.Drawing.Size(94, 13)
        Me.ConfirmPasswordLabel.TabIndex = 4
        Me.ConfirmPasswordLabel.Text = "Confirm Password:"
        Me.ConfirmPasswordLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'ProfileDescriptionLabel
        '
        Me.ProfileDescriptionLabel.AutoSize = True
        Me.ProfileDescriptionLabel.Location = New System.Drawing.Point(5, 154)
        Me.ProfileDescriptionLabel.Name = "lblProfileDescription"
        Me.ProfileDescriptionLabel.Size = New System.Drawing.Size(63, 13)
        Me.ProfileDescriptionLabel.TabIndex = 5
        Me.ProfileDescriptionLabel.Text = "Description:"
        Me.ProfileDescriptionLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'HeaderSeparator
        '
        Me.HeaderSeparator.Location = New System.Drawing.Point(-4, 38)
        Me.HeaderSeparator.Name = "GroupBox1"
        Me.HeaderSeparator.Size = New System.Drawing.Size(438, 2)
        Me.HeaderSeparator.TabIndex = 6
        Me.HeaderSeparator.TabStop = False
        '
        'UserNameRequiredLabel
        '
        Me.UserNameRequiredLabel.AutoSize = True
        Me.UserNameRequiredLabel.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserNameRequiredLabel.ForeColor = System.Drawing.Color.Red
        Me.UserNameRequiredLabel.Location = New System.Drawing.Point(66, 51)
        Me.UserNameRequiredLabel.Name = "Label1"
        Me.UserNameRequiredLabel.Size = New System.Drawing.Size(14, 13)
        Me.UserNameRequiredLabel.TabIndex = 7
        Me.UserNameRequiredLabel.Text = "*"
        '
        'PasswordRequiredLabel
        '
        Me.PasswordRequiredLabel.AutoSize = True
        Me.PasswordRequiredLabel.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PasswordRequiredLabel.ForeColor = System.Drawing.Color.Red
        Me.PasswordRequiredLabel.Location = New System.Drawing.Point(57, 92)
        Me.PasswordRequiredLabel.Name = "Label2"
        Me.PasswordRequiredLabel.Size = New System.Drawing.Size(14, 13)
        Me.PasswordRequiredLabel.TabIndex = 8
        Me.PasswordRequiredLabel.Text = "*"
        '
        'ConfirmPasswordRequiredLabel
        '
        Me.ConfirmPasswordRequiredLabel.AutoSize = True
        Me.ConfirmPasswordRequiredLabel.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ConfirmPasswordRequiredLabel.ForeColor = System.Drawing.Color.Red
        Me.ConfirmPasswordRequiredLabel.Location = New System.Drawing.Point(94, 120)
        Me.ConfirmPasswordRequiredLabel.Name = "Label3"
        Me.ConfirmPasswordRequiredLabel.Size = New System.Drawing.Size(14, 13)
        Me.ConfirmPasswordRequiredLabel.TabIndex = 9
        Me.ConfirmPasswordRequiredLabel.Text = "*"
        '
        'txtUserName
        '
        Me.txtUserName.Location = New System.Drawing.Point(115, 51)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(275, 20)
        Me.txtUserName.TabIndex = 11
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(115, 92)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(275, 20)
        Me.txtPassword.TabIndex = 12
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'txtxConfirmPassword
        '
        Me.txtxConfirmPassword.Location = New System.Drawing.Point(115, 121)
        Me.txtxConfirmPassword.Name = "txtxConfirmPassword"
        Me.txtxConfirmPassword.Size = New System.Drawing.Size(275, 20)
        Me.txtxConfirmPassword.TabIndex = 13
        Me.txtxConfirmPassword.UseSystemPasswordChar = True
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(115, 151)
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtDescription.Size = New System.Drawing.Size(275, 68)
        Me.txtDescription.TabIndex = 14
        '
        'FooterSeparator
        '
        Me.FooterSeparator.Location = New System.Drawing.Point(-4, 249)
        Me.FooterSeparator.Name = "GroupBox2"
        Me.FooterSeparator.Size = New System.Drawing.Size(442, 2)
        Me.FooterSeparator.TabIndex = 15
        Me.FooterSeparator.TabStop = False
        '
        'UserNameHintLabel
        '
        Me.UserNameHintLabel.AutoSize = True
        Me.UserNameHintLabel.Location = New System.Drawing.Point(112, 74)
        Me.UserNameHintLabel.Name = "lblUseInfo"
        Me.UserNameHintLabel.Size = New System.Drawing.Size(119, 13)
        Me.UserNameHintLabel.TabIndex = 16
        Me.UserNameHintLabel.Text = "e.g. , domain\username"
        '
        'OpenParenLabel
        '
        Me.OpenParenLabel.AutoSize = True
        Me.OpenParenLabel.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpenParenLabel.Location = New System.Drawing.Point(6, 231)
        Me.OpenParenLabel.Name = "Label4"
        Me.OpenParenLabel.Size = New System.Drawing.Size(12, 13)
        Me.OpenParenLabel.TabIndex = 17
        Me.OpenParenLabel.Text = "("
        '
        'CloseParenLabel
        '
        Me.CloseParenLabel.AutoSize = True
        Me.CloseParenLabel.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CloseParenLabel.Location = New System.Drawing.Point(122, 231)
        Me.CloseParenLabel.Name = "Label5"
        Me.CloseParenLabel.Size = New System.Drawing.Size(12, 13)
        Me.CloseParenLabel.TabIndex = 18
        Me.CloseParenLabel.Text = ")"
        '
        'MandatoryNoteLabel
        '
        Me.MandatoryNoteLabel.AutoSize = True
        Me.MandatoryNoteLabel.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MandatoryNoteLabel.ForeColor = System.Drawing.Color.Red
        Me.MandatoryNoteLabel.Location = New System.Drawing.Point(12, 231)
        Me.MandatoryNoteLabel.Name = "Label6"
        Me.MandatoryNoteLabel.Size = New System.Drawing.Size(114, 13)
        Me.MandatoryNoteLabel.TabIndex = 19
        Me.MandatoryNoteLabel.Text = "* mandatory fields"
        '
        'frmNewUserProfile
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(398, 284)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.MandatoryNoteLabel)
        Me.Controls.Add(Me.CloseParenLabel)
        Me.Controls.Add(Me.OpenParenLabel)
        Me.Controls.Add(Me.UserNameHintLabel)
        Me.Controls.Add(Me.FooterSeparator)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.txtxConfirmPassword)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtUserName)
        Me.Controls.Add(Me.ConfirmPasswordRequiredLabel)
        Me.Controls.Add(Me.PasswordRequiredLabel)
        Me.Controls.Add(Me.UserNameRequiredLabel)
        Me.Controls.Add(Me.HeaderSeparator)
        Me.Controls.Add(Me.ProfileDescriptionLabel)
        Me.Controls.Add(Me.ConfirmPasswordLabel)
        Me.Controls.Add(Me.PasswordLabel)
        Me.Controls.Add(Me.UserNameLabel)
        Me.Controls.Add(Me.HeaderDescriptionLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNewUserProfile"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "New User Profile"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents HeaderDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents UserNameLabel As System.Windows.Forms.Label
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents ConfirmPasswordLabel As System.Windows.Forms.Label
    Friend WithEvents ProfileDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents HeaderSeparator As System.Windows.Forms.GroupBox
    Friend WithEvents UserNameRequiredLabel As System.Windows.Forms.Label
    Friend WithEvents PasswordRequiredLabel As System.Windows.Forms.Label
    Friend WithEvents ConfirmPasswordRequiredLabel As System.Windows.Forms.Label
    Public WithEvents txtUserName As System.Windows.Forms.TextBox
    Public WithEvents txtPassword As System.Windows.Forms.TextBox
    Public WithEvents txtxConfirmPassword As System.Windows.Forms.TextBox
    Public WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents FooterSeparator As System.Windows.Forms.GroupBox
    Friend WithEvents HelpToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents UserNameHintLabel As System.Windows.Forms.Label
    Friend WithEvents OpenParenLabel As System.Windows.Forms.Label
    Friend WithEvents CloseParenLabel As System.Windows.Forms.Label
    Friend WithEvents MandatoryNoteLabel As System.Windows.Forms.Label

End Class
End Namespace
