' Dialog for entering SMTP server, From and To mail settings that closes with OK only when the
' server and From fields are filled and From passes a simple structural address check. On load,
' fields that already hold a value are made read-only. On OK, the server field is checked first,
' then From presence, then From format, and a balloon tip points at the first failing field.
' Errors in loading and validation go to the shared log instead of being raised.
Namespace NTFSMANAGER
Public Class frmAdditionalMailSettings

    Public Const MODULE_NAME As String = "NTFSMANAGER-Main-frmAdditionalMailSettings"

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        If SmtpServerTextBox.Text.Trim() <> "" Then
            If FromTextBox.Text.Trim() <> "" Then
                ' The dialog stays open on any failure, so the caller only receives OK with a
                ' usable server and sender.
                If IsValidMailAddress(FromTextBox.Text) = True Then
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    Me.Close()
                Else
                    ShowFormTip("Enter a valid From address in someone@example.com format.", FromTextBox)
                    ShowFormTip("Enter a valid From address in someone@example.com format.", FromTextBox)
                End If
            Else
                ShowFormTip("Enter a value for 'From' address.", FromTextBox)
                ShowFormTip("Enter a value for 'From' address.", FromTextBox)
                FromTextBox.Focus()
            End If
        Else
            ShowFormTip("Enter SMTP server name.", SmtpServerTextBox)
            ShowFormTip("Enter SMTP server name.", SmtpServerTextBox)
            SmtpServerTextBox.Focus()
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles CancelBtn.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Public Sub ShowFormTip(ByVal msg As String, ByVal wnd As IWin32Window)
        ' Reuses the form's Infotip component, anchoring the balloon to the given control.
        With Infotip
            .GetToolTip(wnd)
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "E-mail"
            .ShowAlways = False
            .IsBalloon = True
            .Show(msg, wnd)
        End With
    End Sub

    Private Sub frmAdditionalMailSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles MyBase.Load
        Try
            ' Pre-filled values are locked so the user cannot change what the caller supplied,
            ' while empty fields remain editable.
            If SmtpServerTextBox.Text.Trim() <> "" Then
                SmtpServerTextBox.ReadOnly = True
            Else
                SmtpServerTextBox.ReadOnly = False
            End If
            If FromTextBox.Text.Trim() <> "" Then
                FromTextBox.ReadOnly = True
            Else
                FromTextBox.ReadOnly = False
            End If
            ' A filled To field only gets a white background, so its ReadOnly state is left as it
            ' was.
            If ToTextBox.Text.Trim() <> "" Then
                ToTextBox.BackColor = Color.White
            Else
                ToTextBox.ReadOnly = False
            End If
        Catch ex As Exception
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, _
                            MODULE_NAME, "frmAdditionalMailSettings_Load")
        End Try
    End Sub

    Public Function IsValidMailAddress( _
            ByVal EmailAddress As String) As Boolean

        ' Returning False is the default, so each early Exit Function below rejects the address.
        IsValidMailAddress = False

        Dim Email() As String = {}


        Try
            If Not String.IsNullOrEmpty(EmailAddress) Then
                'Get rid of spaces
                EmailAddress = EmailAddress.Trim()
                ' Parse error checking. '
                If Not EmailAddress.Contains("@") Then Exit Function
                If EmailAddress.StartsWith(".") Then Exit Function
                If EmailAddress.EndsWith(".") Then Exit Function
                If EmailAddress.Contains("..") Then Exit Function
                If EmailAddress.StartsWith("@") Then Exit Function
                If EmailAddress.EndsWith("@") Then Exit Function

                'Only Check 1 @ symbol. 
                Email = EmailAddress.Split("@"c)
                If Email.GetUpperBound(0) > 1 Then
                    Exit Function
                End If
                ' check that after the @ there is a valid domain name
                If Not Email(1).Contains(".") Then Exit Function
                If Email(1).StartsWith("-") Then Exit Function
                If Email(0).EndsWith(".") Then Exit Function

                IsValidMailAddress = True
            End If
        Catch ex As Exception
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, _
                                   Err.Description, _
                                   MODULE_NAME, "IsValidMailAddress")
            ' Any exception during parsing counts as an invalid address.
            IsValidMailAddress = False
        End Try

    End Function

End Class
End Namespace
