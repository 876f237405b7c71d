Namespace ReportSchedulingTests
    <Collection("mGlob state")>
    Public Class WizardAndTreeTests
        Implements IDisposable

        Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "wizard-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar

        Private ReadOnly mode As Integer = ADConnectionManager.EnumerationMode

        Public Sub New()
            Directory.CreateDirectory(folder)
            StartupHelpers.GObj_DataHandler = New NTFSManagerAnalyser.DataHandler With {.GStr_Path = folder}
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
            ADConnectionManager.EnumerationMode = mode
            mGlob.CommonAppDataPath = Nothing
            Directory.Delete(folder, True)
        End Sub

        ' Configures the test's "data" folder as the product's data folder, points the data handler
        ' at it and makes the named database there.
        Private Sub UseConfiguredDataFolder(ByVal database As String)
            Dim root As String = folder & "data"
            mGlob.CommonAppDataPath = root
            ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath = root
            ProductConfiguration.ConfigurationManager.Serialize()
            Directory.CreateDirectory(mGlob.RetrieveDataFromConfiguration())
            StartupHelpers.GObj_DataHandler.GStr_Path = mGlob.CurrentPath("", True)
            StartupHelpers.GObj_DataHandler.CheckDb(database)
        End Sub

        ' Opened at start (ShowWizard) on the database node, the wizard shows that page with the
        ' saved back end chosen and "Show at startup" ticked; closed unticked, the next start reads "N".
        <Fact>
        Public Sub WizardStartsFromTheSavedSettings()
            StartupHelpers.GObj_DataHandler.CheckDb("Filter")
            ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
            Using wizard As New NTFSMANAGER.frmStartupWizard(True)
                wizard.ToSelectNodeTag = NTFSMANAGER.frmStartupWizard.SQL_NODE
                wizard.Show()
                Assert.Equal("Database Settings", wizard.HeaderLabel.Text)
                Assert.True(wizard.SqlDatabaseRadio.Checked)
                Assert.True(wizard.StartupCheckBox.Checked)
                ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
                wizard.StartupCheckBox.Checked = False
                wizard.Close()
            End Using
            Dim showWizard As String = ""
            Assert.True(DomainTreeHelpers.GetStartupWizardSetting(showWizard))
            Assert.Equal("N", showWizard)
        End Sub

        ' A report window's root node ("Enterprise - DOMAINS") is no domain: it shows no report and
        ' empties the grid.
        <Fact>
        Public Sub RootNodeShowsNoReport()
            StartupHelpers.GObj_DataHandler.GStr_Resource = "Domains"
            Using window As New DomainsForm2()
                window.tvwEnterprise.SelectedNode = window.tvwEnterprise.Nodes.Add("", "Enterprise - DOMAINS", "net", "net")
                window.Grd1.ColumnCount = 2
                DomainTreeHelpers.NodeClicked(window, False, "", "", False)
                Assert.Equal(0, window.Grd1.ColumnCount)
            End Using
        End Sub

        ' A domain list filled without a root (DomainSelectionForm2, the report wizards) from the
        ' browser service's cached domains: filled again without clearing, each domain stays one node,
        ' also under Domains in the share chooser's tree (with or without computers under them).
        <Fact>
        Public Sub DomainTreeWithoutRootKeepsOneNodePerDomain()
            UseConfiguredDataFolder("DomainList")
            Dim cn As Object = CreateObject("ADODB.Connection")
            cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & StartupHelpers.GObj_DataHandler.DbName("DomainList"))
            cn.Execute("Insert into tblDomains ([Domain Name]) values ('CORP')")
            cn.Execute("Insert into tblDomains ([Domain Name]) values ('LAB')")
            cn.Close()
            ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService
            Using window As New Form, tree As New TreeView
                window.Controls.Add(tree)
                DomainTreeHelpers.FillTreeWithDomainsEX(tree, False, False, "computers", False)
                DomainTreeHelpers.FillTreeWithDomainsEX(tree, False, False, "computers", False)
                Assert.Equal({"CORP", "LAB"}, tree.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
                For Each onlyDomains As Boolean In {True, False}
                    tree.Nodes.Clear()
                    DomainTreeHelpers.FillTreeWithDomainsEXWithSeperator(tree, onlyDomains, False, "computers", False)
                    DomainTreeHelpers.FillTreeWithDomainsEXWithSeperator(tree, onlyDomains, False, "computers", False)
                    Assert.Equal({"CORP", "LAB"}, tree.Nodes("Slash").Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
                Next
            End Using
        End Sub

        ' The report wizards' folder list (tick boxes) counts only ticked folders as chosen; a
        ' folder list without tick boxes counts every folder it lists.
        <Fact>
        Public Sub OnlyTickedFoldersCountAsChosen()
            Using ticked As New ListView With {.CheckBoxes = True}, listed As New ListView()
                ticked.Items.Add("\\SRV01\Data")
                ticked.Items.Add("\\SRV01\Users")
                Assert.False(DomainTreeHelpers.IsAnySharedFolderSelectedInListview(ticked))
                ticked.Items(1).Checked = True
                Assert.True(DomainTreeHelpers.IsAnySharedFolderSelectedInListview(ticked))
                listed.Items.Add("\\SRV01\Data")
                Assert.True(DomainTreeHelpers.IsAnySharedFolderSelectedInListview(listed))
            End Using
        End Sub

        ' Share selection for a server report: a ticked node without children is passed over and
        ' the hosts ticked under the next node are still listed.
        <Fact>
        Public Sub TickedNodeWithoutChildrenLeavesTheOtherHostsListed()
            Using dialog As New ShareSelectionForm
                dialog.gobjReportInfo = New NTFSMANAGER.SearchInfo With {.IsDomainReport = False, .MaximumServerSelection = -1}
                dialog.tvwEnterprise.Nodes.Add("SRV0", "SRV0").Checked = True
                dialog.tvwEnterprise.Nodes.Add("CORP", "CORP").Nodes.Add("DC", "Servers").Nodes.Add("CORP\SRV1", "SRV1").Checked = True
                dialog.GetType().GetMethod("PopulateSelectedTree", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dialog, {dialog.tvwEnterprise, False})
                Assert.Equal("SRV1", dialog.tvwSelected.Nodes(0).Text)
            End Using
        End Sub

        ' A permission wizard's share selection (operation mode) with its hosts from a scan
        ' profile: OK saves the profile's hosts for the report.
        <Fact>
        Public Sub OkSavesTheScanProfilesHostsForAWizardsReport()
            UseConfiguredDataFolder("Reports")
            Dim profile As New ScanProfile
            Assert.True(profile.Initialize(mGlob.CurrentPath("", True), mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True), "2.0"))
            Assert.True(profile.CreateProfileFromComputerList("Lab", ScanProfile.ScanProfileTypeEnum.spTypeSelectedComputerList, ScanProfile.ScanProfileCreationDispositionEnum.spDispositionCreateNew, New String() {"CORP\FS1"}))
            Using dialog As New ShareSelectionForm
                dialog.gobjReportInfo = New NTFSMANAGER.SearchInfo With {.IsPermissionsReport = True, .OperationMode = True, .ReportName = "Report211", .EnumObjectType = "Reports-Enumeration-Shares"}
                dialog.GetType().GetField("_hostInputOption", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(dialog, ReportHostInputOptionEnum.HostInputOptionFromScanProfile)
                DomainTreeHelpers.LoadSavedProfiles(dialog.cboScanProfiles)
                dialog.cboScanProfiles.SelectedIndex = 1
                dialog.GetType().GetMethod("OnOkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dialog, {dialog.cmdOK, EventArgs.Empty})
            End Using
            Dim cn As Object = CreateObject("ADODB.Connection")
            cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & StartupHelpers.GObj_DataHandler.DbName("Reports"))
            Dim rs As Object = cn.Execute("Select [Host Name] from tblHostsListForObjectEnum where [Report Name] = 'Report211'")
            Dim host As String = If(rs.EOF, "", CStr(rs(0).Value))
            cn.Close()
            Assert.Equal("DCORP\FS1", host)
        End Sub

        ' Share selection reloading a domain scheduled host by host: a saved host that has no node
        ' in the tree leaves the host ticked before it ticked.
        <Fact>
        Public Sub SavedHostWithoutANodeLeavesTheHostBeforeItTicked()
            StartupHelpers.GObj_DataHandler.CheckDb("TempScheduleInfo")
            Dim cn As Object = CreateObject("ADODB.Connection")
            cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
            cn.Execute("Insert into tblSchedules ([Src Name],[STab]) values ('CORP','Weekly')")
            cn.Execute("Insert into tblDomainScanOption ([Report Name],[Domain Name],[Scan Option]) values ('Weekly','CORP',1)")
            cn.Execute("Insert into tblDomainSummaryHostsList ([Domain Name],[Host Name]) values ('CORP','SRV1')")
            cn.Execute("Insert into tblDomainSummaryHostsList ([Domain Name],[Host Name]) values ('CORP','SRV2')")
            cn.Close()
            Using dialog As New ShareSelectionForm
                dialog.gobjReportInfo = New NTFSMANAGER.SearchInfo With {.IsDomainReport = True}
                Dim host As TreeNode = dialog.tvwEnterprise.Nodes.Add("CORP", "CORP").Nodes.Add("DCORP\SRV1", "SRV1")
                dialog.GetType().GetMethod("LoadDomainHostChecks", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dialog, {dialog.tvwEnterprise, "Weekly", True})
                Assert.True(host.Checked)
            End Using
        End Sub

        ' A domain's controllers filled at the top of a tree, with no domain node, in Active Directory
        ' mode: the credentials dialog closed, the fill lists its result there and ends.
        <Fact>
        Public Sub ControllersFilledWithoutADomainNodeEndTheFill()
            UseConfiguredDataFolder("DomainList")
            ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory
            Using window As New Form, tree As New TreeView, closer As New System.Windows.Forms.Timer With {.Interval = 200}
                window.Controls.Add(tree)
                AddHandler closer.Tick, Sub() System.Windows.Forms.Application.OpenForms.OfType(Of frmConnectionManager)().ToList().ForEach(Sub(dialog) dialog.Close())
                closer.Start()
                DomainTreeHelpers.FillTreeWithComputers_OnlyDC(tree, Nothing, False, "greencomputer", "CORP", False)
                Assert.Equal("No Servers/Workstations found", tree.Nodes(0).Text)
                Assert.False(DomainTreeHelpers.Processing)
            End Using
        End Sub

        ' A domain node already marked in error with no child left, filled again in Active Directory
        ' mode (credentials dialog closed): the fill fails on the missing child and still ends, with
        ' the wait cursor dropped; so does the fill of all its computers.
        <Fact>
        Public Sub FailedFillOfADomainNodeEndsTheFill()
            ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory
            Using window As New Form, tree As New TreeView, closer As New System.Windows.Forms.Timer With {.Interval = 200}
                window.Controls.Add(tree)
                Dim domain As TreeNode = tree.Nodes.Add("CORP", "CORP", "domainerror")
                AddHandler closer.Tick, Sub() System.Windows.Forms.Application.OpenForms.OfType(Of frmConnectionManager)().ToList().ForEach(Sub(dialog) dialog.Close())
                closer.Start()
                Assert.Throws(Of NullReferenceException)(Sub() DomainTreeHelpers.FillTreeWithComputers_OnlyDC(tree, domain, False, "greencomputer", "", True))
                Assert.False(DomainTreeHelpers.Processing)
                Assert.Equal(Cursors.Default, Cursor.Current)
                Assert.Throws(Of NullReferenceException)(Sub() DomainTreeHelpers.FillTreeWithComputersEX(tree, domain, False, "greencomputer", "", True))
                Assert.False(DomainTreeHelpers.Processing)
            End Using
        End Sub

        ' The folder report's share dialog: when filling its share tree fails (here no report
        ' window to read the host from), the dialog is enabled again, so it can still be cancelled.
        <Fact>
        Public Sub ShareDialogIsEnabledAfterAFailedFill()
            Using dialog As New FolderPermissionsDialog
                dialog.GetType().GetMethod("FillTreeWithShares", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dialog, {dialog.tvwShares})
                Assert.True(dialog.Enabled)
            End Using
        End Sub

    End Class
End Namespace
