Namespace NTFSManagerWizardTests
    ' The Apply CAP wizard moves between its steps by the number written on each step tab
    ' ("1" to "4"): Next stops on step 4 and Back on step 1. Its summary step exports the current
    ' policies.
    Public Class ApplyCapWizardStepTests

        <Fact>
        Public Sub StepsFollowTheTabNumbersAndStopAtBothEnds()
            Using wizard As New NTFSMANAGER.frmApplyCAP()
                Assert.False(wizard.cangoback())
                Assert.True(wizard.cangofront())
                For i As Integer = 1 To 4
                    wizard.gofront()
                Next
                Assert.False(wizard.cangofront())
                wizard.goback()
                Assert.True(wizard.cangofront())
                wizard.goback()
                wizard.goback()
                wizard.goback()
                Assert.False(wizard.cangoback())
            End Using
        End Sub

        ' Export Current Central Access Policies with no policy chosen still opens the report.
        <Fact>
        Public Sub ExportWithNoPolicyChosenOpensTheReport()
            Using wizard As New NTFSMANAGER.frmApplyCAP(), activator As New Timer With {.Interval = 50}
                ' No window manager raises Activated here: the timer does, so the progress dialog runs the job.
                AddHandler activator.Tick, Sub()
                                               For Each dialog As Form In Application.OpenForms.OfType(Of frmStatusDialogManager)().ToList()
                                                   GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dialog, {EventArgs.Empty})
                                               Next
                                           End Sub
                activator.Start()
                wizard.ItemListView.Items.Add(Path.GetTempPath())
                Assert.Null(wizard.TypeComboBox.SelectedItem)
                wizard.GetType().GetMethod("OnGenerateReportClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(wizard, {wizard.CloseButton, EventArgs.Empty})
                Dim report As Form = Application.OpenForms.OfType(Of NTFSMANAGER.frmManagerReport)().Single()
                Assert.Equal("Central Access Policies Manager Report", report.Text)
                report.Close()
                report.Dispose()
            End Using
        End Sub

    End Class
End Namespace
