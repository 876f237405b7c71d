' Shows progress for a long-running job and starts that job itself. The first time the window is
' activated with gProcessingInfo set, it may disable Cancel, repaints, and then calls the callback
' method named by the controller on its data collector object by late binding. The job reports
' progress by writing into hidden text boxes, which the window copies into visible labels while
' pumping messages. Cancel raises OnCancelClicked for the owner to handle.
Imports NTFSManagerDataCom
Namespace Global.AppConstants
Friend Class ProgressDialog
    Inherits System.Windows.Forms.Form
    Public gProcessingInfo As ReportProgressController
    ''' <summary>
    ''' Activated fires again each time the window regains focus, so this flag limits the job start
    ''' to one activation per Load.
    ''' </summary>
    Private ButtonCaptionChanged As Boolean

    Public Event OnCancelClicked As CancelCallback

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        OverallDescriptionBox.Enabled = False
        txtCurrentProcessDescription.Enabled = False

        RaiseEvent OnCancelClicked()
    End Sub

    Private Sub ProgressDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' If gProcessingInfo is still Nothing here, the flag stays False and a later activation
        ' can start the job. The flag is set before the call so that reactivation during DoEvents
        ' cannot start it twice.
        If Not ButtonCaptionChanged AndAlso Not gProcessingInfo Is Nothing Then
            ButtonCaptionChanged = True
            If Not gProcessingInfo.CancelButtonEnabled Then
                CancelButton.Enabled = False
            End If
            Me.Refresh()
            Me.Cursor = System.Windows.Forms.Cursors.Default
            ' Flushes the repaint and cursor change before the callback runs synchronously inside
            ' this handler, which returns only when the collector's method finishes.
            System.Windows.Forms.Application.DoEvents()
            CallByName(gProcessingInfo.DataCollectorObject, gProcessingInfo.CallBackProcedureName, CallType.Method)
        End If
    End Sub

    Private Sub ProgressDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ButtonCaptionChanged = False
        OverallDescriptionBox.Visible = False
        txtCurrentProcessDescription.Visible = False
        OverallDescriptionBox.Enabled = True
        txtCurrentProcessDescription.Enabled = True
        Me.Text = Space$(1) + "0% Completed"
    End Sub

    Private Sub lblCurrentProcessDescription_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CurrentDescriptionLabel.TextChanged
        Application.DoEvents()
    End Sub

    Private Sub lblOverallProcessDescription_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OverallDescriptionLabel.TextChanged
        Application.DoEvents()
    End Sub

    Private Sub txtCurrentProcessDescription_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCurrentProcessDescription.TextChanged
        ' The hidden box is the channel for progress text, and the label is what the user sees.
        CurrentDescriptionLabel.Text = txtCurrentProcessDescription.Text
    End Sub

    Private Sub txtHidden_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HiddenTextBox.TextChanged
        Application.DoEvents()
    End Sub

    Private Sub txtOverallProcessDescription_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OverallDescriptionBox.TextChanged
        OverallDescriptionLabel.Text = OverallDescriptionBox.Text
        ' Lets the label repaint while the job is still holding the UI thread.
        Application.DoEvents()
    End Sub

    Private Sub ProgressDialog_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
    End Sub

    Public Delegate Sub CancelCallback()
End Class
End Namespace
