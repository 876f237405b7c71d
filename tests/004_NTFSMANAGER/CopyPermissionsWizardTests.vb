Namespace NTFSManagerPermissionWizardTests
    ' The Copy Permissions wizard: its folder lists, the rights it reads from a rule and the accounts
    ' of a saved task.
    <Collection("mGlob state")>
    Public Class CopyPermissionsWizardTests
        Implements IDisposable

        ' Each test that saves or reads a task gets its own data folder, removed after it.
        Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "copy-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar

        Public Sub Dispose() Implements IDisposable.Dispose
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        End Sub

        ' Makes the named database in the test's folder, on the Access back end, and opens it.
        Private Function OpenDatabase(ByVal name As String) As Object
            Directory.CreateDirectory(folder)
            StartupHelpers.GObj_DataHandler = New NTFSManagerAnalyser.DataHandler With {.GStr_Path = folder}
            ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
            StartupHelpers.GObj_DataHandler.CheckDb(name)
            Dim cn As Object = CreateObject("ADODB.Connection")
            cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & StartupHelpers.GObj_DataHandler.DbName(name))
            Return cn
        End Function

        ' A second click on a column header sorts the other way.
        <Fact>
        Public Sub SecondHeaderClickSortsTheOtherWay()
            Using wizard As New NTFSMANAGER.FrmCopyPermissionsWizard()
                ' A list sorts only once its window exists.
                Assert.NotEqual(IntPtr.Zero, wizard.TargetPermissionsList.Handle)
                For Each name As String In {"\\srv\b", "\\srv\a", "\\srv\c"}
                    wizard.TargetPermissionsList.Items.Add(name)
                Next
                Dim click As MethodInfo = wizard.GetType().GetMethod("OnTargetColumnClick", BindingFlags.NonPublic Or BindingFlags.Instance)
                click.Invoke(wizard, {wizard.TargetPermissionsList, New ColumnClickEventArgs(0)})
                Assert.Equal("\\srv\a", wizard.TargetPermissionsList.Items(0).Text)
                click.Invoke(wizard, {wizard.TargetPermissionsList, New ColumnClickEventArgs(0)})
                Assert.Equal("\\srv\c", wizard.TargetPermissionsList.Items(0).Text)
            End Using
        End Sub

        ' A rule whose raw rights are generic all with the whole full control mask is Full Control,
        ' in the wizard's list and where the permission manager replaces an account's rights.
        <Fact>
        Public Sub GenericAllWithTheFullControlMaskIsFullControl()
            Dim rule As New FileSystemAccessRule(New Security.Principal.SecurityIdentifier("S-1-5-32-544"), CType(270467583, FileSystemRights), AccessControlType.Allow)
            Using wizard As New NTFSMANAGER.FrmCopyPermissionsWizard()
                Assert.Equal(FileSystemRights.FullControl, wizard.GetRights(rule))
            End Using
            Assert.Equal(FileSystemRights.FullControl, New NTFSManagerDataCom.PermissionManager().GetRights(rule))
        End Sub

        ' The first share selection keeps the options of the checked share alone, not of the unchecked
        ' share beside it.
        <Fact>
        Public Sub FirstShareSelectionCollectsOnlyCheckedShares()
            Using wizard As New NTFSMANAGER.FrmCopyPermissionsWizard(), tree As New TreeView()
                Dim server As TreeNode = tree.Nodes.Add("Scan Profiles").Nodes.Add("SRV")
                server.Tag = "server"
                server.Nodes.Add(New TreeNode("\\SRV\a") With {.Tag = "*$^&@\\SRV\a", .ImageKey = "checked1"})
                server.Nodes.Add(New TreeNode("\\SRV\b") With {.Tag = "*$^&@\\SRV\b", .ImageKey = "unchecked1"})
                wizard.CollectSelectedShares(tree, False, True)
                Dim collected = CType(wizard.GetType().GetField("SearchCollection", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(wizard), Collection)
                Assert.True(collected.Contains("\\srv\a"))
                Assert.False(collected.Contains("\\srv\b"))
            End Using
        End Sub

        ' A saved task's account without rights flags keeps an empty flags row, so the flags of the
        ' account after it stay on that account's row.
        <Fact>
        Public Sub FlagsOfASavedTaskStayOnTheirAccount()
            Dim cn As Object = OpenDatabase("Permission Manager")
            cn.Execute("Insert into [tblCopySelectedAccounts] ([TaskName],[Account Name],[Access Type],[Rights],[IsInherited],[AccountSID]) values ('task','CORP\Guest','Allow','Read','False','S-1-5-21-1-501')")
            cn.Execute("Insert into [tblCopySelectedAccounts] values ('task','CORP\Auditors','Allow','Modify','False','This folder only','S-1-5-21-1-1000','3','2')")
            cn.Close()
            Using wizard As New NTFSMANAGER.FrmCopyPermissionsWizard()
                Dim args As Object() = {wizard.ResultsList, wizard.Flagslist, wizard.SID, "task"}
                wizard.GetType().GetMethod("PopulateListViewAccounts", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(wizard, args)
                Assert.Equal("CORP\Auditors", wizard.ResultsList.Items(1).Text)
                Assert.Equal("3", wizard.Flagslist.Items(1).Text)
            End Using
        End Sub

        ' Saving a task with every share and account unchecked clears the checks saved before, so
        ' none come back on reload.
        <Fact>
        Public Sub SavingWithNothingCheckedClearsTheSavedChecks()
            Dim cn As Object = OpenDatabase("Permission Manager")
            Dim db As String = StartupHelpers.GObj_DataHandler.DbName("Permission Manager")
            cn.Execute("Insert into [tblCopyShareIndex] ([TaskName],[ShareIndex]) values ('task',0)")
            cn.Execute("Insert into [tblCopyAccountIndex] ([TaskName],[ShareIndex]) values ('task',0)")
            cn.Close()
            Using wizard As New NTFSMANAGER.FrmCopyPermissionsWizard()
                wizard.SourcePermissionsList.Items.Add("\\srv\a")
                wizard.ResultsList.Items.Add("CORP\Auditors")
                wizard.GetType().GetMethod("SaveCheckedShare", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(wizard, {wizard.SourcePermissionsList.CheckedIndices, "", "task", Nothing, db, ""})
                wizard.GetType().GetMethod("SaveCheckedAccount", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(wizard, {wizard.ResultsList.CheckedIndices, "", "task", Nothing, db, ""})
            End Using
            cn = CreateObject("ADODB.Connection")
            cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db)
            Dim rs As Object = cn.Execute("Select (Select Count(*) from [tblCopyShareIndex]) + (Select Count(*) from [tblCopyAccountIndex])")
            Assert.Equal(0, CInt(rs(0).Value))
            cn.Close()
        End Sub

        ' A saved copy task's user flag is read back as it was stored, as are those of saved grant
        ' and revoke tasks.
        <Fact>
        Public Sub SavedTasksReadBackTheirUserFlag()
            Dim cn As Object = OpenDatabase("Permission Manager")
            For Each table As String In {"Copy", "Grant", "Revoke"}
                cn.Execute("Insert into [tbl" & table & "SearchReports] ([TaskName],[Type],[User]) values ('task','N','Y')")
            Next
            cn.Close()
            Dim copyUser, grantUser, revokeUser As Boolean
            DomainTreeHelpers.GetReportDetailsforCopy("task", False, "", "", Nothing, copyUser)
            DomainTreeHelpers.GetReportDetailsforGrant("task", False, "", "", Nothing, grantUser)
            DomainTreeHelpers.GetReportDetailsforRevoke("task", False, "", "", Nothing, revokeUser)
            Assert.Equal({True, True, True}, {copyUser, grantUser, revokeUser})
        End Sub

        ' So are the local and global group flags of saved copy, grant, revoke and power search tasks.
        <Fact>
        Public Sub SavedTasksReadBackTheirGroupFlags()
            For Each table As String In {"Copy", "Grant", "Revoke", ""}
                Dim cn As Object = OpenDatabase(If(table = "", "Power Search", "Permission Manager"))
                cn.Execute("Insert into [tbl" & table & "SearchReports] ([TaskName],[Type],[User],[LocalGroup],[GlobalGroup]) values ('task','N','N','Y','Y')")
                If table = "" Then cn.Execute("Update [tblSearchReports] set [Inheritance Mode]=0")
                cn.Close()
            Next
            Dim flags(7) As Boolean
            DomainTreeHelpers.GetReportDetailsforCopy("task", False, "", "", Nothing, False, flags(0), flags(1))
            DomainTreeHelpers.GetReportDetailsforGrant("task", False, "", "", Nothing, False, flags(2), flags(3))
            DomainTreeHelpers.GetReportDetailsforRevoke("task", False, "", "", Nothing, False, flags(4), flags(5))
            DomainTreeHelpers.GetReportDetails("task", False, 0, "", Nothing, False, flags(6), flags(7))
            Assert.Equal(Enumerable.Repeat(True, 8), flags)
        End Sub

    End Class
End Namespace
