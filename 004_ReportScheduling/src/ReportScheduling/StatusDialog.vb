' Shows progress for a long task and starts that task itself. The first time the form is activated
' after loading, it late-binds a call to the method named by gProcessingInfo.CallBackProcedureName
' on DataCollectorObject. That call runs on the UI thread inside Activated, so the TextChanged
' handlers pump messages with DoEvents, letting labels repaint and Cancel be clicked meanwhile.
Namespace ReportScheduling
Partial Friend Class StatusDialog
    Public gProcessingInfo As ProgressDialogController
    ''' <summary>
    ''' Set once the callback starts; Activated fires whenever the form regains focus, and without
    ''' this flag the task would rerun.
    ''' </summary>
    Private VMSZr As Boolean

    Public Delegate Sub CancelClickedHandler()
    Public Event OnCancelClicked As CancelClickedHandler

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        OverallProcessDescription.Enabled = False
        txtCurrentProcessDescription.Enabled = False
        RaiseEvent OnCancelClicked()
    End Sub

    Private Sub frmStatusDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If Not VMSZr Then
            ' While gProcessingInfo is Nothing the flag stays False, so a later activation can
            ' still start the task.
            If gProcessingInfo IsNot Nothing Then
                VMSZr = True
                If Not gProcessingInfo.CancelButtonEnabled Then
                    Me.CancelButton.Enabled = False
                End If
                Me.Refresh()
                Me.Text = "0% completed"
                Me.Cursor = System.Windows.Forms.Cursors.Default
                ' Paints the new caption, cursor and button state before the callback blocks the
                ' UI thread.
                System.Windows.Forms.Application.DoEvents()
                Dim callBackProcedureName As String = gProcessingInfo.CallBackProcedureName
                CallByName(gProcessingInfo.DataCollectorObject, callBackProcedureName, CallType.Method)
            End If
        End If
    End Sub

    Private Sub frmStatusDialog_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

    End Sub

    Private Sub frmStatusDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Reset on each load so every showing runs the callback once.
        VMSZr = False
        Me.OverallProcessDescription.Visible = False
        Me.txtCurrentProcessDescription.Visible = False
        Me.OverallProcessDescription.Enabled = True
        Me.txtCurrentProcessDescription.Enabled = True
    End Sub

    Private Sub CurrentProcessLabel_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CurrentProcessLabel.TextChanged
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub OverallProcessLabel_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OverallProcessLabel.TextChanged
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub txtCurrentProcessDescription_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCurrentProcessDescription.TextChanged
        ' Mirrors the description box into its visible label, whose own TextChanged handler then
        ' pumps messages.
        CurrentProcessLabel.Text = txtCurrentProcessDescription.Text
    End Sub

    Private Sub HiddenTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HiddenTextBox.TextChanged
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub OverallProcessDescription_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OverallProcessDescription.TextChanged
        OverallProcessLabel.Text = OverallProcessDescription.Text
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
End Namespace
