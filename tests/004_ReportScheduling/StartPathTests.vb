Namespace ReportSchedulingTests
    ' The main program's start path (My/MyApplication.vb's Startup handler) against a data folder made
    ' for the test: the database settings file, then CheckRequiredDlls, CheckMDAC and Initialize.
    <Collection("mGlob state")>
    Public Class StartPathTests
        Implements IDisposable

        Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "startpath-" & Guid.NewGuid().ToString("N"))

        Public Sub Dispose() Implements IDisposable.Dispose
            NTFSManagerCommon.mGlob.CommonAppDataPath = Nothing
            If Directory.Exists(root) Then Directory.Delete(root, True)
        End Sub

        ' The configuration file points CurrentPath at <root>/Data/NTFS Security Manager 2.x.
        Private Function MakeDataFolder() As String
            NTFSManagerCommon.mGlob.CommonAppDataPath = Path.Combine(root, "ProgramData")
            ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath = Path.Combine(root, "Data")
            ProductConfiguration.ConfigurationManager.Serialize()
            Dim dataPath As String = NTFSManagerCommon.mGlob.RetrieveDataFromConfiguration()
            Directory.CreateDirectory(Path.Combine(dataPath, "Settings"))
            Return dataPath
        End Function

        ' First run: DatabaseDetails.xml is created with the chosen back end and read back by
        ' FindDatabase; a later update keeps the values already in the file.
        <Fact>
        Public Sub DatabaseSettingsAreCreatedReadBackAndNotOverwritten()
            Dim file As String = Path.Combine(MakeDataFolder(), "Settings", "DatabaseDetails.xml")
            DomainTreeHelpers.CheckandCreateDatabaseSettings(file, "SQL", True, "SRV01", "admin", 1, 45, False)
            DomainTreeHelpers.CheckandUpdateDatabaseSettings(file, "MDB", False, "", "", 0, 30, True)

            Dim isWindows As Boolean, server As String = "", user As String = ""
            Assert.Equal("SQL", StartupHelpers.FindDatabase(file, isWindows, server, user))
            Assert.True(isWindows)
            Assert.Equal("SRV01", server)
            Assert.Equal("admin", user)
            Dim mode As Integer
            Assert.True(StartupHelpers.FindEnumMode(file, mode))
            Assert.Equal(1, mode)
            Dim days As Integer, include As Boolean = True
            Assert.True(StartupHelpers.FindLastlogonFilterDate(file, days, include))
            Assert.Equal(45, days)
            Assert.False(include)
        End Sub

        ' The configuration wizard's database settings: SQL Server with Windows authentication is
        ' saved as Windows login, with the server named.
        <Fact>
        Public Sub WizardSavesWindowsLoginWithTheServerName()
            Dim file As String = Path.Combine(MakeDataFolder(), "Settings", "DatabaseDetails.xml")
            Using wizard As New NTFSMANAGER.frmStartupWizard()
                wizard.SqlDatabaseRadio.Checked = True
                wizard.WindowsAuthRadio.Checked = True
                wizard.SqlServerNameTextBox.Text = "SRV01"
                wizard.UpdateDatabaseSettings()
            End Using
            Dim isWindows As Boolean, server As String = "", user As String = ""
            Assert.Equal("SQL", StartupHelpers.FindDatabase(file, isWindows, server, user))
            Assert.True(isWindows)
            Assert.Equal("SRV01", server)
        End Sub

        ' No settings file: FindDatabase gives an empty name and leaves the outputs as passed.
        <Fact>
        Public Sub FindDatabaseWithoutSettingsFileGivesNothing()
            Dim server As String = "keep", user As String = "keep", isWindows As Boolean = True
            Assert.Equal("", StartupHelpers.FindDatabase(Path.Combine(MakeDataFolder(), "Settings", "none.xml"), isWindows, server, user))
            Assert.Equal("keep", server)
        End Sub

        ' The configuration wizard's Finish saves the last-logon days and choice it was given.
        <Fact>
        Public Sub EnumerationSettingKeepsTheLastlogonDaysGiven()
            Dim file As String = Path.Combine(MakeDataFolder(), "Settings", "DatabaseDetails.xml")
            NTFSManagerCommon.ADConnectionManager.LastlogonFilterDate = 45
            NTFSManagerCommon.ADConnectionManager.IncludeLastlogonFilterDate = False
            DomainTreeHelpers.SetEnumerationSetting()
            Dim days As Integer, include As Boolean = True
            Assert.True(StartupHelpers.FindLastlogonFilterDate(file, days, include))
            Assert.Equal(45, days)
            Assert.False(include)
        End Sub

        ' The components are found, the test database and the default databases are made, and the
        ' domain list (a Windows host call here) fails through ARKInfo's own error path into the log.
        <Fact>
        Public Sub StartPathMakesTheDatabasesAndLogsTheHostCall()
            Dim dataPath As String = MakeDataFolder()
            NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB

            Assert.True(StartupHelpers.CheckRequiredDlls())
            StartupHelpers.CheckMDAC()
            StartupHelpers.Initialize()

            Assert.True(File.Exists(Path.Combine(dataPath, "NTFSManagerMain.lst")))
            Assert.True(File.Exists(Path.Combine(dataPath, "PowerSearch.dat")))
            Assert.NotNull(StartupHelpers.GObj_DataHandler)
            Assert.NotNull(NTFSManagerCommon.gobjConnectionMGR)
            Assert.Contains("NetServerEnum", File.ReadAllText(Path.Combine(dataPath, "NTFSSecurityManagerErrorLog.Log")))
        End Sub

    End Class
End Namespace
