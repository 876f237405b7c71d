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
