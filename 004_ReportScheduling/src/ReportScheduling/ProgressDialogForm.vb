' Shows a progress window and runs a long task from inside it on the UI thread. On first
' activation, the form calls a named method on the object held by its ProgressDialogController, so
' the task runs while the form is displayed. The task reports progress by setting text on the
' hidden description boxes, which copy it into the visible labels. Several handlers call DoEvents
' so the window can repaint and the Cancel click can be handled while the task holds the thread.
Namespace ReportScheduling
''' <summary>
''' Summary description for frmProgressDialog.
''' </summary>
Friend Class ProgressDialogForm
    Inherits System.Windows.Forms.Form

#Region "Private Variables"

    ''' <summary>
    ''' Must be assigned before the form is activated; while it is Nothing, activation runs no task.
    ''' </summary>
    Public gProcessingInfo As ProgressDialogController
    ''' <summary>
    ''' Activated fires again whenever the form regains focus, including during DoEvents, so this
    ''' flag stops the callback from starting a second time.
    ''' </summary>
    Private mblnLocked As Boolean

#End Region

#Region "Event Declarations"

    Public Delegate Sub CancelHandler()

    Public Event OnCancelClicked As CancelHandler

#End Region

#Region "Cancel Button Event Handler"

    ''' <summary>
    ''' The form does not stop the task itself; an OnCancelClicked subscriber must do that.
    ''' Disabling the description boxes blocks further progress input.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click

        OverallDescriptionBox.Enabled = False
        txtCurrentProcessDescription.Enabled = False

        RaiseEvent OnCancelClicked()

    End Sub

#End Region

#Region "Form Activated Event Handler"

    Private Sub frmProgressDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        If Not mblnLocked Then

            If Not gProcessingInfo Is Nothing Then

                Dim strProcedureName As String

                ' Set before the DoEvents call and the callback, so any re-entrant Activated event
                ' returns at once.
                mblnLocked = True

                If Not gProcessingInfo.CancelButtonEnabled Then
                    CancelButton.Enabled = False
                End If

                Me.Refresh()
                Me.Cursor = System.Windows.Forms.Cursors.Default
                ' Lets the form paint before the callback blocks the UI thread.
                System.Windows.Forms.Application.DoEvents()

                strProcedureName = gProcessingInfo.CallBackProcedureName
                ' A late-bound, synchronous call, so this handler does not return until the task's
                ' method finishes.
                CallByName(gProcessingInfo.DataCollectorObject, strProcedureName, CallType.Method)

            End If

        End If

    End Sub

#End Region

#Region "Form Closed Event Handler"

    Private Sub frmProgressDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub

#End Region

#Region "Form Load Event Handler"

    Private Sub frmProgressDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        mblnLocked = False

        ' These boxes stay hidden because they only relay text into the visible labels.
        OverallDescriptionBox.Visible = False
        txtCurrentProcessDescription.Visible = False

        OverallDescriptionBox.Enabled = True
        txtCurrentProcessDescription.Enabled = True

        ' Space(1) gives the title " 0% Completed".
        Me.Text = Space(1) & "0% Completed"

    End Sub

#End Region

#Region "Current Processing Description Changed Event Hnadler"

    Private Sub GetUserInputCurrentProcess_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CurrentProcessLabel.TextChanged
        ' Pumps messages so the new label text is painted while the task is running.
        System.Windows.Forms.Application.DoEvents()
    End Sub

#End Region

#Region "Overall Process Description Changed Event Hnadler"

    Private Sub GetUserInputOverallProcess_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OverallProcessLabel.TextChanged
        System.Windows.Forms.Application.DoEvents()
    End Sub

#End Region

#Region "Process Description Textbox Changed Event Handler"

    Private Sub txtCurrentProcessDescription_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCurrentProcessDescription.TextChanged
        ' Copies the text the task sets on this hidden box into the visible label.
        CurrentProcessLabel.Text = txtCurrentProcessDescription.Text
    End Sub

#End Region

#Region "Textbox Changed Event Handler"

    Private Sub txtHidden_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HiddenTextBox.TextChanged
        Application.DoEvents()
    End Sub

#End Region

#Region "Overall Process Description Textbox Changed Event Handler"

    Private Sub txtOverallProcessDescription_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OverallDescriptionBox.TextChanged
        OverallProcessLabel.Text = OverallDescriptionBox.Text
        System.Windows.Forms.Application.DoEvents()
    End Sub

#End Region

End Class
End Namespace
