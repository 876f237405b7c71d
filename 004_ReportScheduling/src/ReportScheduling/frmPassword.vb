' frmPassword: the run-as password dialog of the schedule step (PowerExportForm and ArchiveExportForm
' open it as My.Forms.frmPassword after setting m_TaskPWD). Written from its callers: OK stores the
' password in m_TaskPWD.m_strPassword; Cancel keeps a password already set, else leaves "." there,
' which the callers read as "not set".

Namespace ReportScheduling
Friend Class frmPassword
    Inherits System.Windows.Forms.Form

    Public m_TaskPWD As TaskSchedule

    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblConfirm As System.Windows.Forms.Label
    Friend WithEvents txtConfirm As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

    Public Sub New()
        lblPassword = New System.Windows.Forms.Label With {.Text = "&Password:", .Location = New System.Drawing.Point(12, 15), .AutoSize = True}
        txtPassword = New System.Windows.Forms.TextBox With {.Location = New System.Drawing.Point(120, 12), .Width = 160, .UseSystemPasswordChar = True}
        lblConfirm = New System.Windows.Forms.Label With {.Text = "&Confirm password:", .Location = New System.Drawing.Point(12, 44), .AutoSize = True}
        txtConfirm = New System.Windows.Forms.TextBox With {.Location = New System.Drawing.Point(120, 41), .Width = 160, .UseSystemPasswordChar = True}
        cmdOK = New System.Windows.Forms.Button With {.Text = "OK", .Location = New System.Drawing.Point(124, 76)}
        cmdCancel = New System.Windows.Forms.Button With {.Text = "Cancel", .Location = New System.Drawing.Point(205, 76), .DialogResult = System.Windows.Forms.DialogResult.Cancel}
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lblPassword, txtPassword, lblConfirm, txtConfirm, cmdOK, cmdCancel})
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.ClientSize = New System.Drawing.Size(294, 111)
        Me.Name = "frmPassword"
        Me.Text = "Set Password"
    End Sub

    Private Sub OnOkClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If txtPassword.Text <> txtConfirm.Text Then
            MsgBox("The passwords do not match.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Sub
        End If
        m_TaskPWD.m_strPassword = txtPassword.Text
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub OnCancelClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        If m_TaskPWD.m_strPassword = "" Then m_TaskPWD.m_strPassword = "."
    End Sub

End Class
End Namespace
