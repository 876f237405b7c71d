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
    End Class
End Namespace
