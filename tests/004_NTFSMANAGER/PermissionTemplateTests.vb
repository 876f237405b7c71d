Namespace NTFSManagerPermissionWizardTests
    ' Grant and revoke templates, each test's saved into a Permission Manager file of its own folder.
    <Collection("mGlob state")>
    Public Class PermissionTemplateTests
        Implements IDisposable

        Private ReadOnly folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "template-" & Guid.NewGuid().ToString("N")) & IO.Path.DirectorySeparatorChar

        Public Sub New()
            IO.Directory.CreateDirectory(folder)
            NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB
            ReportScheduling.StartupHelpers.GObj_DataHandler = New NTFSManagerAnalyser.DataHandler With {.GStr_Path = folder}
            ReportScheduling.StartupHelpers.GObj_DataHandler.CheckDb("Permission Manager")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            IO.Directory.Delete(folder, True)
        End Sub

        ' A saved grant template gives back the rules chosen: "Add the new permissions to the
        ' account's existing permissions" comes back chosen, "Replace all child objects..." unticked.
        <Fact>
        Public Sub SavedGrantTemplateGivesBackTheRulesChosen()
            Using wizard As New NTFSMANAGER.frmGrantPermissionWizard()
                wizard._optDeny.Checked = True
                wizard.DenyRadioButton2.Checked = True
                wizard.SaveSearch(False, "T1")
            End Using
            Using wizard As New NTFSMANAGER.frmGrantPermissionWizard()
                wizard.InitializePermissionApplyRules("T1")
                Assert.True(wizard.DenyRadioButton2.Checked)
                Assert.False(wizard.AllowRadioButton.Checked)
                Assert.False(wizard._chkInheritPermissions.Checked)
            End Using
        End Sub

        ' "Revoke a selected set of accounts" is saved as that mode, so View Details reads it back as
        ' the selected set (and lists its accounts), not as "Revoke all existing accounts".
        <Fact>
        Public Sub SelectedSetTemplateIsSavedAsTheSelectedSet()
            Using wizard As New NTFSMANAGER.frmRevokePermissionWizard()
                wizard.ApplyToFilesRadio.Checked = True
                wizard.InheritRadio.Checked = True
                wizard.lvwSelectedAccounts.Items.Add("host\alice", "HOST\alice", "")
                wizard.SaveSearch(False, "T1")
            End Using
            Dim all, selected As Boolean
            ReportScheduling.DomainTreeHelpers.GetSelectedRevokeOptions("T1", all, selected, False, False, False, False, False)
            Assert.True(selected)
            Assert.False(all)
        End Sub

        ' Opening a saved "Revoke all existing accounts" template chooses that mode again on the
        ' first page.
        <Fact>
        Public Sub OpenedTemplateChoosesItsRevokeMode()
            Using wizard As New NTFSMANAGER.frmRevokePermissionWizard()
                wizard.ApplyToFolderRadio.Checked = True
                wizard.SaveSearch(False, "T2")
            End Using
            Using wizard As New NTFSMANAGER.frmRevokePermissionWizard()
                wizard.LoadExistingSearch("T2")
                Assert.True(wizard.ApplyToFolderRadio.Checked)
            End Using
        End Sub

        ' A folder without options of its own is saved with its own row's settings (no subfolders,
        ' level 2), not with those of the folder saved before it.
        <Fact>
        Public Sub FolderWithoutOptionsIsSavedWithItsOwnSettings()
            Dim options As New Collection
            options.Add(New ReportScheduling.SharedFolderOptions With {.SharedFolderName = "a", .SubFolderLevel = 5}, "\\srv\a")
            Using wizard As New NTFSMANAGER.frmRevokePermissionWizard()
                GetType(NTFSMANAGER.frmRevokePermissionWizard).GetField("SelectedServers", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(wizard, options)
                wizard.lvwFolders.Items.Add("\\srv\a")
                wizard.lvwFolders.Items.Add("\\srv\b").SubItems.AddRange({"False", "2"})
                wizard.SaveSearch(False, "T3")
            End Using
            Dim cn As Object = CreateObject("ADODB.Connection")
            cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & ReportScheduling.StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
            Dim rs As Object = cn.Execute("Select [Folder Level],[Include subFolders] from [tblRevokeSharedFoldersList] where [Folder Path]='\\srv\b'")
            Assert.False(rs.EOF)
            Assert.Equal(2, CInt(rs("Folder Level").Value))
            Assert.False(CBool(rs("Include subFolders").Value))
            cn.Close()
        End Sub

        ' A saved revoke template's folder row without a path adds no folder: the folder lists
        ' read back hold the saved folder alone, not an empty path after it.
        <Fact>
        Public Sub FolderRowWithoutPathGivesNoFolder()
            Dim cn As Object = CreateObject("ADODB.Connection")
            cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & ReportScheduling.StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
            cn.Execute("Insert into [tblRevokeSharedFoldersList] ([TaskName],[ServerName],[Folder Path],[Include subFolders],[Include Files]) values ('T1','HOST','\\HOST\share',True,False)")
            cn.Execute("Insert into [tblRevokeSharedFoldersList] ([TaskName],[ServerName],[Include subFolders],[Include Files]) values ('T1','HOST',True,False)")
            cn.Close()
            Dim folders As New List(Of String)
            ReportScheduling.DomainTreeHelpers.GetSavedShareFolderListforRevoke("T1", folders)
            Assert.Equal({"\\HOST\share"}, folders)
            folders.Clear()
            ReportScheduling.DomainTreeHelpers.GetSavedSearchShareFolderListforRevoke("T1", folders, False, False)
            Assert.Equal({"\\HOST\share"}, folders)
        End Sub

        ' A revoke policy row without a policy keeps the policy saved before it.
        <Fact>
        Public Sub PolicyRowWithoutPolicyKeepsTheSavedPolicy()
            Dim cn As Object = CreateObject("ADODB.Connection")
            cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & ReportScheduling.StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
            cn.Execute("Insert into [tblRevokeCentralPolicyDetails] values ('T1','Finance','Finance')")
            cn.Execute("Insert into [tblRevokeCentralPolicyDetails] ([TaskName],[Policy Name]) values ('T1','Finance')")
            cn.Close()
            Dim policy As String = ""
            ReportScheduling.DomainTreeHelpers.GetSelectedCAPforRevokeCAP("T1", policy)
            Assert.Equal("Finance", policy)
        End Sub

        ' A saved template without a description is listed with an empty one, and so is the
        ' template after it, in each template list and in the saved power searches.
        <Fact>
        Public Sub TemplateWithoutDescriptionIsListed()
            ReportScheduling.StartupHelpers.GObj_DataHandler.CheckDb("Power Search")
            For Each db In {"Permission Manager", "Power Search"}
                Dim cn As Object = CreateObject("ADODB.Connection")
                cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & ReportScheduling.StartupHelpers.GObj_DataHandler.DbName(db))
                For Each table In If(db = "Power Search", {""}, {"Grant", "Revoke", "Copy", "ApplyCAP", "RevokeCAP"})
                    cn.Execute("Insert into [tbl" & table & "SearchReports] ([TaskName]) values ('T1')")
                    cn.Execute("Insert into [tbl" & table & "SearchReports] ([TaskName],[Description]) values ('T2','b')")
                Next
                cn.Close()
            Next
            For Each templates In {ReportScheduling.DomainTreeHelpers.LoadSavedReportsforGrant("Permission Manager"), ReportScheduling.DomainTreeHelpers.LoadSavedReportsforRevoke("Permission Manager"),
                                   ReportScheduling.DomainTreeHelpers.LoadSavedReportsforCopy("Permission Manager"), ReportScheduling.DomainTreeHelpers.LoadSavedReportsforApplyCAP("Permission Manager"),
                                   ReportScheduling.DomainTreeHelpers.LoadSavedReportsforRevokeCAP("Permission Manager"), ReportScheduling.DomainTreeHelpers.LoadSavedSearchReports()}
                Assert.Equal({"", "b"}, templates.Values)
            Next
        End Sub

        ' Deleting a saved Apply CAP template (answered Yes) takes it off the list; a revoke template
        ' of the same name stays.
        <Fact>
        Public Sub DeletedApplyCapTemplateLeavesTheListAndTheRevokeTemplateStays()
            NTFSManagerCommon.mGlob.CommonAppDataPath = folder
            ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath = folder
            ProductConfiguration.ConfigurationManager.Serialize()
            Try
                IO.Directory.CreateDirectory(NTFSManagerCommon.mGlob.RetrieveDataFromConfiguration())
                ReportScheduling.StartupHelpers.GObj_DataHandler.GStr_Path = NTFSManagerCommon.mGlob.CurrentPath()
                ReportScheduling.StartupHelpers.GObj_DataHandler.CheckDb("Permission Manager")
                Dim cn As Object = CreateObject("ADODB.Connection")
                cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & ReportScheduling.StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
                cn.Execute("Insert into [tblApplyCAPSearchReports] ([TaskName],[Description]) values ('T1','cap')")
                cn.Execute("Insert into [tblRevokeSearchReports] ([TaskName],[Description]) values ('T1','revoke')")
                cn.Close()
                Using templates As New NTFSMANAGER.frmPermissionsTemplate(), answer As New System.Windows.Forms.Timer With {.Interval = 100}
                    templates.Show()
                    templates.lstSavedReports.Items.Cast(Of ListViewItem)().First(Function(i) i.SubItems(2).Text = "ApplyCAP").Selected = True
                    AddHandler answer.Tick, Sub()
                                                Dim dialog = Application.OpenForms.OfType(Of Form)().FirstOrDefault(Function(f) f.Modal)
                                                If dialog IsNot Nothing Then answer.Stop() : dialog.DialogResult = DialogResult.Yes
                                            End Sub
                    answer.Start()
                    templates.DeleteButton.PerformClick()
                End Using
                Assert.False(ReportScheduling.DomainTreeHelpers.LoadSavedReportsforApplyCAP("Permission Manager").ContainsKey("T1"))
                Assert.True(ReportScheduling.DomainTreeHelpers.LoadSavedReportsforRevoke("Permission Manager").ContainsKey("T1"))
            Finally
                NTFSManagerCommon.mGlob.CommonAppDataPath = Nothing
            End Try
        End Sub

    End Class
End Namespace
