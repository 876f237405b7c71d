Namespace Licensing2
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SampleLicenseForm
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
        Me.SampleLicenseKeyPictureBox = New System.Windows.Forms.PictureBox()
        Me.LicenseTextBox = New System.Windows.Forms.TextBox()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'SampleLicenseKeyPictureBox
        '
        Me.SampleLicenseKeyPictureBox.Location = New System.Drawing.Point(8, 8)
        Me.SampleLicenseKeyPictureBox.Name = "SampleLicenseKeyPictureBox"
        Me.SampleLicenseKeyPictureBox.Size = New System.Drawing.Size(32, 32)
        Me.SampleLicenseKeyPictureBox.TabStop = False
        '
        'LicenseTextBox
        '
        Me.LicenseTextBox.Location = New System.Drawing.Point(48, 8)
        Me.LicenseTextBox.Name = "LicenseTextBox"
        Me.LicenseTextBox.Size = New System.Drawing.Size(320, 80)
        Me.LicenseTextBox.Multiline = True
        Me.LicenseTextBox.ReadOnly = True
        Me.LicenseTextBox.TabIndex = 0
        '
        'CloseButton
        '
        Me.CloseButton.Location = New System.Drawing.Point(293, 96)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.Text = "&Close"
        Me.CloseButton.TabIndex = 1
        '
        'SampleLicenseForm
        '
        Me.AcceptButton = Me.CloseButton
        MyBase.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(376, 127)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "SampleLicenseForm"
        Me.Controls.Add(Me.SampleLicenseKeyPictureBox)
        Me.Controls.Add(Me.LicenseTextBox)
        Me.Controls.Add(Me.CloseButton)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip As System.Windows.Forms.ToolTip
    Public WithEvents CloseButton As System.Windows.Forms.Button
    Public WithEvents LicenseTextBox As System.Windows.Forms.TextBox
    Public WithEvents SampleLicenseKeyPictureBox As System.Windows.Forms.PictureBox
End Class
End Namespace
