''' <summary>
''' A status dialog that, on its first activation, runs a caller-named method on the data collector
''' held in gProcessingInfo, so the long task starts only after the window is shown. The task
''' reports progress by setting text on hidden text boxes. Their TextChanged handlers copy that text
''' into visible labels and pump messages so the dialog repaints while the work runs. Cancel greys
''' out two boxes and raises OnCancelClicked for the owner to act on. gProcessingInfo must be set
''' before activation, or no task starts until a later activation finds it set.
''' </summary>
Public Class frmStatusDialogManager
    ''' <summary>
    ''' Supplies the target object, the method name and whether Cancel may be used.
    ''' </summary>
    Public gProcessingInfo As StatusDialogManager
    Public Event OnCancelClicked()
    Private m_formactivated As Boolean

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelButton.Click
        OverallProcessBox.Enabled = False
        txtCurrentProcessDescription.Enabled = False
        RaiseEvent OnCancelClicked()
    End Sub
    Private Sub frmStatusDialogManager_Activated(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated

        'used the m_formactivated because because once after the control is activated the processing is started
        'if started from window the processing tasks remains on the window until it is processed. to avoid that issue 
        'm_formactivated is used. So once after the form is activated processing main task is started.
        If Not m_formactivated Then
            If Not gProcessingInfo Is Nothing Then
                ' Set before the call so that activations raised through DoEvents while the task
                ' runs cannot start it again.
                m_formactivated = True
                If gProcessingInfo.CancelButtonEnabled = False Then
                    CancelButton.Enabled = False
                End If
                'start
                Me.Refresh()
                Me.Text = ""
                Me.Cursor = Cursors.Default
                ' Lets the refresh and cleared title paint before the call blocks the UI thread.
                Application.DoEvents()
                ' Runs synchronously on the UI thread, so the dialog stays responsive only through
                ' the DoEvents calls in the TextChanged handlers.
                CallByName(gProcessingInfo.DataCollectorObject, gProcessingInfo.CallBackProcedureName, CallType.Method)
                'end
            End If
        End If
    End Sub
    Private Sub frmStatusDialogManager_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub
    Private Sub frmStatusDialogManager_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Reset on each load, so the task runs once per load on the next activation.
        m_formactivated = False
        ' These boxes stay hidden and only carry text that is mirrored into the labels.
        OverallProcessBox.Visible = False
        txtCurrentProcessDescription.Visible = False
        txtCurrentTaskname.Visible = False
        OverallProcessBox.Enabled = True
        txtCurrentProcessDescription.Enabled = True
        txtCurrentTaskname.Enabled = True
    End Sub

    Private Sub lblCurrentProcessDescription_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CurrentProcessLabel.TextChanged
        Application.DoEvents()
    End Sub

    Private Sub lblOverallProcessDescription_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OverallProcessLabel.TextChanged
        Application.DoEvents()
    End Sub

    Private Sub lblCurrentTaskname_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CurrentTaskNameLabel.TextChanged
        Application.DoEvents()
    End Sub

    Private Sub txtCurrentProcessDescription_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCurrentProcessDescription.TextChanged
        ' This handler has no DoEvents of its own, because the label's TextChanged handler pumps
        ' messages instead.
        CurrentProcessLabel.Text = txtCurrentProcessDescription.Text
    End Sub

    Private Sub txtHidden_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HiddenTextBox.TextChanged
        Application.DoEvents()
    End Sub

    Private Sub txtOverallProcessDescription_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OverallProcessBox.TextChanged
        ' Setting the label also fires its own TextChanged handler, so each update pumps messages
        ' twice.
        OverallProcessLabel.Text = OverallProcessBox.Text
        Application.DoEvents()
    End Sub

    Private Sub txtCurrentTaskname_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCurrentTaskname.TextChanged
        CurrentTaskNameLabel.Text = txtCurrentTaskname.Text
        Application.DoEvents()
    End Sub
End Class
