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

        ' Export of the comparison with two compared archives: each archive's result for a report is kept
        ' in a file of its own, named after the archive, and neither overwrites the other.
        <Fact>
        Public Sub ExportKeepsTheResultOfEachComparedArchive()
            Dim root As String = Path.Combine(Path.GetTempPath(), "comparison-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(root)
            Dim result As New DataTable
            result.Columns.Add("Share Name")
            result.Rows.Add("ADDED RECORDS")
            Try
                Using window As New NTFSMANAGER.frmComparison With {.ExportPath = root}
                    window.CompareParmater.ReferenceArchive = Path.Combine(root, "Archive_2026-12-13 9.5.7")
                    window.CompareParmater.CompareArchive.AddRange({Path.Combine(root, "Archive_2026-12-14 9.5.7"), Path.Combine(root, "Archive_2026-12-15 9.5.7")})
                    For Each archive As String In window.CompareParmater.CompareArchive
                        window.ExportInHTML_Allrecords("Shares", window.CompareParmater.ReferenceArchive, archive, root, False, result)
                    Next
                End Using
                Assert.Equal(2, Directory.GetFiles(root, "Shares*.Html").Length)
            Finally
                Directory.Delete(root, True)
            End Try
        End Sub

        ' Archive comparison by date: a reference report is common only when every compared archive
        ' holds it; one that the first archive lacks goes to the list the user is asked to drop.
        <Fact>
        Public Sub ReportMissingFromOneComparedArchiveIsNotCommon()
            Dim root As String = Path.Combine(Path.GetTempPath(), "compare-" & Guid.NewGuid().ToString("N"))
            Dim first As String = Path.Combine(root, "first"), last As String = Path.Combine(root, "last")
            Directory.CreateDirectory(first)
            Directory.CreateDirectory(last)
            File.WriteAllText(Path.Combine(first, "Shares.csv"), "a")
            File.WriteAllText(Path.Combine(last, "Shares.csv"), "a")
            File.WriteAllText(Path.Combine(last, "Users.csv"), "a")
            Try
                Using wizard As New NTFSMANAGER.frmArchiveComparisonwizard()
                    Dim field = Function(name As String) CType(GetType(NTFSMANAGER.frmArchiveComparisonwizard).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(wizard), List(Of String))
                    field("_selectedArchives").AddRange({"Shares", "Users"})
                    field("_selectedReports").AddRange({first, last})
                    wizard.SeperateValidReports()
                    Assert.Equal({"Shares"}, field("_reportNames"))
                    Assert.Equal({"Users"}, field("_selectedTimes"))
                End Using
            Finally
                Directory.Delete(root, True)
            End Try
        End Sub

        ' Finishing by reports hands the result window (a child of the main window) one input set per pass,
        ' each with its own report.
        <Fact>
        Public Sub FinishByReportsGivesEachInputSetItsOwnReport()
            Using wizard As New NTFSMANAGER.frmArchiveComparisonwizard()
                wizard.optByreport.Checked = True
                wizard.GetType().GetMethod("OnFinishClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(wizard, {wizard.cmdFinish, EventArgs.Empty})
            End Using
            Dim forms As Object = GetType(NTFSMANAGER.frmComparison).Assembly.GetType("My.MyProject").GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
            Using main As Form = CType(forms.GetType().GetProperty("MainForm").GetValue(forms), Form)
                Dim result As NTFSMANAGER.frmComparison = main.MdiChildren.OfType(Of NTFSMANAGER.frmComparison)().Single()
                Assert.Equal({"0", "1", "2"}, result.ReportCompareParameters.Select(Function(inputs) String.Join(",", inputs.Absolutereports)))
            End Using
        End Sub

        ' A time period clicked with the mouse in the compared or the reference tree (selection, then the
        ' click) can be removed, and no period is added under it.
        <Fact>
        Public Sub MouseClickedTimePeriodCanBeRemoved()
            Using wizard As New NTFSMANAGER.frmArchiveComparisonwizard()
                For Each pair In {(wizard.trvCompTimeSelection, "Comptimeperiod", "CompTimePeriodSelected", wizard.cmdRemove, wizard.cmdAddComparedTimeByreports),
                                  (wizard.trvRefServerTimeSelByreports, "Reftimeperiod", "RefTimePeriodSelected", wizard.cmdRemoveRefServerTimeByreports, wizard.cmdAddRefServerTimeByreports)}
                    Dim tree As TreeView = pair.Item1
                    Assert.NotEqual(IntPtr.Zero, tree.Handle)
                    Dim period As TreeNode = tree.Nodes.Add(pair.Item2 & "reportShares", "Shares").Nodes.Add(pair.Item2 & "serverSRV", "SRV").Nodes.Add(pair.Item3 & "2026-12-13", "2026-12-13")
                    tree.SelectedNode = period
                    GetType(TreeView).GetMethod("OnNodeMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tree, {New TreeNodeMouseClickEventArgs(period, MouseButtons.Left, 1, 0, 0)})
                    Assert.True(pair.Item4.Enabled)
                    Assert.False(pair.Item5.Enabled)
                Next
            End Using
        End Sub

        ' By reports, Previous brings forward the panel of the step it lands on: from the summary
        ' (step 7) the export settings, from there (step 6) the compared time periods.
        <Fact>
        Public Sub PreviousByReportsShowsTheEarlierStepsPanel()
            Using wizard As New NTFSMANAGER.frmArchiveComparisonwizard()
                Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
                Dim wizardType As Type = GetType(NTFSMANAGER.frmArchiveComparisonwizard)
                wizardType.GetField("_currentStep", flags).SetValue(wizard, 7)
                Dim previous As MethodInfo = wizardType.GetMethod("TogglePanelForStepsBackWard", flags)
                previous.Invoke(wizard, {"By reports"})
                Assert.Equal(0, wizard.Controls.GetChildIndex(wizard.pnlExportSettings))
                previous.Invoke(wizard, {"By reports"})
                Assert.Equal(0, wizard.Controls.GetChildIndex(wizard.pnlCompTimeSelection))
            End Using
        End Sub
    End Class
End Namespace
