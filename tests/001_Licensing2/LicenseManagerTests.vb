' Test of 001's licence check as the program reads it (007's mGlob.CheckEval, called at start and
' after the about dialog): a data folder holding no licence leaves the product an evaluation.

Namespace Licensing2Tests
    ' The licence manager builds a form; Mono's Windows Forms must not be started from two test
    ' threads at once, so this runs in the collection of the other form-building tests.
    <Collection("mGlob state")>
    Public Class LicenseManagerTests

        <Fact>
        Public Sub UnlicensedDataFolderRunsAsEvaluation()
            Dim dataPath As String = Path.Combine(Path.GetTempPath(), "lic-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dataPath)
            Try
                mGlob.CommonApplicationPath = dataPath
                mGlob.gVssEvalType = mGlob.VSSEvalType.VssEvalTypeFull
                mGlob.CheckEval(False)
                Assert.Equal(mGlob.VSSEvalType.VssEvalTypeEval, mGlob.gVssEvalType)
                Dim manager As New Licensing2.LicenseManager()
                manager.SetDataPath(dataPath)
                Assert.False(manager.IsValid)
                Assert.False(manager.IsActivated)
            Finally
                mGlob.CommonApplicationPath = Nothing
                Directory.Delete(dataPath, True)
            End Try
        End Sub

    End Class
End Namespace
