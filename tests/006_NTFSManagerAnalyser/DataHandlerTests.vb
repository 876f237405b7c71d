' Tests of 006 DataHandler.CheckDb: it makes each resource's database file and its tables (through the
' stubs/ ADODB and ADOX replacement) in a temporary data folder.

Public Class DataHandlerTests
    Implements IDisposable

    ' Each test's data folder, where its handler makes the databases; removed after the test.
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "h006-" & Guid.NewGuid().ToString("N"))).FullName & Path.DirectorySeparatorChar
    Private ReadOnly handler As New DataHandler With {.GStr_Path = folder}

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
    End Sub

    ' Makes the settings file of an older layout with the given statements and returns it.
    Private Function OlderSettingsFile(ByVal statements As String()) As String
        Dim db = handler.DbName("Filter")
        CreateObject("ADOX.Catalog").Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db)
        Dim cn As Object = CreateObject("ADODB.Connection")
        cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db)
        For Each statement As String In statements
            cn.Execute(statement, , 128)
        Next
        cn.Close()
        Return db
    End Function

    Private Shared Function RowCount(ByVal db As String, ByVal sql As String) As Integer
        Dim cn As Object = CreateObject("ADODB.Connection")
        cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db)
        Dim rs As Object = CreateObject("ADODB.Recordset")
        rs.Open(sql, cn, 0, 1)
        Dim n As Integer = 0
        Do While Not rs.EOF
            n += 1
            rs.MoveNext()
        Loop
        rs.Close()
        cn.Close()
        Return n
    End Function

    <Fact>
    Public Sub CheckDbCreatesTheFilesAndSeedsTheSettingsOnce()
        ' The domain list file comes first, as at program start: upgrading the settings file reads it.
        Assert.True(handler.CheckDb("DomainList"))
        Assert.Equal(0, RowCount(handler.DbName("ServerList"), "Select [Domain Name], [Host Name], [Server Type] from [tblServers]"))
        Assert.True(handler.CheckDb("Filter"))
        Dim db = handler.DbName("Filter")
        Assert.True(File.Exists(db))
        ' The second call finds the file, upgrades it and seeds again; the seed adds rows only to empty tables.
        Assert.True(handler.CheckDb("Filter"))
        Assert.Equal(1, RowCount(db, "Select * from [tblTipSetting]"))
        Assert.Equal(5, RowCount(db, "Select * from [tblCustomPropertySettings]"))
        ' The domain list file exists now: CreateMDB refuses to make it again, so CheckDb reports False.
        Assert.False(handler.CheckDb("DomainList"))
    End Sub

    <Fact>
    Public Sub CheckDbUpgradesASettingsFileOfAnOlderLayout()
        Assert.True(handler.CheckDb("DomainList"))
        ' An older settings file: no criteria, domain summary or scheduled-report tables, and a
        ' saved schedule with no printer.
        Dim db = OlderSettingsFile({"Create Table [tblSchedules] ([TaskName] Text(255), [Src Name] Text(255), [RLevel] Text(25), [STab] Text(50), [Option] Text(50))",
                                   "Create Table [tblScheduleMast] ([TaskName] Text(255), [Src Name] Text(255), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [Print] Text(1), [Printer] Text(255), [File Name] Text(255), [Report Title] Text(255),[Email] text(6),[Email Format] text(6),[To Address] memo,[From Address] memo,[Mail Subject] Text(255),[Mail Body] memo,[SMTP Server] text(50),[Is Zip] text(6),[Display Name] memo)",
                                   "Create Table [tblScheduleMain] ([TaskName] Text(255), [TaskType] Text(50))",
                                   "Create table tblDomSummaryHostsList (TaskName Text(255),[Domain Name] Text(25), [Host Name] Text(25))",
                                   "Create table tblDomScanOption (TaskName Text(255),[Domain Name] Text(25), [Option Number] Integer)",
                                   "Insert into [tblSchedules] ([TaskName], [Src Name], [STab]) Values ('T1', 'Users', 'Users-General')",
                                   "Insert into [tblScheduleMast] ([TaskName], [Src Name], [Export], [File Name], [Report Title]) Values ('T1', 'Users', 'Y', 'users', 'Users')"})
        Assert.True(handler.CheckDb("Filter"))
        ' The saved schedule is copied and the task gets its default export row; the upgrade
        ' then goes on to create and seed the later tables.
        Assert.Equal(2, RowCount(db, "Select * from [tblScheduledReports]"))
        Assert.Equal(1, RowCount(db, "Select * from [tblTipSetting]"))
    End Sub

    <Fact>
    Public Sub CheckDbUpgradesASettingsFileThatHasNoDomainScanOptionTable()
        Assert.True(handler.CheckDb("DomainList"))
        ' An older settings file with its schedule tables and summary hosts list, but no
        ' tblDomScanOption to move.
        Dim db = OlderSettingsFile({"Create Table [tblSchedules] ([TaskName] Text(255), [Src Name] Text(255), [RLevel] Text(25), [STab] Text(50), [Option] Text(50))",
                                   "Create Table [tblScheduleMast] ([TaskName] Text(255), [Src Name] Text(255), [File Name] Text(255), [Report Title] Text(255))",
                                   "Create Table [tblScheduleMain] ([TaskName] Text(255), [TaskType] Text(50))",
                                   "Create table tblDomSummaryHostsList (TaskName Text(255),[Domain Name] Text(25), [Host Name] Text(25))"})
        ' The move of the missing table's rows ends, and the upgrade goes on to the later tables.
        Dim upgrade = Task.Run(Function() handler.CheckDb("Filter"))
        Assert.True(upgrade.Wait(60000))
        Assert.True(upgrade.Result)
        Assert.Equal(1, RowCount(db, "Select * from [tblTipSetting]"))
    End Sub

End Class
