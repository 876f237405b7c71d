Namespace ReportSchedulingTests
    ' The export wizard's e-mail delivery step checks each address with PowerExportForm.IsValidMailAddress.
    Public Class ExportFormsTests

        ' One "@" with a dotted domain passes (spaces trimmed); no dot in the domain, a second "@" or a
        ' dot just before the "@" fails.
        <Fact>
        Public Sub MailAddressRuleOfTheDeliveryStep()
            Using f As New PowerExportForm
                Assert.True(f.IsValidMailAddress(" admin@example.com "))
                Assert.False(f.IsValidMailAddress("admin@example"))
                Assert.False(f.IsValidMailAddress("admin@mail@example.com"))
                Assert.False(f.IsValidMailAddress("admin.@example.com"))
            End Using
        End Sub

        ' With domain and server reports, coming to the schedule step with a schedule picked keeps
        ' that schedule's settings (here its password).
        <Fact>
        Public Sub ScheduleStepKeepsThePickedSchedule()
            Using wizard As New PowerExportForm
                Dim settings As New TaskSchedule With {.m_strPassword = "secret"}
                Dim values As New Dictionary(Of String, Object) From {{"_currentStep", CShort(5)}, {"_highestStep", CShort(6)},
                    {"_domainReportsSelected", True}, {"_includeServerReports", True}, {"_scheduleSettings", settings}}
                For Each v In values
                    GetType(PowerExportForm).GetField(v.Key, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(wizard, v.Value)
                Next
                wizard.cboScheduleTask.SelectedIndex = 1
                GetType(PowerExportForm).GetMethod("NavigateWizard", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(wizard, Nothing)
                Assert.Same(settings, GetType(PowerExportForm).GetField("_scheduleSettings", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(wizard))
            End Using
        End Sub

        ' The archive export wizard's export step, loaded from settings saved as CSV, checks the CSV
        ' button, so the format it saves back is CSV.
        <Fact>
        Public Sub ExportStepRestoresTheSavedFormat()
            Using wizard As New ArchiveExportForm
                Dim settings As New ExportSettings2 With {.ExportFormat = "CSV"}
                GetType(ArchiveExportForm).GetMethod("LoadFromSettings", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(wizard, {settings})
                Assert.True(wizard.OptExportType2.Checked)
                Assert.Equal("CSV", GetType(ArchiveExportForm).GetField("_exportFormat", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(wizard))
            End Using
        End Sub

    End Class
End Namespace
