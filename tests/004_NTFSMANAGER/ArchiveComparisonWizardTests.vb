Namespace ReportSchedulingTests
    ' Archive comparison by reports, domain reports: each report row of the server-selection grid becomes a
    ' tree branch named after the report, with its reference domain under "Reference Server" and each
    ' compared domain (one per line in the Compdomain cell) under "Compared Server".
    Public Class ArchiveComparisonWizardTests
        <Fact>
        Public Sub DomainReportRowsBecomeReferenceAndComparedBranches()
            Using wizard As New NTFSMANAGER.frmArchiveComparisonwizard()
                wizard.CboRepSelByreports.SelectedItem = "Domain reports"
                wizard.dgServerSelByreports.Columns.Add("ReportName", "Report Name")
                wizard.dgServerSelByreports.Columns.Add("Refdomain", "Reference domain")
                wizard.dgServerSelByreports.Columns.Add("Compdomain", "Compared domain(s)")
                wizard.dgServerSelByreports.Rows.Add("Shares", "DOM1", "DOM2" & vbCrLf & "DOM3" & vbCrLf)

                wizard.UpdateTreeview_Domains()

                Dim report As TreeNode = wizard.trvSerSettingsByreports.Nodes("Shares")
                Assert.Equal("DOM1", report.Nodes("Reference Server").Nodes(0).Text)
                Dim compared As TreeNodeCollection = report.Nodes("Compared Server").Nodes
                Assert.Equal(2, compared.Count)
                Assert.Equal("DOM3", compared(1).Text)
                Assert.False(wizard.SpCon5ServerSelByreports.Panel2Collapsed)
            End Using
        End Sub
    End Class
End Namespace
