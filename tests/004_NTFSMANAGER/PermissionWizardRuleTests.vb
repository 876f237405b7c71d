Namespace NTFSManagerPermissionWizardTests
    Public Class PermissionWizardRuleTests

        ' The grant/revoke wizards' first step takes only a UNC path (\\server\share...); a local path,
        ' a drive path or one ending in "\" is turned away before any lookup.
        <Fact>
        Public Sub FolderStepTakesOnlyUncPaths()
            Assert.True(ReportScheduling.DomainTreeHelpers.IsValidUNCPath("\\srv\share\Projects"))
            Assert.False(ReportScheduling.DomainTreeHelpers.IsValidUNCPath("/tmp/Projects"))
            Assert.False(ReportScheduling.DomainTreeHelpers.IsValidUNCPath("C:\Projects"))
            Assert.False(ReportScheduling.DomainTreeHelpers.IsValidUNCPath("\\srv\share\"))
        End Sub

        ' Built-in report wizard, after one import: Import again and Cancel in the file dialog starts no
        ' import (no progress dialog) of the file imported before.
        <Fact>
        Public Sub CancelledImportDialogImportsNothing()
            Dim shown As New List(Of String)
            Using wizard As New NTFSMANAGER.frmBRWizardForPermission(), closer As New System.Windows.Forms.Timer With {.Interval = 100}
                wizard.GetType().GetField("_currentProfileName", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(wizard, "/tmp/imported-before.txt")
                AddHandler closer.Tick, Sub()
                                            For Each dialog As Form In Application.OpenForms.OfType(Of Form)().Where(Function(f) f.Modal).ToList()
                                                shown.Add(dialog.GetType().Name)
                                                dialog.Close()
                                            Next
                                        End Sub
                closer.Start()
                wizard.GetType().GetMethod("BrowseImportFile", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(wizard, {Nothing, EventArgs.Empty})
            End Using
            Assert.NotEmpty(shown)
            Assert.DoesNotContain("ProgressDialogForm", shown)
        End Sub

        ' The permissions modifier adds the ticked rows' rights with +: a row covered by a broader
        ' ticked row adds nothing, so Full Control with Modify and Read stays exactly FullControl.
        <Fact>
        Public Sub TickedRightsCoveredByABroaderRowAreNotCountedTwice()
            Using modifier As New NTFSMANAGER.frmPermissionsModifier()
                modifier.AllowPermissionList = New List(Of String) From {"Full Control", "Modify", "Read"}
                Dim total As FileSystemRights = 0
                For Each name As String In modifier.AllowPermissionList
                    total += modifier.ApplySelectedPermissonstoAccessList(name)
                Next
                Assert.Equal(FileSystemRights.FullControl, total)
            End Using
        End Sub

        ' The permissions modifier's folder tree takes Space as a tick of the selected node; with no node
        ' selected yet the key does nothing, and the form stays up.
        <Fact>
        Public Sub SpaceInTheFolderTreeWithNoNodeSelectedDoesNothing()
            Using modifier As New NTFSMANAGER.frmPermissionsModifier()
                Assert.Null(modifier.FolderTree.SelectedNode)
                GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(modifier.FolderTree, {New KeyEventArgs(Keys.Space)})
                Assert.Null(modifier.FolderTree.SelectedNode)
            End Using
        End Sub

        ' The permissions modifier turns a browsed path written with "/" (//host/share) away with the
        ' incorrect-path message; nothing is added to the folder tree.
        <Fact>
        Public Sub BrowsedPathWithSlashesIsTurnedAway()
            Dim folder As String = Path.Combine(Path.GetTempPath(), "modifier-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(folder)
            Dim shown As Boolean = False
            Using modifier As New NTFSMANAGER.frmPermissionsModifier(), closer As New System.Windows.Forms.Timer With {.Interval = 100}
                AddHandler closer.Tick, Sub()
                                            Dim dialog = Application.OpenForms.OfType(Of Form)().FirstOrDefault(Function(f) f.Modal)
                                            If dialog Is Nothing Then Return
                                            closer.Stop()
                                            shown = True
                                            dialog.Close()
                                        End Sub
                closer.Start()
                GetType(NTFSMANAGER.frmPermissionsModifier).GetMethod("AddCustomFolderToList", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(modifier, {"/" & folder})
                Assert.False(modifier.FolderTree.Nodes.ContainsKey("Custom"))
            End Using
            Directory.Delete(folder)
            Assert.True(shown)
        End Sub

        ' The permissions modifier's import stops at a listed path that is neither a folder nor a file
        ' (incorrect-path message), and still closes the list file and drops the wait cursor.
        <Fact>
        Public Sub ImportStoppedAtAMissingPathClosesTheListFile()
            Dim list As String = Path.Combine(Path.GetTempPath(), "modifier-" & Guid.NewGuid().ToString("N") & ".txt")
            File.WriteAllText(list, "\\" & Environment.MachineName & "\no-such-share" & vbCrLf)
            Using modifier As New NTFSMANAGER.frmPermissionsModifier(), closer As New System.Windows.Forms.Timer With {.Interval = 100}
                AddHandler closer.Tick, Sub()
                                            Dim dialog = Application.OpenForms.OfType(Of Form)().FirstOrDefault(Function(f) f.Modal)
                                            If dialog IsNot Nothing Then dialog.Close()
                                        End Sub
                closer.Start()
                Assert.False(modifier.ImportUNCFolderPathListFromFile(list))
            End Using
            Assert.Equal(Cursors.Default, Cursor.Current)
            File.Open(list, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
            File.Delete(list)
        End Sub

        ' Revoke wizard: ticked rows are collected broadest first; a row a ticked broader one covers is
        ' left out (Write and Delete under Modify), one only Full Control covers stays.
        <Fact>
        Public Sub RevokeCollectsTickedRowsNotCoveredByABroaderOne()
            Using wizard As New NTFSMANAGER.frmRevokePermissionWizard()
                Dim rows As TreeNodeCollection = wizard.TreeViewPermissions.Nodes
                rows(1).Checked = True
                rows(4).Checked = True
                rows(5).Nodes(8).Checked = True
                rows(5).Nodes(9).Checked = True
                wizard.CollectSelectedPermissions()
                Assert.Equal({"Modify", "Delete Subfolders and Files"}, wizard.ApplyPermissionList)
            End Using
        End Sub

        ' Revoke wizard: the tree walk collects checked permissions only; an unchecked child visited
        ' after a checked node is not added.
        <Fact>
        Public Sub RevokeWalkSkipsUncheckedChildAfterACheckedNode()
            Using wizard As New NTFSMANAGER.frmRevokePermissionWizard(), tree As New TreeView
                tree.Nodes.Add("Basic Permissions").Checked = True
                tree.Nodes.Add("Advanced Permissions").Nodes.Add("Append Data")
                Dim args As Object() = {tree}
                Assert.True(wizard.GetType().GetMethod("CollectCheckedPermissions", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(wizard, args))
                Assert.Equal({"Basic Permissions"}, wizard.BasicPermissions)
                Assert.Empty(wizard.AdvancedPermissions)
            End Using
        End Sub

        ' Grant, revoke and power search wizards: selecting a tree node with no child, such as a leaf
        ' server node, shows no search status and throws nothing.
        <Fact>
        Public Sub SelectingANodeWithNoChildThrowsNothing()
            Dim leaf As New TreeViewEventArgs(New TreeNode("SRV"))
            Using grant As New NTFSMANAGER.frmGrantPermissionWizard(), revoke As New NTFSMANAGER.frmRevokePermissionWizard(), search As New NTFSMANAGER.frmPowerSearchWizard()
                For Each handler As Tuple(Of Form, String) In {Tuple.Create(Of Form, String)(grant, "OnDomainNodeSelected"), Tuple.Create(Of Form, String)(grant, "OnTreeNodeAfterSelect"),
                                                                Tuple.Create(Of Form, String)(revoke, "OnFolderTreeSelectShowStatus"), Tuple.Create(Of Form, String)(revoke, "OnTreeSelectShowSearchStatus"),
                                                                Tuple.Create(Of Form, String)(search, "OnDomainNodeSelected"), Tuple.Create(Of Form, String)(search, "OnTreeAfterSelectStatus")}
                    handler.Item1.GetType().GetMethod(handler.Item2, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(handler.Item1, {Nothing, leaf})
                Next
            End Using
        End Sub

        ' Grant, revoke and power search wizards: an account copied into another list keeps its second
        ' column (the account type), not its own name again.
        <Fact>
        Public Sub CopiedListItemKeepsItsSecondColumn()
            Using grant As New NTFSMANAGER.frmGrantPermissionWizard(), revoke As New NTFSMANAGER.frmRevokePermissionWizard(), search As New NTFSMANAGER.frmPowerSearchWizard()
                For Each copy As Tuple(Of Form, String) In {Tuple.Create(Of Form, String)(grant, "AddListViewItemCopy"), Tuple.Create(Of Form, String)(revoke, "AddListItemToList"), Tuple.Create(Of Form, String)(search, "AddListItemToListView")}
                    Dim target As New ListView
                    Dim args As Object() = {target, New ListViewItem({"CORP\Auditors", "Group"})}
                    copy.Item1.GetType().GetMethod(copy.Item2, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(copy.Item1, args)
                    Assert.Equal("Group", target.Items(0).SubItems(1).Text)
                Next
            End Using
        End Sub

    End Class
End Namespace
