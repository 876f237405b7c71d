' Registration dialog with two text fields sent to a licence check and a file path picked through
' a file dialog. The constructor wires the Load, OK and Browse handlers, and Cancel and the
' sample-key label use Handles clauses. Cancel sets LicenseInfo.hp to False and closes the form.
' OK sets it to True only for an accepted key and otherwise leaves the form open.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace Licensing2
Friend Class RegisterForm
    Inherits System.Windows.Forms.Form
    Dim strData As String

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        AddHandler Me.Load, AddressOf Form_Load_1
        AddHandler OkButton.Click, AddressOf cmdOk_Click
        AddHandler BrowseFilePathButton.Click, AddressOf cmdBrowseFilePath_Click
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles CancelButton.Click
        LicenseInfo.hp = False
        Close()
    End Sub

    Private Sub Form_Load_1()
        Dim lWindow As Integer
        Dim szKey As String
        Dim szAck As String
        Dim szPath As String

        ' Reading Handle creates the window handle if it does not exist yet.
        lWindow = Handle.ToInt32

        szKey = StringTable.GetString6718Len8()
        szAck = StringTable.GetString6652Len24()
        szPath = ""

        LicenseInfo.id(lWindow, szKey, szAck, LicenseInfo.hr, szPath, 3)
    End Sub

    ' The name and key go to the licence check; only a key it accepts (levels 0 to 2) ends the
    ' form with OK.
    Private Sub cmdOk_Click(sender As Object, e As EventArgs)
        If New DataHandler().CheckCode(FirstTextBox.Text, SecondTextBox.Text) <= 2 Then
            LicenseInfo.hp = True
            DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub cmdBrowseFilePath_Click(sender As Object, e As EventArgs)
        ' Prefilling FileName opens the dialog at the current path, and Using disposes of the
        ' dialog afterwards. On Cancel the text box keeps its old value.
        Using dlg As New OpenFileDialog
            dlg.FileName = FilePathTextBox.Text
            If dlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                FilePathTextBox.Text = dlg.FileName
            End If
        End Using
    End Sub

    Private Sub lblSampleLicenseKey_Click_1(sender As Object, e As EventArgs) Handles SampleLicenseKeyLabel.Click
        Dim frmSample As SampleLicenseForm
        frmSample = New SampleLicenseForm
        frmSample.SampleLicenseKey = StringTable.GetString5576Len42()
        ' ShowDialog blocks until the sample form closes. That form's Load copies SampleLicenseKey
        ' into its text box, so the key has to be set first.
        frmSample.ShowDialog()
        frmSample.Close()
        frmSample.SampleLicenseKey = StringTable.GetString214Len8()
        frmSample = Nothing
    End Sub

    Private Sub lblSampleLicenseKey_MouseMove_1(eventSender As Object, eventArgs As MouseEventArgs) Handles SampleLicenseKeyLabel.MouseMove
        ' Integer division turns MouseButtons flags into VB6 values: Left (&H100000) gives 1,
        ' Right gives 2 and Middle gives 4.
        Dim Button As Short = eventArgs.Button \ &H100000
        ' The same applies to modifier keys: Shift (&H10000) gives 1, Control gives 2 and Alt
        ' gives 4, so Shift+Control gives 3.
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim Y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        SampleLicenseKeyLabel.Cursor = Windows.Forms.Cursors.Hand
        SampleLicenseKeyLabel.Cursor = Windows.Forms.Cursors.Default
    End Sub
End Class
End Namespace
