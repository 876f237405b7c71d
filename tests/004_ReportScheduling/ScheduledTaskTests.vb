Namespace ReportSchedulingTests
    ' A task saved as Power Export's Finish saves it (DomainTreeHelpers.SaveTask) is kept by the
    ' scheduler component in the data folder, read back as the task forms read it, and deleted.
    <Collection("mGlob state")>
    Public Class ScheduledTaskTests
        Implements IDisposable

        Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "tasks-" & Guid.NewGuid().ToString("N"))

        Public Sub Dispose() Implements IDisposable.Dispose
            NTFSManagerCommon.mGlob.CommonAppDataPath = Nothing
            If Directory.Exists(root) Then Directory.Delete(root, True)
        End Sub

        ' Points the data handler at the test's data folder on the Access back end, makes the named
        ' database there and returns its file.
        Private Function MakeDatabase(ByVal name As String) As String
            Dim folder As String = Directory.CreateDirectory(Path.Combine(root, "data")).FullName & Path.DirectorySeparatorChar
            ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
            StartupHelpers.GObj_DataHandler = New NTFSManagerAnalyser.DataHandler With {.GStr_Path = folder}
            StartupHelpers.GObj_DataHandler.CheckDb(name)
            Return StartupHelpers.GObj_DataHandler.DbName(name)
        End Function

        <Fact>
        Public Sub TaskIsSavedReadBackAndDeleted()
            NTFSManagerCommon.mGlob.CommonAppDataPath = root
            ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath = root
            ProductConfiguration.ConfigurationManager.Serialize()
            Dim task As New TaskSchedule With {.m_strTaskName = "Weekly audit", .m_lScheduleType = 1, .m_varvnInterval = 2,
                .m_varvmsMax = "MONDAY | FRIDAY", .m_strStartDate = "03/07/2024", .m_strStartTime = "14:30",
                .m_strRunAs = "CORP\admin", .m_strPassword = "secret"}
            Assert.True(DomainTreeHelpers.SaveTask("Create", task))

            Dim scheduler As Object = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
            Dim job As Object = scheduler.Job("Weekly audit")
            Dim weeks As Object = Nothing, days As Object = Nothing
            job.Schedule(1).GetWeekInfo(weeks, days)
            Assert.Equal({"CORP\admin", "2", "MONDAY | FRIDAY"}, {job.Account, CStr(weeks), days})
            Assert.Equal("At 14:30 every MONDAY | FRIDAY of every 2 week(s), starting 03/07/2024", job.GetSchedules(Nothing)(0))

            scheduler.DeleteTask("Weekly audit")
            Assert.False(DomainTreeHelpers.IsTaskExists("Weekly audit"))
        End Sub

        ' With day-first regional dates, a one-time task on the 25th is loaded back by the archive
        ' export wizard on its own day and time.
        <Fact>
        Public Sub OneTimeTaskLoadsWithDayFirstDates()
            NTFSManagerCommon.mGlob.CommonAppDataPath = root
            ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath = root
            ProductConfiguration.ConfigurationManager.Serialize()
            Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
            Try
                Assert.True(DomainTreeHelpers.SaveTask("Create", New TaskSchedule With {.m_strTaskName = "Audit once", .m_lScheduleType = 4,
                    .m_strStartDate = "25/03/2024", .m_strStartTime = "14:30", .m_strRunAs = "CORP\admin", .m_strPassword = "secret"}))
                Using wizard As New ArchiveExportForm
                    wizard.GetType().GetMethod("LoadTask", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(wizard, {"Audit once", New TaskSchedule})
                    Assert.Equal(New Date(2024, 3, 25), wizard.DtpOnce.Value.Date)
                    Assert.Equal(New Date(2024, 3, 25, 14, 30, 0), wizard.dtpStartTime.Value)
                End Using
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try
        End Sub

        ' The host selection window saves a report's scan profile with no task (HostSelectionForm):
        ' that replaces the report's own row only, and the row a scheduled task keeps for the same
        ' report stays.
        <Fact>
        Public Sub HostInputSavedWithoutTaskKeepsTheTaskRow()
            Dim cn As Object = CreateObject("ADODB.Connection")
            cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & MakeDatabase("Schedule"))
            cn.Execute("Insert into tblReportHostInputSettings ([TaskName],[Report Name],[Host Input Option],[Profile Name],[Profile Type]) values ('Weekly audit','Report16',1,'Servers',2)")

            DomainTreeHelpers.SaveReportHostInputOption("Report16", Nothing, False, ReportHostInputOptionEnum.HostInputOptionFromScanProfile, "Workstations", ScanProfileTypeEnum.spTypeSelectedComputerList)

            Dim rs As Object = cn.Execute("Select [TaskName], [Profile Name] from tblReportHostInputSettings where [Report Name] = 'Report16' order by [Profile Name]")
            Dim rows As New List(Of String)
            Do While Not rs.EOF
                rows.Add(If(IsDBNull(rs(0).Value), "", CStr(rs(0).Value)) & "/" & CStr(rs(1).Value))
                rs.MoveNext()
            Loop
            cn.Close()
            Assert.Equal({"Weekly audit/Servers", "/Workstations"}, rows.ToArray())
        End Sub

        ' Hosts from the network saved for two permission reports at once (EnterpriseForm's apply
        ' list): the scan-profile source each report had is cleared, not only the last report's.
        <Fact>
        Public Sub NetworkHostsClearEveryReportsProfileSource()
            Dim cn As Object = CreateObject("ADODB.Connection")
            cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & MakeDatabase("TempScheduleInfo"))
            For Each report As String In {"Report16", "Report17"}
                cn.Execute("Insert into tblReportHostInputSettings ([Report Name],[Host Input Option],[Profile Name],[Profile Type]) values ('" & report & "',1,'Servers',2)")
            Next
            Using dialog As New EnterpriseForm
                dialog.tvwApplyToReports.Nodes.Add("Report16", "Report16")
                dialog.tvwApplyToReports.Nodes.Add("Report17", "Report17")
                dialog.tvwSelected.Nodes.Add("DCORP\SRV01", "SRV01")
                dialog.GetType().GetMethod("SaveHostsForObjectEnum", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dialog, {dialog.tvwApplyToReports, dialog.tvwSelected, "Reports-Enumeration-Shares"})
            End Using
            Dim rs As Object = cn.Execute("Select count(*) from tblReportHostInputSettings")
            Dim left As Integer = CInt(rs(0).Value)
            cn.Close()
            Assert.Equal(0, left)
        End Sub

        ' The host selection window opened for a named task lists the hosts saved for that task.
        <Fact>
        Public Sub HostSelectionForATaskListsItsSavedHosts()
            mGlob.CommonAppDataPath = root
            ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath = root
            ProductConfiguration.ConfigurationManager.Serialize()
            Directory.CreateDirectory(mGlob.RetrieveDataFromConfiguration())
            Dim file As String = mGlob.CurrentPath("NTFSManagerInfo.src", True)
            CreateObject("ADOX.Catalog").Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & file)
            Dim cn As Object = CreateObject("ADODB.Connection")
            cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & file)
            cn.Execute("Create table tblDomainSummaryHostsList ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Host Name] Text(255))")
            cn.Execute("Insert into tblDomainSummaryHostsList ([TaskName],[Domain Name],[Host Name]) values ('Weekly audit','CORP','SRV01')")
            cn.Close()
            ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
            Using dialog As New HostSelectionForm With {.GStrSrcTaskName = "Weekly audit", .GStrDomain = "CORP"}
                dialog.GetType().GetField("GbFormLoading", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(dialog, True)
                dialog.GetType().GetMethod("FillListBox", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dialog, Nothing)
                Assert.Equal({"SRV01"}, dialog.lstFavourites.Items.Cast(Of Object)().Select(Function(i) CStr(i)).ToArray())
            End Using
        End Sub

        ' The scheduled tasks window rebuilds its tree (FillTreeWithTasks) on each activation and after
        ' each delete; the rebuild leaves no handle open on the schedule database.
        <Fact>
        Public Sub TaskTreeRebuildClosesTheScheduleDatabase()
            mGlob.CommonAppDataPath = root
            Dim db As String = MakeDatabase("Schedule")
            ' The catalog that made the database lets its connection go only when collected.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            Dim target(4095) As Byte
            Dim openHandles = Function() Directory.GetFiles("/proc/self/fd").Count(Function(fd) Text.Encoding.UTF8.GetString(target, 0, Math.Max(0, readlink(fd, target, target.Length))) = db)
            Dim before As Integer = openHandles()
            Using window As New ScheduledTasksForm
                Assert.True(window.GetType().GetMethod("FillTreeWithTasks", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(window, Nothing))
                Assert.Equal(1, window.tvwEnterprise.Nodes.Count)
            End Using
            Assert.Equal(before, openHandles())
        End Sub

        <Runtime.InteropServices.DllImport("libc")>
        Private Shared Function readlink(ByVal path As String, ByVal buf As Byte(), ByVal size As Integer) As Integer
        End Function

    End Class
End Namespace
