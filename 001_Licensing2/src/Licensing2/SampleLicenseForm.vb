' Shows a sample licence key. The caller sets SampleLicenseKey before showing the form, Load
' copies it into the text box, and the close button closes the form.
Namespace Licensing2
Friend Class SampleLicenseForm
    Inherits System.Windows.Forms.Form
    Public SampleLicenseKey As String

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        AddHandler Me.Load, AddressOf SampleLicenseForm_Load
    End Sub

    Private Sub SampleLicenseForm_Load(sender As Object, e As EventArgs)
        LicenseTextBox.Text = SampleLicenseKey
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles CloseButton.Click
        Close()
    End Sub
End Class
End Namespace
