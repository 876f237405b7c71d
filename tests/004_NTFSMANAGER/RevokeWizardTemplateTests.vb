Namespace NTFSManagerPermissionWizardTests
    Public Class RevokeWizardTemplateTests

        ' Each test saves a revoke template into a Permission Manager file of its own folder.
        Private Shared Sub UseFreshDataFolder(folder As String)
            IO.Directory.CreateDirectory(folder)
            NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB
            ReportScheduling.StartupHelpers.GObj_DataHandler = New NTFSManagerAnalyser.DataHandler With {.GStr_Path = folder}
            ReportScheduling.StartupHelpers.GObj_DataHandler.CheckDb("Permission Manager")
        End Sub

        ' "Revoke a selected set of accounts" is saved as that mode, so View Details reads it back as
        ' the selected set (and lists its accounts), not as "Revoke all existing accounts".
        <Fact>
        Public Sub SelectedSetTemplateIsSavedAsTheSelectedSet()
            Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "revoke-" & Guid.NewGuid().ToString("N")) & IO.Path.DirectorySeparatorChar
            Try
                UseFreshDataFolder(folder)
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
            Finally
                IO.Directory.Delete(folder, True)
            End Try
        End Sub

        ' Opening a saved "Revoke all existing accounts" template chooses that mode again on the
        ' first page.
        <Fact>
        Public Sub OpenedTemplateChoosesItsRevokeMode()
            Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "revoke-" & Guid.NewGuid().ToString("N")) & IO.Path.DirectorySeparatorChar
            Try
                UseFreshDataFolder(folder)
                Using wizard As New NTFSMANAGER.frmRevokePermissionWizard()
                    wizard.ApplyToFolderRadio.Checked = True
                    wizard.SaveSearch(False, "T2")
                End Using
                Using wizard As New NTFSMANAGER.frmRevokePermissionWizard()
                    wizard.LoadExistingSearch("T2")
                    Assert.True(wizard.ApplyToFolderRadio.Checked)
                End Using
            Finally
                IO.Directory.Delete(folder, True)
            End Try
        End Sub

    End Class
End Namespace
