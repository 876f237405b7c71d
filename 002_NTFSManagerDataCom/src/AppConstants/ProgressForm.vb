' Plays the same role as ProgressDialog and starts its job the same way. On first activation with
' gProcessingInfo set, it honours the controller's CancelButtonEnabled, repaints, and invokes the
' controller's named callback on its data collector object by late binding. Progress text written
' into the hidden description boxes is mirrored into labels, and pumping messages keeps the window
' responsive during the synchronous job. Cancel disables those boxes and raises OnCancelClicked.
Imports NTFSManagerDataCom
Namespace Global.AppConstants
Friend Class ProgressForm
    Public gProcessingInfo As ReportProgressController
    ''' <summary>
    ''' Reset in Load and set on first use, so the callback runs at most once per Load even though
    ''' Activated repeats.
    ''' </summary>
    Private ButtonCaptionChanged As Boolean
    Public Event OnCancelClicked As CancelRequestHandler

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        txtOverallProcessDescription.Enabled = False
        txtCurrentProcessDescription.Enabled = False

        RaiseEvent OnCancelClicked()
    End Sub

    Private Sub ProgressForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' The flag is set before CallByName, so activation events pumped by DoEvents during the
        ' job skip this block.
        If Not ButtonCaptionChanged AndAlso Not gProcessingInfo Is Nothing Then
            ButtonCaptionChanged = True
            If Not gProcessingInfo.CancelButtonEnabled Then
                cmdCancel.Enabled = False
            End If
            Me.Refresh()
            Me.Cursor = System.Windows.Forms.Cursors.Default
            System.Windows.Forms.Application.DoEvents()
            CallByName(gProcessingInfo.DataCollectorObject, gProcessingInfo.CallBackProcedureName, CallType.Method)
        End If
    End Sub

    Private Sub ProgressForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ButtonCaptionChanged = False
        txtOverallProcessDescription.Visible = False
        txtCurrentProcessDescription.Visible = False
        txtOverallProcessDescription.Enabled = True
        txtCurrentProcessDescription.Enabled = True
        ' Starting caption before any progress has been reported.
        Me.Text = Space$(1) + "0% Completed"
    End Sub

    Private Sub lblCurrentProcessDescription_Change()
        Application.DoEvents()
    End Sub

    Private Sub lblOverallProcessDescription_Change()
        Application.DoEvents()
    End Sub

    Private Sub txtCurrentProcessDescription_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCurrentProcessDescription.TextChanged
        ' Copies progress text from the hidden box into the visible label.
        lblCurrentProcessDescription.Text = txtCurrentProcessDescription.Text
    End Sub

    Private Sub txtHidden_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtHidden.TextChanged
        Application.DoEvents()
    End Sub

    Private Sub txtOverallProcessDescription_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOverallProcessDescription.TextChanged
        lblOverallProcessDescription.Text = txtOverallProcessDescription.Text
        ' Pumps messages so the new label text is painted during long synchronous work.
        Application.DoEvents()
    End Sub

    Public Delegate Sub CancelRequestHandler()
End Class
End Namespace
