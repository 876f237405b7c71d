Imports System.IO
Imports Xunit

Namespace Licensing2Tests
    ' The licence manager builds a form; Mono's Windows Forms must not be started from two test
    ' threads at once, so this runs in the collection of the other form-building tests.
    <Collection("mGlob state")>
    Public Class LicenseManagerTests

        ' The licence manager set up as the about/licence path sets it up, on a data folder holding
        ' no licence: the product reads as unlicensed and not activated.
        <Fact>
        Public Sub UnlicensedDataFolderStaysUnlicensed()
            Dim dataPath As String = Path.Combine(Path.GetTempPath(), "lic-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dataPath)
            Try
                Dim manager As New Licensing2.LicenseManager()
                manager.SetDataPath(dataPath)
                manager.Product = "NTFS Security Manager"
                manager.Owner = "NTFSSecurityManager"
                Assert.False(manager.IsValid)
                Assert.False(manager.IsActivated)
            Finally
                Directory.Delete(dataPath, True)
            End Try
        End Sub

    End Class
End Namespace
