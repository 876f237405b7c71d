Namespace Licensing
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ContentForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ContentTextBox = New System.Windows.Forms.TextBox()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ContentTextBox
        '
        Me.ContentTextBox.Location = New System.Drawing.Point(8, 8)
        Me.ContentTextBox.Name = "ContentTextBox"
        Me.ContentTextBox.Size = New System.Drawing.Size(560, 380)
        Me.ContentTextBox.Multiline = True
        Me.ContentTextBox.ReadOnly = True
        Me.ContentTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.ContentTextBox.TabIndex = 0
        '
        'CloseButton
        '
        Me.CloseButton.Location = New System.Drawing.Point(493, 396)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.Text = "&Close"
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.CloseButton.TabIndex = 1
        '
        'ContentForm
        '
        Me.AcceptButton = Me.CloseButton
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(576, 427)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "ContentForm"
        Me.Controls.Add(Me.ContentTextBox)
        Me.Controls.Add(Me.CloseButton)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents ContentTextBox As System.Windows.Forms.TextBox

End Class
End Namespace
