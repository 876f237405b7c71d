' Holds label texts taken from StringTable as the form is constructed. ActivationId is a public
' field for the caller, and InitializeComponent builds the designer's controls.
Namespace Licensing2
Friend Class ActivationForm
    Inherits System.Windows.Forms.Form
    Dim strLblProduct As String = StringTable.Η()
    Dim strLblLink As String = StringTable.Θ()
    Dim strLblLicense As String = StringTable.Ι()
    Dim strLblPurchase As String = StringTable.Κ()
    Dim strLblActivate As String = StringTable.Λ()
    Dim strLblActivationID As String = StringTable.Μ()
    Public ActivationId As String
    Dim strLblTitle As String = StringTable.Ξ()

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
End Class
End Namespace
