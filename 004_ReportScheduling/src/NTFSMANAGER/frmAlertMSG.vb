' Reads the stored action-pane alert setting into a checkbox when the form loads, and writes it
' back before closing when the button is clicked.
Namespace NTFSMANAGER
Public Class frmAlertMSG

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Stores true only when the box is unchecked, which matches the load logic: an unchecked
        ' box corresponds to a stored "Y".
        DomainTreeHelpers.SetActionPaneAlertSetting(chkShowAlert.CheckState = CheckState.Unchecked)
        Me.Close()
    End Sub
    Private Sub frmAlertMSG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim alertsetting As String = String.Empty
        Dim allowsetting As String = ""
        Dim preventsetting As String = ""
        Dim actionlogsetting As String = ""
        ' If reading fails, the checkbox keeps its designer state.
        If DomainTreeHelpers.GetActionPaneSetting(allowsetting, preventsetting, alertsetting, actionlogsetting) = True Then
            ' Any value other than exactly "Y", including empty, checks the box.
            If CBool(IIf(alertsetting = "Y", True, False)) = True Then
                chkShowAlert.Checked = False
            Else
                chkShowAlert.Checked = True
            End If
        End If
    End Sub

End Class
End Namespace
