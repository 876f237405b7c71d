Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Summary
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
        Me.ResultsTextBox = New System.Windows.Forms.RichTextBox
        Me.SuspendLayout()
        '
        'ResultsTextBox
        '
        Me.ResultsTextBox.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.ResultsTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResultsTextBox.Location = New System.Drawing.Point(0, 0)
        Me.ResultsTextBox.Name = "SummaryRichTextBox"
        Me.ResultsTextBox.Size = New System.Drawing.Size(560, 255)
        Me.ResultsTextBox.TabIndex = 0
        Me.ResultsTextBox.Text = ""
        '
        'Summary
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ResultsTextBox)
        Me.Name = "Summary"
        Me.Size = New System.Drawing.Size(560, 255)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ResultsTextBox As System.Windows.Forms.RichTextBox

End Class
End Namespace
