' frmReadMe: the Help menu's "Read Me" window (MainForm.MnuHelpReadMe_Click opens it as My.Forms.frmReadMe).
' Written from its caller: it shows the ReadMe.txt installed beside the program, read-only.
Namespace ReportScheduling
Friend Class frmReadMe
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtReadMe As System.Windows.Forms.TextBox

    Public Sub New()
        txtReadMe = New System.Windows.Forms.TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = System.Windows.Forms.ScrollBars.Both, .WordWrap = False, .Dock = System.Windows.Forms.DockStyle.Fill}
        Me.Controls.Add(txtReadMe)
        Me.ClientSize = New System.Drawing.Size(600, 420)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ShowInTaskbar = False
        Me.Name = "frmReadMe"
        Me.Text = "NTFS Security Manager Readme"
    End Sub

    Private Sub frmReadMe_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strFile As String = mGlob.ProgramFilePath("ReadMe.txt", True)
        If System.IO.File.Exists(strFile) Then
            txtReadMe.Text = System.IO.File.ReadAllText(strFile)
        Else
            txtReadMe.Text = "The file " & strFile & " was not found."
        End If
        txtReadMe.SelectionLength = 0
    End Sub

End Class
End Namespace
