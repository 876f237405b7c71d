' Shows a progress window that, on its first activation, runs a data-collection method chosen at
' run time and lets the user ask for cancellation. The caller must set gProcessingInfo before
' showing the form, because that object supplies both the collector and the name of the method to
' call. The collector runs on the UI thread from inside the Activated handler. Text placed in the
' hidden description boxes is copied to the visible labels, and the window pumps messages so it
' can repaint while that work runs.
Namespace NTFSManagerDomainScanner
Public Class frmProgressDialog

    Public gProcessingInfo As ProcessingDialog
    Private blnIsLoaded As Boolean

    Public Event OnCancelClicked()

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelButton.Click
        ' Cancelling only disables the description boxes and raises OnCancelClicked, so the
        ' subscriber decides when work actually stops.
        OverallDescriptionBox.Enabled = False
        txtCurrentProcessDescription.Enabled = False
        RaiseEvent OnCancelClicked()
    End Sub

    Private Sub frmProgressDialog_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        ' Activated fires again whenever focus returns, so this flag keeps the collector from
        ' being started a second time.
        If Not blnIsLoaded Then
            If Not gProcessingInfo Is Nothing Then

                ' The flag is set before the collector runs so that an activation arriving during
                ' a DoEvents call in the collector's run cannot re-enter and start it again.
                blnIsLoaded = True
                If gProcessingInfo.CancelButtonEnabled = False Then
                    CancelButton.Enabled = False
                End If

                Me.Refresh()
                Me.Cursor = Cursors.Default
                System.Windows.Forms.Application.DoEvents()


                'Execute data collector 
                Dim callBackProcedureName As String
                callBackProcedureName = gProcessingInfo.CallBackProcedureName
                ' The method is looked up by name through late binding, so a wrong name only fails
                ' when this line executes.
                CallByName(gProcessingInfo.DataCollectorObject, callBackProcedureName, CallType.Method)
            End If
        End If
    End Sub

    Private Sub frmProgressDialog_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
    End Sub


    Private Sub frmProgressDialog_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        blnIsLoaded = False
        ' The text boxes stay hidden and act as inputs, while the labels they feed are what the
        ' user sees.
        OverallDescriptionBox.Visible = False
        txtCurrentProcessDescription.Visible = False
        OverallDescriptionBox.Enabled = True
        txtCurrentProcessDescription.Enabled = True
        Me.Text = Space(1) + "0% Completed"
    End Sub

    Private Sub lblCurrentProcessDescription_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CurrentDescriptionLabel.TextChanged
        Application.DoEvents()
    End Sub

    Private Sub lblOverallProcessDescription_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OverallDescriptionLabel.TextChanged
        Application.DoEvents()
    End Sub

    Private Sub txtCurrentProcessDescription_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCurrentProcessDescription.TextChanged
        ' Mirrors the hidden box into its visible label, and the label's own TextChanged handler
        ' then pumps messages.
        CurrentDescriptionLabel.Text = txtCurrentProcessDescription.Text
    End Sub

    Private Sub txtHidden_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HiddenTextBox.TextChanged
        Application.DoEvents()
    End Sub

    Private Sub txtOverallProcessDescription_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OverallDescriptionBox.TextChanged
        Me.OverallDescriptionLabel.Text = OverallDescriptionBox.Text
        Application.DoEvents()
    End Sub

End Class
End Namespace
