Namespace Licensing2
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ActivationForm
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
    Public WithEvents ActivationIdTextBox As System.Windows.Forms.TextBox
    Public WithEvents LicenseButton As System.Windows.Forms.Button
    Public WithEvents ActivateFullVersionButton As System.Windows.Forms.Button
    Public WithEvents PurchaseButton As System.Windows.Forms.Button
    Public WithEvents LicenseAgreementLabel As System.Windows.Forms.Label
    Public WithEvents InfoGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Public WithEvents BradalorPictureBox As System.Windows.Forms.PictureBox
    Public WithEvents CancelButton As System.Windows.Forms.Button
    Public WithEvents OkButton As System.Windows.Forms.Button
    Public WithEvents ActivationIdLabel As System.Windows.Forms.Label
    Public WithEvents ContentsLabel As System.Windows.Forms.Label
    Public WithEvents Title1Label As System.Windows.Forms.Label
    Public WithEvents CopyrightLabel As System.Windows.Forms.Label
    Public WithEvents Title2Label As System.Windows.Forms.Label
    Public WithEvents Title3Label As System.Windows.Forms.Label
    Public WithEvents ShapeLabel As System.Windows.Forms.Label
End Class
End Namespace
