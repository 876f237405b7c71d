Namespace ReportSchedulingTests
    <Collection("mGlob state")>
    Public Class WizardAndTreeTests
        Implements IDisposable

        Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "wizard-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar

        Public Sub New()
            Directory.CreateDirectory(folder)
            StartupHelpers.GObj_DataHandler = New NTFSManagerAnalyser.DataHandler With {.GStr_Path = folder}
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
            Directory.Delete(folder, True)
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

    End Class
End Namespace
