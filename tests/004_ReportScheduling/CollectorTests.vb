' The report collectors' component ARKInfo (ProgId NTFSManagerSupport.ARKInfo) on databases made by
' 006 DataHandler.CheckDb: NetShareEnum is a Windows host call, so each collection ends with an error
' row and its status row, as does a folder walk whose ACL reads fail, and the share report's collection
' through 006's report component. And 002's IsHostAvailable
' through the WMI ping stand-in.

Public Class CollectorTests

    Private Shared Function Rows(ByVal db As String, ByVal sql As String) As String
        Dim cn As Object = CreateObject("ADODB.Connection")
        cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db)
        Dim rs As Object = CreateObject("ADODB.Recordset")
        rs.Open(sql, cn, 0, 1)
        Dim s As String = ""
        Do While Not rs.EOF
            s &= rs(0).Value & "|" & rs(1).Value & "|" & rs(2).Value & ";"
            rs.MoveNext()
        Loop
        cn.Close()
        Return s
    End Function

    <Fact>
    Public Sub CollectorsWriteTheStatusRowAndTheHostCallsError()
        Dim folder = Path.Combine(Path.GetTempPath(), "c19-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(folder)
        Try
            Dim handler As New NTFSManagerAnalyser.DataHandler With {.GStr_Path = folder}
            handler.CheckDb("Resources")
            handler.CheckDb("Enumerator")
            Dim ark As Object = CreateObject("NTFSManagerSupport.ARKInfo")
            ark.IsMDB = True
            ark.GetResourceDetails("HOST1", "", "", "Resources", handler.DbName("Resources"))
            Assert.Equal("\\HOST1|Resources|D;", Rows(handler.DbName("Resources"), "Select Src, ReportName, ReportStatus from tblStatus"))
            Assert.Equal("\\HOST1|Resources|HOST1;", Rows(handler.DbName("Resources"), "Select Src, ReportName, ErrorItemName from tblError"))
            ark.EnumerateObjectsEx("HOST2", "Enumeration-Shares", handler.DbName("Enumerator"), "", "")
            Assert.Equal("\\HOST2|Enumeration-Shares|D;", Rows(handler.DbName("Enumerator"), "Select Src, ReportName, ReportStatus from tblStatus"))
            Assert.Equal("\\HOST2|Enumeration-Shares|HOST2;", Rows(handler.DbName("Enumerator"), "Select Src, ReportName, ErrorItemName from tblError"))
            ark.GetFolderDetails("HOST3", "Folders", "Data|\\HOST3\Data", "Permissions", 1, False, 0, True, handler.DbName("Resources"))
            Assert.Equal("\\HOST3|Folders|D;", Rows(handler.DbName("Resources"), "Select Src, ReportName, ReportStatus from tblStatus where ReportName='Folders'"))
            Assert.Equal("\\HOST3|Folders|\\HOST3\Data;", Rows(handler.DbName("Resources"), "Select Src, ReportName, ErrorItemName from tblError where ReportName='Folders'"))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    ' The share report (Report16) as its window runs it: 006 Reports.Collect hands the host to the
    ' report component's GetAllShares: its status row, and the host call's error row where the report reads it.
    <Fact>
    Public Sub SharesReportListsTheHostCallsErrorUnderItsStatus()
        Dim folder = Path.Combine(Path.GetTempPath(), "c20-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(folder)
        Try
            NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB
            Dim handler As New NTFSManagerAnalyser.DataHandler With {.GStr_Path = folder, .GStr_Resource = "Reports", .GStr_Tab = "Reports-Report16", .GGrid = New DataGridView}
            handler.CheckDb("Reports")
            Dim cn As Object = CreateObject("ADODB.Connection")
            cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & handler.DbName("Reports"))
            cn.Execute("Insert into tblReportConfig (ReportID, Detail1) values ('Report16', 'HOST1')")
            cn.Close()
            Dim r As New NTFSManagerAnalyser.Reports With {.GObj_DataHandler = handler}
            r.Collect("Report16", 0, False, Nothing, New Object() {"\\HOST1", ""})
            Assert.Equal("\\HOST1|Report16|D;", Rows(handler.DbName("Reports"), "Select Src, ReportName, ReportStatus from tblStatus"))
            Assert.StartsWith("HOST1|Error: Could not read the shares of this computer", Rows(handler.DbName("Reports"), "Select ServerName, ShareName, ShareType from tblShare"))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    ' 006 Enumerator's folder collection, not forced: a host that already has its status row is not
    ' enumerated again; only the pending one is.
    <Fact>
    Public Sub FolderCollectionEnumeratesOnlyThePendingHosts()
        Dim folder = Path.Combine(Path.GetTempPath(), "c21-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(folder)
        Try
            NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB
            Dim handler As New NTFSManagerAnalyser.DataHandler With {.GStr_Path = folder, .GStr_Resource = "Reports", .GStr_Tab = "Reports-Enumeration-Shares", .GStr_Interactive = "N"}
            handler.CheckDb("Enumerator")
            Dim ark As Object = CreateObject("NTFSManagerSupport.ARKInfo")
            ark.EnumerateObjectsEx("HOST1", "Enumeration-Shares", handler.DbName("Enumerator"), "", "")
            Dim hosts As New List(Of DomainUserNameandPasswordInfo)
            For Each host As String In {"HOST1", "HOST2"}
                hosts.Add(New DomainUserNameandPasswordInfo With {.ServerName = host})
            Next
            Dim enumerator As New NTFSManagerAnalyser.Enumerator With {.GObj_DataHandler = handler}
            enumerator.CollectFolderWithDictionary(hosts, False)
            Assert.Equal("\\HOST1|Enumeration-Shares|D;\\HOST2|Enumeration-Shares|D;", Rows(handler.DbName("Enumerator"), "Select Src, ReportName, ReportStatus from tblStatus order by Src"))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    ' 127.0.0.1 answers (status 0); a name that does not resolve gives WMI's Null, read as 11003.
    <Fact>
    Public Sub IsHostAvailableAnswersThroughThePing()
        Dim isHostAvailable As MethodInfo = GetType(NTFSManagerDataCom.BuiltinReports).Assembly.GetType("AppConstants.DataAccessHelpers").GetMethod("IsHostAvailable")
        Dim args As Object() = {"127.0.0.1", -1, Nothing}
        Assert.True(CBool(isHostAvailable.Invoke(Nothing, args)))
        Assert.Equal(0, args(1))
        args = New Object() {"no-such-host.invalid", -1, Nothing}
        isHostAvailable.Invoke(Nothing, args)
        Assert.Equal(11003, args(1))
    End Sub

End Class
