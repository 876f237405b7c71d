' Dialog that gathers a new profile's user name and password and accepts them only after a series
' of checks. The OK handler runs ValidateInput first, then checks the name's form with
' DomainTreeHelpers.IsValidProfileName using a backslash separator, and finally rejects names that
' ProfileManagment reports as already existing. Each failed check shows a tooltip or message box
' and leaves the dialog open. Only full success closes it with DialogResult.OK, while Cancel
' closes it with DialogResult.Cancel. Exceptions are logged under MODULE_NAME instead of being
' raised.
Imports NTFSManagerCommon

Namespace NTFSMANAGER
Public Class frmNewUserProfile

    'Ntfs security modules
    Public Const MODULE_NAME As String = "NTFSMANAGER-Main-frmNewUserProfile" 'This is used to display in log file as per the module
    Public Const DESCRIPTION As String = "Create a new user profile and store it in windows stored usernames and passwords applet."

    ''' <summary>
    ''' On click event of the OK button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Try
            If ValidateInput() Then
                If DomainTreeHelpers.IsValidProfileName(txtUserName.Text.Trim, "\") Then
                    ' The trimmed name is what gets checked, so " corp\alice " and "corp\alice"
                    ' count as the same profile.
                    If Not ProfileManagment.IsProfileExists(txtUserName.Text.Trim) Then
                        DialogResult = System.Windows.Forms.DialogResult.OK
                        Me.Close()
                    Else
                        ' Exit Sub leaves DialogResult unset and the form open, so the user can
                        ' edit the name and press OK again.
                        MessageBox.Show("'" + txtUserName.Text.Trim + "'" + Space(1) + "already exists.", "New Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                Else
                    mGlob.ShowTip(HelpToolTip, "Please retype your user name in one of the following formats:" + vbCrLf + " domain\username (or workgroup\username or computername\username)", txtUserName, "Stored User Names and Passwords", ToolTipIcon.Info)
                    mGlob.ShowTip(HelpToolTip, "Please retype your user name in one of the following formats:" + vbCrLf + " domain\username (or workgroup\username or computername\username)", txtUserName, "Stored User Names and Passwords", ToolTipIcon.Info)
                End If
            End If

        Catch ex As Exception
            ' The error is logged from Err rather than ex; the dialog stays open with no result
            ' set.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OK_Button_Click")
        End Try
    End Sub

    ''' <summary>
    ''' On click event of the cancel button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click

        ' Setting DialogResult before Close lets the caller tell a cancel apart from a successful
        ' OK.
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub txtDescription_TextChanged(sender As Object, e As EventArgs) Handles txtDescription.TextChanged
    End Sub

    ''' <summary>
    ''' To validate the input parameters.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ValidateInput() As Boolean
        ' Starts False so that every path except the final password match returns False.
        Dim IsValid As Boolean = False
        Try
            ' Trim makes a whitespace-only entry fail here, just like an empty one.
            If Not String.IsNullOrEmpty(txtUserName.Text.Trim) Then
                If Not String.IsNullOrEmpty(txtPassword.Text.Trim) Then
                    If Not String.IsNullOrEmpty(txtxConfirmPassword.Text.Trim) Then
                        ' The untrimmed texts are compared, so "abc" and "abc " are rejected as
                        ' different even though both passed the emptiness checks above.
                        If String.Equals(txtPassword.Text.ToString, txtxConfirmPassword.Text.ToString) Then
                            IsValid = True
                        Else
                            mGlob.ShowTip(HelpToolTip, "Password and confirm password must be same.", txtPassword, "NTFS Security Manager", ToolTipIcon.Info)
                            mGlob.ShowTip(HelpToolTip, "Password and confirm password must be same.", txtPassword, "NTFS Security Manager", ToolTipIcon.Info)
                        End If
                    Else
                        mGlob.ShowTip(HelpToolTip, "Enter password.", txtxConfirmPassword, "NTFS Security Manager", ToolTipIcon.Info)
                        mGlob.ShowTip(HelpToolTip, "Enter password.", txtxConfirmPassword, "NTFS Security Manager", ToolTipIcon.Info)
                    End If
                Else
                    mGlob.ShowTip(HelpToolTip, "Enter password.", txtPassword, "NTFS Security Manager", ToolTipIcon.Info)
                    mGlob.ShowTip(HelpToolTip, "Enter password.", txtPassword, "NTFS Security Manager", ToolTipIcon.Info)
                End If
            Else
                mGlob.ShowTip(HelpToolTip, "Please retype your user name in one of the following formats:" + vbCrLf + _
                                                       " domain\username (or workgroup\username or computername\username)", txtUserName, "NTFS Security Manager", ToolTipIcon.Info)
                mGlob.ShowTip(HelpToolTip, "Please retype your user name in one of the following formats:" + vbCrLf + _
                                                       " domain\username (or workgroup\username or computername\username)", txtUserName, "NTFS Security Manager", ToolTipIcon.Info)
            End If
            ' The tooltips above give feedback to the user, while the caller relies only on this
            ' return value.
            Return IsValid

        Catch ex As Exception
            ' After logging, execution reaches End Function with no Return, so the Boolean default
            ' False comes back and the OK handler treats the input as invalid.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateInput")
        End Try
    End Function
End Class
End Namespace
