Namespace NTFSManagerWizardTests
    ' The Apply CAP wizard moves between its steps by the number written on each step tab
    ' ("1" to "4"): Next stops on step 4 and Back on step 1.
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

    End Class
End Namespace
