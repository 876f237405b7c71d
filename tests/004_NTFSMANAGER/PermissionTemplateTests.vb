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

    End Class
End Namespace
