' Collects a single search string from the user, either as a start string or an end string, and
' exposes it through two properties that can be read once the form closes. OK validates the chosen
' option and sets exactly one property while blanking the other, whereas Cancel blanks both. The
' two radio handlers keep the options mutually exclusive and clear and disable the text box of
' whichever option is inactive.
Namespace NTFSMANAGER
Public Class frmFolderSearchOption
    Private _SearchStartString As String = String.Empty
    Private _SearchEndString As String = String.Empty

    Public Property SearchStartString() As String
        Get
            Return _SearchStartString
        End Get
        Set(ByVal value As String)
            _SearchStartString = value
        End Set
    End Property

    Public Property SearchEndString() As String
        Get
            Return _SearchEndString
        End Get
        Set(ByVal value As String)
            _SearchEndString = value
        End Set
    End Property

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' When neither radio button is checked, control falls through to the final message and the
        ' form stays open.
        If StartRadioButton.Checked = True Then
            ' Whitespace-only input is rejected, but accepted text is stored exactly as typed,
            ' including any leading or trailing spaces.
            If String.IsNullOrWhiteSpace(StartTextBox.Text) Then
                MsgBox("Enter the search string.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                Exit Sub
            Else
                SearchStartString = StartTextBox.Text
                ' Blanking the other property leaves only one criterion set, even if a previous
                ' use of this form had filled it.
                SearchEndString = String.Empty
                Me.Close()
            End If
        ElseIf EndRadioButton.Checked = True Then
            If String.IsNullOrWhiteSpace(EndTextBox.Text) Then
                MsgBox("Enter the search string.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                Exit Sub
            Else
                SearchEndString = EndTextBox.Text
                SearchStartString = String.Empty
                Me.Close()
            End If
        Else
            MsgBox("Select at least one option.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        SearchStartString = String.Empty
        SearchEndString = String.Empty
        Me.Close()
    End Sub

    Private Sub StartRadioButton_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles StartRadioButton.CheckedChanged
        If StartRadioButton.Checked = True Then
            StartTextBox.Enabled = True
            ' Unchecking the other button fires its CheckedChanged handler, which clears and
            ' disables the end text box.
            EndRadioButton.Checked = False
            EndTextBox.Text = String.Empty
        ElseIf StartRadioButton.Checked = False Then
            StartTextBox.Text = String.Empty
            StartTextBox.Enabled = False
        End If

    End Sub

    Private Sub EndRadioButton_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EndRadioButton.CheckedChanged
        If EndRadioButton.Checked = True Then
            EndTextBox.Enabled = True
            ' Unchecking the start button triggers its handler, which clears and disables the
            ' start text box.
            StartRadioButton.Checked = False
            StartTextBox.Text = String.Empty
        ElseIf EndRadioButton.Checked = False Then
            EndTextBox.Text = String.Empty
            EndTextBox.Enabled = False
        End If
    End Sub

End Class
End Namespace
