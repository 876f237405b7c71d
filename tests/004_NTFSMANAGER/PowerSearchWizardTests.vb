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

        ' A listed folder that has no options object of its own is saved with the level of its own
        ' Level column, not with the options of the folder saved before it.
        <Fact>
        Public Sub FolderWithoutOptionsIsSavedWithItsOwnLevel()
            Dim folder As String = Path.Combine(Path.GetTempPath(), "ps" & Guid.NewGuid().ToString("N")) & "/"
            Directory.CreateDirectory(folder)
            Try
                Dim handler As New NTFSManagerAnalyser.DataHandler With {.GStr_Path = folder}
                handler.CheckDb("Power Search")
                NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB
                Using wizard As New NTFSMANAGER.frmPowerSearchWizard()
                    Dim folders As New Collection
                    folders.Add(New ReportScheduling.SharedFolderOptions With {.SharedFolderName = "\\SRV01\Data", .SubFolderLevel = 2}, "\\srv01\data")
                    wizard.lvwFolders.Items.Add("\\SRV01\Data").SubItems.AddRange(New String() {"True", "2"})
                    wizard.lvwFolders.Items.Add("\\SRV01\Home").SubItems.AddRange(New String() {"True", "3"})
                    Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
                    wizard.GetType().GetMethod("SaveSharedFolders", flags).Invoke(wizard, New Object() {wizard.lvwFolders, "Report301", "task", folders, handler.DbName("Power Search"), ""})
                End Using
                Dim cn As Object = CreateObject("ADODB.Connection")
                cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & handler.DbName("Power Search"))
                Assert.Equal(3, CInt(cn.Execute("Select [Folder Level] from [tblSharedFoldersList] where [Folder Path] = '\\SRV01\Home'")(0).Value))
                cn.Close()
            Finally
                Directory.Delete(folder, True)
            End Try
        End Sub

        ' Shares loaded for one computer stay in the dialog's share collection when the shares of
        ' another computer are added to the tree afterwards.
        <Fact>
        Public Sub SharesOfAnEarlierComputerStayCollected()
            Dim file As String = Path.Combine(Path.GetTempPath(), "Enum-" & Guid.NewGuid().ToString("N") & ".ark")
            CreateObject("ADOX.Catalog").Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & file)
            Dim cn As Object = CreateObject("ADODB.Connection")
            cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & file)
            cn.Execute("Create table [tblShares] ([DomainName] Text(255),[ServerName] Text(255),[Share Path] Text(255))")
            cn.Execute("Insert into [tblShares] values ('CORP\corp.local','\\SRV01','\\SRV01\Data')")
            cn.Execute("Insert into [tblShares] values ('CORP\corp.local','\\SRV02','\\SRV02\Home')")
            cn.Close()
            NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB
            Try
                Using dialog As New NTFSMANAGER.frmShareFolderSelection()
                    Dim load As MethodInfo = dialog.GetType().GetMethod("LoadDataIntoTRVWReportsRef", BindingFlags.NonPublic Or BindingFlags.Instance)
                    load.Invoke(dialog, New Object() {New List(Of String) From {"SRV01"}, dialog.ShareTreeView, file, "", False})
                    load.Invoke(dialog, New Object() {New List(Of String) From {"SRV02"}, dialog.ShareTreeView, file, "", False})
                    Assert.True(dialog.colSharedFoldersInfo.Contains("\\srv01\data"))
                    Assert.True(dialog.colSharedFoldersInfo.Contains("\\srv02\home"))
                End Using
            Finally
                IO.File.Delete(file)
            End Try
        End Sub

        ' The permission check of step 2 collects checked permissions only: an unchecked child visited
        ' after a checked node is not added.
        <Fact>
        Public Sub UncheckedChildAfterACheckedNodeIsNotCollected()
            Using wizard As New NTFSMANAGER.frmPowerSearchWizard(), tree As New TreeView
                tree.Nodes.Add("Basic Permissions").Checked = True
                tree.Nodes.Add("Advanced Permissions").Nodes.Add("Append Data")
                Dim args As Object() = {tree}
                Assert.True(wizard.GetType().GetMethod("IsNodeChecked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(wizard, args))
                Assert.Equal({"Basic Permissions"}, wizard.BasicPermissions)
                Assert.Empty(wizard.AdvancedPermissions)
            End Using
        End Sub

        ' A saved search's user flag is read back as it was stored.
        <Fact>
        Public Sub SavedSearchReadsBackItsUserFlag()
            Dim folder As String = Path.Combine(Path.GetTempPath(), "ps" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
            Directory.CreateDirectory(folder)
            Try
                NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB
                ReportScheduling.StartupHelpers.GObj_DataHandler = New NTFSManagerAnalyser.DataHandler With {.GStr_Path = folder}
                ReportScheduling.StartupHelpers.GObj_DataHandler.CheckDb("Power Search")
                Dim cn As Object = CreateObject("ADODB.Connection")
                cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & ReportScheduling.StartupHelpers.GObj_DataHandler.DbName("Power Search"))
                cn.Execute("Insert into [tblSearchReports] values ('Search1', '', 'N', 0, '', 'Y', 'N', 'N', 'DACL', 'Y')")
                cn.Close()
                Dim user As Boolean = False
                ReportScheduling.DomainTreeHelpers.GetReportDetails("Search1", False, 0, "", User:=user)
                Assert.True(user)
            Finally
                Directory.Delete(folder, True)
            End Try
        End Sub

    End Class
End Namespace
