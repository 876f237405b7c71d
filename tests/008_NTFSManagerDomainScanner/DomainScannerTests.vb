' Tests of 008: DomainProfile's domain-name rules and text import, a ScanProfile created, read
' and deleted in a temporary data folder through the stubs/ ADODB and ADOX replacement, and the scan
' profile manager's dialogs.

Namespace DomainScannerTests
    <Collection("mGlob state")>
    Public Class DomainScannerTests
        Implements IDisposable

        Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "h008-" & Guid.NewGuid().ToString("N"))

        Public Sub New()
            Directory.CreateDirectory(root)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Directory.Exists(root) Then Directory.Delete(root, True)
        End Sub

        <Fact>
        Public Sub IsValidDomainNameRejectsLongNamesAndReservedCharacters()
            Dim profile As New DomainProfile
            Dim msg As String = Nothing
            Assert.True(profile.IsValidDomainName("CORP.LOCAL", msg))
            Assert.False(profile.IsValidDomainName("ABCDEFGHIJKLMNOP", msg))
            Assert.Equal("Domain name cannot be greater than 15 characters", msg)
            Assert.False(profile.IsValidDomainName("CORP\SALES", msg))
            Assert.Equal("Domain name cannot contain backslash (\)", msg)
            Assert.False(profile.IsValidDomainName(".CORP", msg))
            Assert.False(profile.IsValidDomainName("MY CORP", msg))
            Assert.False(profile.IsValidDomainName("", msg))
            Assert.Equal("Domain name cannot be empty", msg)
        End Sub

        ' Find in a report window: each literal of the pattern is looked for after the one before.
        <Fact>
        Public Sub FindMatchesLiteralsInTheirOrder()
            Dim find As MethodInfo = GetType(FindData).GetMethod("strLike", BindingFlags.NonPublic Or BindingFlags.Instance)
            Assert.True(CBool(find.Invoke(New FindData, {"xabyab", "*ab*ab*"})))
            Assert.False(CBool(find.Invoke(New FindData, {"domain admins", "*admins*domain*"})))
        End Sub

        ' Find in a report window: an empty cell is no match, whatever the cell before it held.
        <Fact>
        Public Sub FindCountsNoEmptyCell()
            Using grid As New DataGridView With {.ColumnCount = 2, .AllowUserToAddRows = False}
                grid.Rows.Add("Domain Admins", Nothing)
                Dim find As New FindData
                Dim field As Func(Of String, FieldInfo) = Function(name) GetType(FindData).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance)
                field("objDataGrid").SetValue(find, grid)
                field("strSearchStr").SetValue(find, "*admins*")
                find.SearchGrid()
                Assert.Equal(1, CInt(field("lngOccurCount").GetValue(find)))
            End Using
        End Sub

        ' Expanding a domain whose computers are already listed, from the stored list or from Active
        ' Directory, leaves the domain and its first computer as they are.
        <Fact>
        Public Sub ExpandingALoadedDomainAgainKeepsItsComputers()
            Dim utilities As Type = GetType(ScanProfile).Assembly.GetType("ShareSelection.ScanUtilities")
            Using tree As New TreeView
                For Each expand As Action(Of TreeNode) In {
                        Sub(domain) utilities.GetMethod("LoadComputersToTree").Invoke(Nothing, {"Hosts.lst", domain, Nothing, tree, "", "SCPRCOMP"}),
                        Sub(domain) utilities.GetMethod("LoadComputersToTreeForAD").Invoke(Nothing, {domain, tree, "", "SCPRCOMP"})}
                    Dim corp As TreeNode = tree.Nodes.Add("corp", "CORP", "aunchecked", "aunchecked")
                    corp.Nodes.Add("corp\pc1", "PC1", "aunchecked", "aunchecked")
                    expand(corp)
                    Assert.Equal({"aunchecked", "PC1"}, {corp.ImageKey, corp.FirstNode.Text})
                    corp.Remove()
                Next
            End Using
        End Sub

        ' Add from network: only the domains ticked in the browse tree join the domain profile.
        <Fact>
        Public Sub BrowsedDomainsAreOnlyTheTickedOnes()
            Using form As New frmDomainProfile, tree As New TreeView
                Dim enterprise As TreeNode = tree.Nodes.Add("Enterprise")
                enterprise.Nodes.Add("CORP").Checked = True
                enterprise.Nodes.Add("SALES")
                Dim picked As New List(Of String)
                GetType(frmDomainProfile).GetMethod("ReadCheckedNodesInTreeView", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {tree, picked})
                Assert.Equal({"CORP"}, picked)
            End Using
        End Sub

        ' A computer listed straight under its domain (enumeration mode 0) keeps that domain in its
        ' "domain\host" key, which the account collection and the restored selection read.
        <Fact>
        Public Sub ServerUnderItsDomainIsKeyedWithTheDomain()
            Using view As New ServerSelection("Servers", New UserProfileInfo), tree As New TreeView
                Dim server As TreeNode = tree.Nodes.Add("DCORP", "CORP").Nodes.Add("DCORP\PC1", "PC1")
                server.Tag = "server"
                Dim picked As New Dictionary(Of String, String)
                view.AddSelecetedPermisisonstoDictionary(server, picked)
                Assert.Equal({"CORP\PC1"}, picked.Keys)
            End Using
        End Sub

        <Fact>
        Public Sub ImportDomainNamesFromTextFileSortsEntriesAndKeepsTheFirstOfDuplicates()
            Dim file As String = Path.Combine(root, "domains.txt")
            IO.File.WriteAllText(file, "CORP,SALES" & vbCrLf & "BAD|NAME" & vbCrLf & "CORP" & vbCrLf)
            Dim valid As New Dictionary(Of String, String)
            Dim invalid As New Dictionary(Of String, String)
            Dim profile As New DomainProfile
            profile.ImportDomainNamesFromTextFile(file, valid, invalid)
            Assert.Equal(New String() {"CORP", "SALES"}, valid.Keys.ToArray())
            Assert.Equal("Domain name cannot contain (|)", invalid("BAD|NAME"))
            Assert.Equal(1, invalid.Count)
        End Sub

        ' A ScanProfile initialized on the test's data folder.
        Private Function NewProfile() As ScanProfile
            mGlob.CommonAppDataPath = root
            ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath = Path.Combine(root, "data")
            ProductConfiguration.ConfigurationManager.Serialize()
            Directory.CreateDirectory(mGlob.RetrieveDataFromConfiguration())
            ADConnectionManager.BackEndDatabase = 0

            NewProfile = New ScanProfile
            Assert.True(NewProfile.Initialize(mGlob.CurrentPath("", True), mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True), "2.0"))
        End Function

        <Fact>
        Public Sub ScanProfileIsCreatedReadAndDeleted()
            Dim profile As ScanProfile = NewProfile()
            Dim hosts As Object = New String() {"CORP\FS1", "CORP\FS2"}
            Assert.True(profile.CreateProfileFromComputerList("Lab", ScanProfile.ScanProfileTypeEnum.spTypeSelectedComputerList, ScanProfile.ScanProfileCreationDispositionEnum.spDispositionCreateNew, hosts))
            ' A second profile of the same name is refused.
            Assert.ThrowsAny(Of Exception)(Function() profile.CreateProfileFromComputerList("Lab", ScanProfile.ScanProfileTypeEnum.spTypeSelectedComputerList, ScanProfile.ScanProfileCreationDispositionEnum.spDispositionCreateNew, hosts))

            Dim profileType As ScanProfile.ScanProfileTypeEnum
            Assert.True(profile.GetProfileType("Lab", profileType))
            Assert.Equal(ScanProfile.ScanProfileTypeEnum.spTypeSelectedComputerList, profileType)
            Dim computers As Object = Nothing
            Dim count As Object = Nothing
            Assert.True(profile.GetProfileComputerList("Lab", "CORP", computers, count))
            Assert.Equal(2, CInt(count))

            Assert.True(profile.DeleteProfile("Lab"))
            Assert.False(profile.ScanProfileExists("Lab"))
        End Sub

        ' OK in the share profile dialog when the profile file cannot be opened saves nothing, and
        ' the dialog does not close as saved.
        <Fact>
        Public Sub ShareProfileThatSavesNothingDoesNotCloseWithOK()
            ADConnectionManager.BackEndDatabase = 0
            Dim info As New ShareProfileInfo With {.OperationMode = 1, .DatabasePath = Path.Combine(root, "gone.dat")}
            Using form As New frmShareProfile(info)
                form.Controls.Find("txtProfileName", True)(0).Text = "P1"
                CType(form.Controls.Find("lvwFolders", True)(0), ListView).Items.Add("\\VM\F1").Tag = "VM"
                GetType(frmShareProfile).GetMethod("cmdOK_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {form, EventArgs.Empty})
                Assert.NotEqual(DialogResult.OK, form.DialogResult)
            End Using
        End Sub

        ' Finish in the account profile dialog when the profile file cannot be opened writes no row,
        ' and the dialog does not close as saved.
        <Fact>
        Public Sub AccountProfileThatSavesNothingDoesNotCloseWithOK()
            ADConnectionManager.BackEndDatabase = 0
            Dim info As New UserProfileInfo With {.ProfileName = "A1", .DatabasePath = Path.Combine(root, "gone.dat")}
            info.SelectedUserAccounts.Add("VM\root", New List(Of String) From {"User", "VM"})
            Using form As New frmAccountProfile(info)
                GetType(frmAccountProfile).GetMethod("cmdFinish_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {form, EventArgs.Empty})
                Assert.NotEqual(DialogResult.OK, form.DialogResult)
            End Using
        End Sub

        ' New from the share profile manager's CreateNewAccountProfile after an edit opens the
        ' dialog for a new profile: the name box is empty and can be typed in.
        <Fact>
        Public Sub ShareProfileCreatedAfterAnEditOpensAsNew()
            ADConnectionManager.BackEndDatabase = 0
            Dim info As New ShareProfileInfo With {.OperationMode = 1, .ProfileName = "P1", .DatabasePath = Path.Combine(root, "gone.dat")}
            Dim seen As String = Nothing
            Using manager As New frmShareProfileManager(info), closer As New System.Windows.Forms.Timer With {.Interval = 50, .Enabled = True}
                AddHandler closer.Tick, Sub()
                                            For Each dialog As frmShareProfile In Application.OpenForms.OfType(Of frmShareProfile)().Where(Function(f) f.Visible).ToList()
                                                Dim box As TextBox = CType(dialog.Controls.Find("txtProfileName", True)(0), TextBox)
                                                seen = box.Text & "|" & box.ReadOnly
                                                dialog.Close()
                                            Next
                                        End Sub
                manager.CreateNewAccountProfile("")
            End Using
            Assert.Equal("|False", seen)
        End Sub

        ' Ticking the scan root reads the accounts of a server directly under it once (here from an
        ' enumeration store without an account table, whose failed read the error log records).
        <Fact>
        Public Sub ServerDirectlyUnderTheScanRootIsListedOnce()
            NewProfile()
            Dim store As String = mGlob.CurrentPath(frmAccLoadDlg.ENUMERATION, True)
            Dim catalog As Object = CreateObject("ADOX.Catalog")
            catalog.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & store)
            catalog.ActiveConnection.Close()
            Dim cn As Object = CreateObject("ADODB.Connection")
            cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & store)
            cn.Execute("Create table tblStatus ([Src] text, [ReportName] text, [ReportStatus] text)")
            cn.Execute("Insert into tblStatus values ('\\PC01', 'Enumeration-UserGroups', 'D')")
            cn.Close()
            Dim rootNode As New TreeNode("Enterprise")
            rootNode.Nodes.Add("PC01").Tag = "scanserver"
            Using dialog As New frmAccLoadDlg
                dialog.TraverseEachServerNodeAndEnumerateUsers(rootNode)
            End Using
            Assert.Single(File.ReadAllLines(mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)).Where(Function(l) l.Contains("OpenRecordset")))
        End Sub

        ' The host tree: collapsing a domain node, which has no checkbox image, leaves the next click
        ' on a checkbox-image node to tick it.
        <Fact>
        Public Sub CollapsingADomainDoesNotSwallowTheNextCheckboxClick()
            Dim form As Form = Activator.CreateInstance(GetType(ScanProfile).Assembly.GetType("ShareSelection.ComputerTreeForm"), True)
            Dim tree As TreeView = CType(form.Controls.Find("tvwEnterprise", True)(0), TreeView)
            Dim domain As TreeNode = tree.Nodes.Add("CORP", "CORP", "computers", "computers")
            Dim account As TreeNode = tree.Nodes.Add("PC01", "PC01", "unchecked1", "unchecked1")
            Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
            form.GetType().GetMethod("OnTreeNodeCheckStarting", flags).Invoke(form, {tree, New TreeViewEventArgs(domain, TreeViewAction.Collapse)})
            form.GetType().GetMethod("HandleNodeCheckClick", flags).Invoke(form, {tree, New TreeNodeMouseClickEventArgs(account, MouseButtons.Left, 1, 0, 0)})
            Assert.Equal("checked1", account.ImageKey)
            form.Dispose()
        End Sub

        ' The accounts dialog's and the share chooser's domain trees, filled with their root (the
        ' default) from the stored domains, list the domain under that root; the dialog's tree
        ' without a root, filled again without clearing, keeps one node for it under Domains.
        <Fact>
        Public Sub DomainTreeFilledWithItsRootListsTheDomainsUnderIt()
            NewProfile()
            Dim handler As New DataHandler With {.GStr_Path = mGlob.CurrentPath("", True)}
            handler.CheckDb("DomainList")
            Dim cn As Object = CreateObject("ADODB.Connection")
            cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & handler.DbName("DomainList"))
            cn.Execute("Insert into tblDomains ([Domain Name]) values ('CORP')")
            cn.Close()
            Dim dialog As New frmAccLoadDlg, chooser As Object = Activator.CreateInstance(GetType(ScanProfile).Assembly.GetType("ShareSelection.ComputerTreeForm"), True)
            For Each fill As Action(Of TreeView) In {Sub(tree) dialog.FillTreeWithDomainsEXWithSeperator(tree, True),
                                                     Sub(tree) chooser.FillTreeWithDomainsEXWithSeperator(tree, True),
                                                     Sub(tree) chooser.FillTreeWithDomainsEX(tree, True)}
                Dim tree As New TreeView
                dialog.Controls.Add(tree)
                fill(tree)
                Assert.True(tree.Nodes(0).Nodes.ContainsKey("CORP"))
            Next
            Dim flat As New TreeView
            dialog.Controls.Add(flat)
            dialog.FillTreeWithDomainsEXWithSeperator(flat, False, False)
            dialog.FillTreeWithDomainsEXWithSeperator(flat, False, False)
            Assert.Equal(1, flat.Nodes("Slash").Nodes.Count)
            dialog.Dispose()
            chooser.Dispose()
        End Sub

        ' The scan profile trees, filled with their root (the default), select that root, a node of
        ' the tree.
        <Fact>
        Public Sub ScanProfileTreeFilledWithItsRootSelectsThatRoot()
            NewProfile()
            Dim dialog As New frmAccLoadDlg, chooser As Object = Activator.CreateInstance(GetType(ScanProfile).Assembly.GetType("ShareSelection.ComputerTreeForm"), True)
            For Each fill As Action(Of TreeView) In {Sub(tree) chooser.FillTreeWithScanProfileComputers(tree, False),
                                                     Sub(tree) chooser.FillTreeWithScanProfileComputersWithDomains(tree, False, True, "computers", False, True),
                                                     Sub(tree) dialog.FillTreeWithScanProfileComputersWithDomains(tree, False, True, "computers", False, True)}
                Dim tree As New TreeView
                dialog.Controls.Add(tree)
                fill(tree)
                Assert.Same(tree, tree.SelectedNode.TreeView)
            Next
            dialog.Dispose()
            chooser.Dispose()
        End Sub

        ' New and Edit in the scan profile manager dispose their ScanProfileForm once it has closed. Under
        ' Mono one left to the finalizer is laid out there with fonts already freed, and the process dies.
        <Fact>
        Public Sub ManagerDisposesTheDialogsOfNewAndEdit()
            Dim profile As ScanProfile = NewProfile()
            Assert.True(profile.CreateProfileFromComputerList("Lab", ScanProfile.ScanProfileTypeEnum.spTypeSelectedComputerList, ScanProfile.ScanProfileCreationDispositionEnum.spDispositionCreateNew, New String() {"CORP\FS1"}))
            Dim manager As Object = Activator.CreateInstance(GetType(ScanProfile).Assembly.GetType("ShareSelection.ScanProfileManagerForm"), True)
            manager.AppPath = mGlob.CurrentPath("", True)
            manager.ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
            manager.ProfileObject = profile
            manager.Flags = 1
            Dim dialogs As New List(Of Form)
            Using closer As New System.Windows.Forms.Timer With {.Interval = 50, .Enabled = True}
                AddHandler closer.Tick, Sub()
                                            For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f.GetType().Name = "ScanProfileForm").ToList()
                                                dialogs.Add(dialog)
                                                dialog.Close()
                                            Next
                                        End Sub
                manager.Show()
                ' No window manager raises Activated here, which lists the saved profiles.
                GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(manager, {EventArgs.Empty})
                For Each button As String In {"cmdNew", "cmdEdit"}
                    CType(manager.Controls.Find(button, True)(0), Button).PerformClick()
                Next
            End Using
            Assert.Equal(2, dialogs.Count)
            Assert.All(dialogs, Sub(dialog) Assert.True(dialog.IsDisposed))
            manager.Dispose()
        End Sub
    End Class
End Namespace
