Namespace ReportSchedulingTests
    ' The progress dialog runs its job by calling the collector back by ProgressDialogController.CallBackProcedureName:
    ' the report windows and wizards are called at Prepare, the permissions modifier's folder scan at EnumerateFolders.
    Public Class ProgressDialogControllerTests
        <Fact>
        Public Sub ProgressDialogCallsTheCollectorBackByAMethodItHas()
            Dim controller As New ProgressDialogController
            controller.DataCollectorObject = New NTFSMANAGER.frmHistoryWindow
            Assert.Equal("Prepare", controller.CallBackProcedureName)
            controller.DataCollectorObject = New NTFSMANAGER.frmPermissionsModifier
            Assert.Equal("EnumerateFolders", controller.CallBackProcedureName)
        End Sub

        ' A job that sets the bar to its item count (as the comparison window does) and reports 1 of 4:
        ' the bar fills a quarter, and the caption and text follow.
        <Fact>
        Public Sub ProgressOnABarSetToTheItemCountFillsItsShare()
            Dim controller As New ProgressDialogController With {.ProgressDialog = New ProgressDialogForm}
            controller.DataCollectorObject = New QuarterJob With {.Controller = controller}
            Using activator As New System.Windows.Forms.Timer With {.Interval = 50}
                ' No window manager raises Activated here: the timer does, so the dialog runs the job.
                AddHandler activator.Tick, Sub() GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(controller.ProgressDialog, {EventArgs.Empty})
                activator.Start()
                controller.ShowDialog()
            End Using
            Dim dialog As ProgressDialogForm = controller.ProgressDialog
            Assert.Equal({"1", " 25% Completed", "Finished 1 of 4"}, {CStr(dialog.ProgressControl.Value), dialog.Text, dialog.txtCurrentProcessDescription.Text})
            dialog.Dispose()
        End Sub

        Public Class QuarterJob
            Public Controller As Object
            Public Sub Prepare()
                Controller.SetMaxProgressBarValue(4)
                Controller.SetProgress(1, 4)
                Controller.CloseDialog()
            End Sub
        End Class
    End Class
End Namespace
