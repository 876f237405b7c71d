Namespace Licensing2
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RegisterForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.CursorIconPictureBox = New System.Windows.Forms.PictureBox()
        Me.RegisterDescLabel = New System.Windows.Forms.Label()
        Me.ProductIdLabel = New System.Windows.Forms.Label()
        Me.PidLabel = New System.Windows.Forms.Label()
        Me.PidTextBox = New System.Windows.Forms.TextBox()
        Me.LicenseTypeLabel = New System.Windows.Forms.Label()
        Me.FirstTextBox = New System.Windows.Forms.TextBox()
        Me.PasswordLabel = New System.Windows.Forms.Label()
        Me.SecondTextBox = New System.Windows.Forms.TextBox()
        Me.FilePathLabel = New System.Windows.Forms.Label()
        Me.FilePathTextBox = New System.Windows.Forms.TextBox()
        Me.BrowseFilePathButton = New System.Windows.Forms.Button()
        Me.ActivateInfoTextBox = New System.Windows.Forms.TextBox()
        Me.SampleLicenseKeyLabel = New System.Windows.Forms.Label()
        Me.PurchaseButton = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'CursorIconPictureBox
        '
        Me.CursorIconPictureBox.Location = New System.Drawing.Point(8, 8)
        Me.CursorIconPictureBox.Name = "CursorIconPictureBox"
        Me.CursorIconPictureBox.Size = New System.Drawing.Size(32, 32)
        Me.CursorIconPictureBox.TabStop = False
        '
        'RegisterDescLabel
        '
        Me.RegisterDescLabel.Location = New System.Drawing.Point(48, 8)
        Me.RegisterDescLabel.Name = "RegisterDescLabel"
        Me.RegisterDescLabel.Size = New System.Drawing.Size(360, 32)
        '
        'ProductIdLabel
        '
        Me.ProductIdLabel.Location = New System.Drawing.Point(8, 48)
        Me.ProductIdLabel.Name = "ProductIdLabel"
        Me.ProductIdLabel.Size = New System.Drawing.Size(100, 13)
        '
        'PidLabel
        '
        Me.PidLabel.Location = New System.Drawing.Point(8, 72)
        Me.PidLabel.Name = "PidLabel"
        Me.PidLabel.Size = New System.Drawing.Size(100, 13)
        '
        'PidTextBox
        '
        Me.PidTextBox.Location = New System.Drawing.Point(112, 69)
        Me.PidTextBox.Name = "PidTextBox"
        Me.PidTextBox.Size = New System.Drawing.Size(296, 20)
        Me.PidTextBox.ReadOnly = True
        Me.PidTextBox.TabIndex = 0
        '
        'LicenseTypeLabel
        '
        Me.LicenseTypeLabel.Location = New System.Drawing.Point(8, 98)
        Me.LicenseTypeLabel.Name = "LicenseTypeLabel"
        Me.LicenseTypeLabel.Size = New System.Drawing.Size(100, 13)
        '
        'FirstTextBox
        '
        Me.FirstTextBox.Location = New System.Drawing.Point(112, 95)
        Me.FirstTextBox.Name = "FirstTextBox"
        Me.FirstTextBox.Size = New System.Drawing.Size(296, 20)
        Me.FirstTextBox.TabIndex = 1
        '
        'PasswordLabel
        '
        Me.PasswordLabel.Location = New System.Drawing.Point(8, 124)
        Me.PasswordLabel.Name = "PasswordLabel"
        Me.PasswordLabel.Size = New System.Drawing.Size(100, 13)
        '
        'SecondTextBox
        '
        Me.SecondTextBox.Location = New System.Drawing.Point(112, 121)
        Me.SecondTextBox.Name = "SecondTextBox"
        Me.SecondTextBox.Size = New System.Drawing.Size(296, 20)
        Me.SecondTextBox.TabIndex = 2
        '
        'FilePathLabel
        '
        Me.FilePathLabel.Location = New System.Drawing.Point(8, 150)
        Me.FilePathLabel.Name = "FilePathLabel"
        Me.FilePathLabel.Size = New System.Drawing.Size(100, 13)
        '
        'FilePathTextBox
        '
        Me.FilePathTextBox.Location = New System.Drawing.Point(112, 147)
        Me.FilePathTextBox.Name = "FilePathTextBox"
        Me.FilePathTextBox.Size = New System.Drawing.Size(264, 20)
        Me.FilePathTextBox.TabIndex = 3
        '
        'BrowseFilePathButton
        '
        Me.BrowseFilePathButton.Location = New System.Drawing.Point(382, 146)
        Me.BrowseFilePathButton.Name = "BrowseFilePathButton"
        Me.BrowseFilePathButton.Size = New System.Drawing.Size(26, 22)
        Me.BrowseFilePathButton.Text = "..."
        Me.BrowseFilePathButton.TabIndex = 4
        '
        'ActivateInfoTextBox
        '
        Me.ActivateInfoTextBox.Location = New System.Drawing.Point(8, 176)
        Me.ActivateInfoTextBox.Name = "ActivateInfoTextBox"
        Me.ActivateInfoTextBox.Size = New System.Drawing.Size(400, 48)
        Me.ActivateInfoTextBox.Multiline = True
        Me.ActivateInfoTextBox.ReadOnly = True
        Me.ActivateInfoTextBox.TabStop = False
        '
        'SampleLicenseKeyLabel
        '
        Me.SampleLicenseKeyLabel.Location = New System.Drawing.Point(8, 236)
        Me.SampleLicenseKeyLabel.Name = "SampleLicenseKeyLabel"
        Me.SampleLicenseKeyLabel.Size = New System.Drawing.Size(160, 13)
        '
        'PurchaseButton
        '
        Me.PurchaseButton.Location = New System.Drawing.Point(171, 256)
        Me.PurchaseButton.Name = "PurchaseButton"
        Me.PurchaseButton.Size = New System.Drawing.Size(75, 23)
        Me.PurchaseButton.Text = "&Purchase..."
        Me.PurchaseButton.TabIndex = 5
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(252, 256)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.Text = "&OK"
        Me.OkButton.TabIndex = 6
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(333, 256)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.TabIndex = 7
        '
        'RegisterForm
        '
        Me.AcceptButton = Me.OkButton
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(416, 287)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "RegisterForm"
        Me.Controls.Add(Me.CursorIconPictureBox)
        Me.Controls.Add(Me.RegisterDescLabel)
        Me.Controls.Add(Me.ProductIdLabel)
        Me.Controls.Add(Me.PidLabel)
        Me.Controls.Add(Me.PidTextBox)
        Me.Controls.Add(Me.LicenseTypeLabel)
        Me.Controls.Add(Me.FirstTextBox)
        Me.Controls.Add(Me.PasswordLabel)
        Me.Controls.Add(Me.SecondTextBox)
        Me.Controls.Add(Me.FilePathLabel)
        Me.Controls.Add(Me.FilePathTextBox)
        Me.Controls.Add(Me.BrowseFilePathButton)
        Me.Controls.Add(Me.ActivateInfoTextBox)
        Me.Controls.Add(Me.SampleLicenseKeyLabel)
        Me.Controls.Add(Me.PurchaseButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CancelButton)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip As System.Windows.Forms.ToolTip
    Public WithEvents CancelButton As System.Windows.Forms.Button
    Public WithEvents SecondTextBox As System.Windows.Forms.TextBox
    Public WithEvents ActivateInfoTextBox As System.Windows.Forms.TextBox
    Public WithEvents PurchaseButton As System.Windows.Forms.Button
    Public WithEvents FilePathTextBox As System.Windows.Forms.TextBox
    Public WithEvents OkButton As System.Windows.Forms.Button
    Public WithEvents BrowseFilePathButton As System.Windows.Forms.Button
    Public WithEvents PidTextBox As System.Windows.Forms.TextBox
    Public WithEvents FirstTextBox As System.Windows.Forms.TextBox
    Public WithEvents CursorIconPictureBox As System.Windows.Forms.PictureBox
    Public WithEvents PasswordLabel As System.Windows.Forms.Label
    Public WithEvents PidLabel As System.Windows.Forms.Label
    Public WithEvents RegisterDescLabel As System.Windows.Forms.Label
    Public WithEvents FilePathLabel As System.Windows.Forms.Label
    Public WithEvents LicenseTypeLabel As System.Windows.Forms.Label
    Public WithEvents ProductIdLabel As System.Windows.Forms.Label
    Public WithEvents SampleLicenseKeyLabel As System.Windows.Forms.Label
End Class
End Namespace
