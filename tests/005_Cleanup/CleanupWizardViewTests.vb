' Tests of 005's cleanup (CleanupWizardView.DoCleanup) on a data folder made for the run.

Namespace CleanupTests
    <Collection("mGlob state")>
    Public Class CleanupWizardViewTests
        Implements IDisposable

        Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "cleanup-" & Guid.NewGuid().ToString("N"))

        Public Sub Dispose() Implements IDisposable.Dispose
            NTFSManagerCommon.mGlob.CommonAppDataPath = Nothing
            NTFSManagerCommon.mGlob.CommonUserDataPath = Nothing
            If Directory.Exists(root) Then Directory.Delete(root, True)
        End Sub

        Private Class Host
            Implements Wizard.IFinishable
            Public Finished As Boolean
            Public Sub Finish() Implements Wizard.IFinishable.Finish
                Finished = True
            End Sub
        End Class

        ' A data folder for the run: the configuration file points the product at it, and it holds
        ' the product's files, a subfolder tree and the database details the cleanup reads first.
        Private Function MakeDataFolder(ByVal withDatabaseDetails As Boolean) As String
            NTFSManagerCommon.mGlob.CommonAppDataPath = Path.Combine(root, "ProgramData")
            ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath = Path.Combine(root, "Data")
            ProductConfiguration.ConfigurationManager.Serialize()
            Dim dataPath As String = NTFSManagerCommon.mGlob.RetrieveDataFromConfiguration()
            NTFSManagerCommon.mGlob.CommonUserDataPath = dataPath
            Directory.CreateDirectory(Path.Combine(dataPath, "Reports\2024"))
            For Each name As String In New String() {"NTFSManagerInfo.src", "Resources.mdb", "Scan.ark", "Main.lst", "Computers.dat", "Export.csv", "notes.txt", "Reports\r1.dat", "Reports\2024\r2.mdb"}
                File.WriteAllText(Path.Combine(dataPath, name), "x")
            Next
            If withDatabaseDetails Then
                Directory.CreateDirectory(Path.Combine(dataPath, "Settings"))
                File.WriteAllText(Path.Combine(dataPath, "Settings\DatabaseDetails.xml"), _
                    "<DATABASEPROFILE><Database_x0020_Details><DATABASE>MDB</DATABASE><Iswindows>true</Iswindows><SQLServerName>none</SQLServerName><SQLServerUserName>none</SQLServerUserName></Database_x0020_Details></DATABASEPROFILE>")
            End If
            Dim writer As IErrorLogWriter = ErrorLog.CreateErrorLogWriter(LogFileType.MakeDefaultErrorLogWriter)
            writer.ProductName = "NTFSSecurityManager"
            writer.ErrorLogPath = root
            Return dataPath
        End Function

        Private Function RunCleanup(ByVal host As Host) As Cleanup.CleanupWizardView
            Dim settings As New NTFSManagerTaskCleaner.CleanupSettings
            settings.CleanupScheduleTasks = True
            settings.CleanupWorkerFiles = True
            Dim view As New Cleanup.CleanupWizardView("CleanupProcess", settings, host)
            view.DoCleanup()
            Return view
        End Function

        <Fact>
        Public Sub DoCleanupDeletesTheDataFolder()
            Dim dataPath As String = MakeDataFolder(True)
            Dim host As New Host
            RunCleanup(host)
            Assert.False(Directory.Exists(dataPath))
            Assert.True(host.Finished)
        End Sub

        ' Without the database details nothing is cleaned; the log tells why and the wizard still
        ' finishes.
        <Fact>
        Public Sub DoCleanupWithoutDatabaseDetailsKeepsFilesAndLogs()
            Dim dataPath As String = MakeDataFolder(False)
            Dim host As New Host
            RunCleanup(host)
            Assert.True(File.Exists(Path.Combine(dataPath, "Resources.mdb")))
            Assert.Contains("Could not find the Schedule database information", File.ReadAllText(Path.Combine(root, "NTFSSecurityManagerErrorLog.txt")))
            Assert.True(host.Finished)
        End Sub

    End Class
End Namespace
