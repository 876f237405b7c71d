Namespace NTFSManagerPowerSearchWizardTests
    <Collection("mGlob state")>
    Public Class PowerSearchWizardTests

        ' A folder imported from a list file gets its options object under its lower-cased path, so the
        ' level Edit Folder Options sets there is the level the save writes. \\tmp\<name> is /tmp/<name>
        ' under MONO_IOMAP.
        <Fact>
        Public Sub ImportedFolderIsSavedWithTheLevelSetForIt()
            Dim name As String = "ps" & Guid.NewGuid().ToString("N")
            Dim folder As String = Path.Combine("/tmp", name)
            Directory.CreateDirectory(folder)
            Try
                Dim list As String = Path.Combine(folder, "list.txt")
                File.WriteAllText(list, "\\tmp\" & name & vbCrLf)
                Dim handler As New NTFSManagerAnalyser.DataHandler
                handler.GStr_Path = folder & "/"
                handler.CheckDb("Power Search")
                NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB
                Using wizard As New NTFSMANAGER.frmPowerSearchWizard()
                    Assert.True(wizard.ImportUNCFolderPathListFromFile(list))
                    Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
                    Dim folders As Collection = wizard.GetType().GetField("_collectedFolders", flags).GetValue(wizard)
                    CType(folders("\\tmp\" & name), ReportScheduling.SharedFolderOptions).SubFolderLevel = 2
                    wizard.GetType().GetMethod("SaveSharedFolders", flags).Invoke(wizard, New Object() {wizard.lvwFolders, "Report301", "task", folders, handler.DbName("Power Search"), ""})
                End Using
                Dim cn As Object = CreateObject("ADODB.Connection")
                cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & handler.DbName("Power Search"))
                Assert.Equal(2, CInt(cn.Execute("Select [Folder Level] from [tblSharedFoldersList]")(0).Value))
                cn.Close()
            Finally
                Directory.Delete(folder, True)
            End Try
        End Sub

        ' A search's workstation server saved for account enumeration is read back into the
        ' workstation list, not into the domain controller list.
        <Fact>
        Public Sub SavedWorkstationServerIsReadBackAsAWorkstation()
            Dim folder As String = Path.Combine(Path.GetTempPath(), "ps" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
            Directory.CreateDirectory(folder)
            Try
                NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB
                ReportScheduling.StartupHelpers.GObj_DataHandler = New NTFSManagerAnalyser.DataHandler With {.GStr_Path = folder}
                Dim handler As NTFSManagerAnalyser.DataHandler = ReportScheduling.StartupHelpers.GObj_DataHandler
                handler.CheckDb("Power Search")
                ReportScheduling.DomainTreeHelpers.SaveSelectedServerForAccountEnumeration("Search1", handler.DbName("Power Search"), handler.GetTableResName("Power Search"), "", "", 1, "WS01", "CORP")
                Dim controllers As New Dictionary(Of String, String), workstations As New Dictionary(Of String, String), dcOption As Integer
                ReportScheduling.DomainTreeHelpers.GetSavedSearchAccountEnumerationDetails("Search1", "", controllers, dcOption, workstations)
                Assert.Equal("CORP", workstations("WS01"))
                Assert.Empty(controllers)
            Finally
                Directory.Delete(folder, True)
            End Try
        End Sub

    End Class
End Namespace
