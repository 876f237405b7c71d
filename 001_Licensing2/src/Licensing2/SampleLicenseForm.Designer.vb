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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip As System.Windows.Forms.ToolTip
    Public WithEvents CloseButton As System.Windows.Forms.Button
    Public WithEvents LicenseTextBox As System.Windows.Forms.TextBox
    Public WithEvents SampleLicenseKeyPictureBox As System.Windows.Forms.PictureBox
End Class
End Namespace
