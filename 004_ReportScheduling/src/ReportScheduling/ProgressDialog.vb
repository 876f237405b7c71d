Namespace ReportScheduling
Friend Class ProgressDialog

	'================================================================================
	'
	'  PROPERTIES
	'
	'================================================================================

	Public gProcessingInfo As ProgressDialogController				'the object containing infortaion regarding the processing request
	Private gbProcessingDone As Boolean						'a flag to indicate if the processing is done

	'================================================================================
	'
	'  EVENTS
	'
	'================================================================================
	Public Event OnCancelClicked As CancelClickedHandler			'this event will be raised when the user clicks on the Cancel button

	'================================================================================
	'
	'  PROCEDURE:  cmdCancel_Click
	'
	'  PURPOSE:  This event is raised when the user presses the Cancel button.
	'================================================================================
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

		txtOverallProcessDescription.Enabled = False
		txtCurrentProcessDescription.Enabled = False

		RaiseEvent OnCancelClicked()		'raise the OnCancelClick event

	End Sub

	'================================================================================
	'
	'  PROCEDURE:  frmProgressDialog_Activated
	'
	'  PURPOSE:  This procedure is called when the form is about to be activated
	'================================================================================
	Private Sub frmProgressDialog_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated

		Dim sCallBackProcedureName As String

		' Activated fires each time the dialog regains focus, so this flag limits the callback to
		' one run per load.
		If gbProcessingDone = True Then Exit Sub
		' Set before the callback, because the DoEvents calls during a long collection can
		' reactivate the form and would otherwise start it again.
		gbProcessingDone = True

		' gProcessingInfo must be assigned before the form is shown, since Load and this handler
		' read it without a null check.
		If gProcessingInfo.CancelButtonEnabled = False Then cmdCancel.Enabled = False							'disable the Cancel button in case the CancelButtonEnabled flag is set to false

		' Paint the dialog before the callback holds the UI thread.
		Me.Refresh()

		Me.Cursor = System.Windows.Forms.Cursors.Default


		Application.DoEvents()

		sCallBackProcedureName = gProcessingInfo.CallBackProcedureName

		' Late-bound call: the named member must be a public method with no arguments. It runs on
		' the UI thread while the dialog stays open.
		Call CallByName(gProcessingInfo.DataCollectorObject, sCallBackProcedureName, CallType.Method)		'make the call back

	End Sub


	'================================================================================
	'
	'  PROCEDURE:  frmProgressDialog_Load
	'
	'  PURPOSE:  This procedure gets called when the form is loaded
	'================================================================================
	Private Sub frmProgressDialog_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load


		Dim sCaption As String

		sCaption = gProcessingInfo.DialogCaption
		' An empty caption keeps the designer default.
		If mGlob.ISEmpty(sCaption) = False Then Me.Text = sCaption

		' Text is written to these hidden boxes and copied to the labels in their TextChanged
		' handlers.
		txtOverallProcessDescription.Visible = False
		txtCurrentProcessDescription.Visible = False

		txtOverallProcessDescription.Enabled = True
		txtCurrentProcessDescription.Enabled = True

		gbProcessingDone = False

	End Sub

	Private Sub DisFrmSchE()
		Application.DoEvents()
	End Sub

	Private Sub DisFrmUpdateProgressStatus()
		Application.DoEvents()
	End Sub


	'-----------------------------------------------------------------------------------------------------------------------------------------------
	Private Sub txtCurrentProcessDescription_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCurrentProcessDescription.TextChanged

		lblCurrentProcessDescription.Text = txtCurrentProcessDescription.Text					'copy to the visual label flicker free

	End Sub

	Private Sub txthidden_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtHidden.TextChanged


		Application.DoEvents()

	End Sub
	Private Sub txtOverallProcessDescription_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtOverallProcessDescription.TextChanged

		lblOverallProcessDescription.Text = txtOverallProcessDescription.Text					'copy to the visual label flicker free

		' Repaints the label and lets a Cancel click through while the collector runs.
		Application.DoEvents()					'let system process all windows message


	End Sub

	Public Delegate Sub CancelClickedHandler()
End Class
End Namespace
