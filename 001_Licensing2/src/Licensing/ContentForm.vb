' Shows a text file from the application's startup folder in a text box, under a caption built
' from the product name. SetTitleAndPath must run before the form is first activated, because it
' sets the path that OnActivated passes to LoadText. The file is read on the first activation
' only. If reading fails, a message box shows the path and the error, and DialogResult is set to
' OK.
Imports Licensing2

Namespace Licensing
Public Class ContentForm

    Dim strTextFilePath As String

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnActivated(e As System.EventArgs)
        ' A Static local in an instance method is kept per form instance, so later activations
        ' only refresh and select the form.
        Static bActivated As Boolean
        Try

            Refresh()
            Me.Select()

            If Not bActivated Then
                bActivated = True
                LoadText(strTextFilePath)
            End If

        Catch Ex As Exception
            Dim sError As String
            sError = StringTable.GetString10062Len78() & strTextFilePath & StringTable.GetString4580Len128() & Ex.Message
            MessageBox.Show(sError, LicenseInfo.A, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' When the form was opened with ShowDialog, setting DialogResult closes it.
            DialogResult = System.Windows.Forms.DialogResult.OK
        Finally
            ' The base call sits in Finally so the Activated event is still raised after a failed
            ' read.
            MyBase.OnActivated(e)
        End Try
    End Sub

    Friend Sub SetTitleAndPath()

        Dim sProduct As String = ""
        Dim sCompany As String = LicenseInfo.A
        Dim sRegNumber As String = ""
        Dim sFilePath As String = ""
        Dim sSecondFilePath As String = ""
        Dim key As String = ""
        Dim version As Integer = 0

        Dim nr As String = ""
        Dim am As String = ""

        LicenseInfo.RetrieveAppTitleStrings(sCompany, sRegNumber, sFilePath, sSecondFilePath, key, version, sProduct, nr, am)

        Me.Text = sProduct & StringTable.GetString750Len4() & LicenseInfo.b & StringTable.GetString7966Len14()
        strTextFilePath = System.IO.Path.Combine(Application.StartupPath, StringTable.GetString7792Len20())
    End Sub

    Private Sub LoadText(ByVal sPath As String)
        ContentTextBox.Text = System.IO.File.ReadAllText(sPath)
        ContentTextBox.SelectionStart = 0
    End Sub
End Class
End Namespace
