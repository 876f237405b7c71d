' ConnectAsDialog: the "connect as" prompt DataAccessHelpers shows when a host refuses the current
' login. It fills the ConnectAsInfo it is given (user name, password, or LoginCanceled). No part
' declared it; written from its callers, laid out in code.

Public Class ConnectAsDialog
    Inherits System.Windows.Forms.Form

    Private WithEvents OkButton As New Button
    Private WithEvents CancelDialogButton As New Button
    Private ReadOnly UserNameTextBox As New TextBox
    Private ReadOnly PasswordTextBox As New TextBox
    Private ReadOnly TargetLabel As New Label

    ''' <summary>Holds the domain and host on entry, and the typed credentials on return.</summary>
    Public Property ConnectAsInfoObject() As ConnectAsInfo

    Public Sub New()
        MyBase.New()
        Me.Text = "Connect As"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ClientSize = New Size(320, 150)
        TargetLabel.SetBounds(12, 12, 296, 20)
        Dim UserNameLabel As New Label With {.Text = "User name:"}
        UserNameLabel.SetBounds(12, 42, 80, 20)
        UserNameTextBox.SetBounds(100, 40, 208, 20)
        Dim PasswordLabel As New Label With {.Text = "Password:"}
        PasswordLabel.SetBounds(12, 72, 80, 20)
        PasswordTextBox.SetBounds(100, 70, 208, 20)
        PasswordTextBox.UseSystemPasswordChar = True
        OkButton.Text = "OK"
        OkButton.SetBounds(152, 112, 75, 25)
        CancelDialogButton.Text = "Cancel"
        CancelDialogButton.SetBounds(233, 112, 75, 25)
        Me.AcceptButton = OkButton
        Me.CancelButton = CancelDialogButton
        Me.Controls.AddRange(New Control() {TargetLabel, UserNameLabel, UserNameTextBox, PasswordLabel, PasswordTextBox, OkButton, CancelDialogButton})
    End Sub

    Private Sub ConnectAsDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        TargetLabel.Text = ConnectAsInfoObject.GetInfo(ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyDomainName) & "\" & _
                           ConnectAsInfoObject.GetInfo(ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyHostName)
        ' Closing the dialog any way but OK counts as cancelling the login.
        ConnectAsInfoObject.SetInfo(ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyLoginCanceled, True)
    End Sub

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OkButton.Click
        ConnectAsInfoObject.SetInfo(ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyUserName, UserNameTextBox.Text)
        ConnectAsInfoObject.SetInfo(ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyPassword, PasswordTextBox.Text)
        ConnectAsInfoObject.SetInfo(ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyLoginCanceled, False)
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub CancelDialogButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CancelDialogButton.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class
