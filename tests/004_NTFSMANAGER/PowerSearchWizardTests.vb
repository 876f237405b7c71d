Namespace NTFSManagerPowerSearchWizardTests
    <Collection("mGlob state")>
    Public Class PowerSearchWizardTests
        Implements IDisposable

        ' Each test's data folder, /tmp/<name> (\\tmp\<name> under MONO_IOMAP), removed after it.
        Private ReadOnly name As String = "ps" & Guid.NewGuid().ToString("N")
        Private ReadOnly folder As String = Path.Combine("/tmp", name) & "/"

        Public Sub Dispose() Implements IDisposable.Dispose
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        End Sub

        ' Makes the power search database in the test's folder, on the Access back end, with the data
        ' handler pointed there, and returns its file.
        Private Function MakeDatabase() As String
            Directory.CreateDirectory(folder)
            NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB
            ReportScheduling.StartupHelpers.GObj_DataHandler = New NTFSManagerAnalyser.DataHandler With {.GStr_Path = folder}
            ReportScheduling.StartupHelpers.GObj_DataHandler.CheckDb("Power Search")
            Return ReportScheduling.StartupHelpers.GObj_DataHandler.DbName("Power Search")
        End Function

        ' A folder imported from a list file gets its options object under its lower-cased path, so the
        ' level Edit Folder Options sets there is the level the save writes. \\tmp\<name> is /tmp/<name>
        ' under MONO_IOMAP.
        <Fact>
        Public Sub ImportedFolderIsSavedWithTheLevelSetForIt()
            Dim db As String = MakeDatabase()
            Dim list As String = Path.Combine(folder, "list.txt")
            File.WriteAllText(list, "\\tmp\" & name & vbCrLf)
            Using wizard As New NTFSMANAGER.frmPowerSearchWizard()
                Assert.True(wizard.ImportUNCFolderPathListFromFile(list))
                Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
                Dim folders As Collection = wizard.GetType().GetField("_collectedFolders", flags).GetValue(wizard)
                CType(folders("\\tmp\" & name), ReportScheduling.SharedFolderOptions).SubFolderLevel = 2
                wizard.GetType().GetMethod("SaveSharedFolders", flags).Invoke(wizard, New Object() {wizard.lvwFolders, "Report301", "task", folders, db, ""})
            End Using
            Dim cn As Object = CreateObject("ADODB.Connection")
            cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db)
            Assert.Equal(2, CInt(cn.Execute("Select [Folder Level] from [tblSharedFoldersList]")(0).Value))
            cn.Close()
        End Sub

        ' A search's workstation server saved for account enumeration is read back into the
        ' workstation list, not into the domain controller list.
        <Fact>
        Public Sub SavedWorkstationServerIsReadBackAsAWorkstation()
            Dim db As String = MakeDatabase()
            ReportScheduling.DomainTreeHelpers.SaveSelectedServerForAccountEnumeration("Search1", db, ReportScheduling.StartupHelpers.GObj_DataHandler.GetTableResName("Power Search"), "", "", 1, "WS01", "CORP")
            Dim controllers As New Dictionary(Of String, String), workstations As New Dictionary(Of String, String), dcOption As Integer
            ReportScheduling.DomainTreeHelpers.GetSavedSearchAccountEnumerationDetails("Search1", "", controllers, dcOption, workstations)
            Assert.Equal("CORP", workstations("WS01"))
            Assert.Empty(controllers)
        End Sub

        ' A listed folder that has no options object of its own is saved with the level of its own
        ' Level column, not with the options of the folder saved before it.
        <Fact>
        Public Sub FolderWithoutOptionsIsSavedWithItsOwnLevel()
            Dim db As String = MakeDatabase()
            Using wizard As New NTFSMANAGER.frmPowerSearchWizard()
                Dim folders As New Collection
                folders.Add(New ReportScheduling.SharedFolderOptions With {.SharedFolderName = "\\SRV01\Data", .SubFolderLevel = 2}, "\\srv01\data")
                wizard.lvwFolders.Items.Add("\\SRV01\Data").SubItems.AddRange(New String() {"True", "2"})
                wizard.lvwFolders.Items.Add("\\SRV01\Home").SubItems.AddRange(New String() {"True", "3"})
                Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
                wizard.GetType().GetMethod("SaveSharedFolders", flags).Invoke(wizard, New Object() {wizard.lvwFolders, "Report301", "task", folders, db, ""})
            End Using
            Dim cn As Object = CreateObject("ADODB.Connection")
            cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db)
            Assert.Equal(3, CInt(cn.Execute("Select [Folder Level] from [tblSharedFoldersList] where [Folder Path] = '\\SRV01\Home'")(0).Value))
            cn.Close()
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
            Dim cn As Object = CreateObject("ADODB.Connection")
            cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & MakeDatabase())
            cn.Execute("Insert into [tblSearchReports] values ('Search1', '', 'N', 0, '', 'Y', 'N', 'N', 'DACL', 'Y')")
            cn.Close()
            Dim user As Boolean = False
            ReportScheduling.DomainTreeHelpers.GetReportDetails("Search1", False, 0, "", User:=user)
            Assert.True(user)
        End Sub

    End Class
End Namespace
