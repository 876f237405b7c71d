' Tests of 006 Reports: the report catalogue, the SELECT text Query builds for a report tab, the
' status rows a collection leaves, and the canceled-collection prompt of an unattended run, in
' Reports and in Resource.

Public Class ReportsTests
    Implements IDisposable

    ' Each test that runs a collection gets its own data folder, removed after it.
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "r006-" & Guid.NewGuid().ToString("N"))).FullName & Path.DirectorySeparatorChar

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
    End Sub

    ' Runs a collection and tells whether it showed a prompt, which is answered No.
    Private Shared Function Prompts(ByVal collection As Action) As Boolean
        Dim prompted As Boolean = False
        Using closer As New System.Windows.Forms.Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        Dim dialog = System.Windows.Forms.Application.OpenForms.OfType(Of System.Windows.Forms.Form)().FirstOrDefault(Function(f) f.Modal)
                                        If dialog IsNot Nothing Then prompted = True : dialog.DialogResult = System.Windows.Forms.DialogResult.No
                                    End Sub
            closer.Start()
            collection()
        End Using
        Return prompted
    End Function

    Private Shared Function NewReports(ByVal tab As String) As Reports
        Dim handler As New DataHandler
        handler.GStr_Tab = tab
        Dim r As New Reports
        r.GObj_DataHandler = handler
        Return r
    End Function

    <Fact>
    Public Sub EveryListedTitleIsTheNameOfItsReport()
        For Each tabName In {"Reports-Domains1", "Reports-Users and Groups1", "Reports-Shares and Resources", "Reports-Permissions"}
            Dim r = NewReports(tabName)
            For Each entry In r.GetReportTitles
                Dim parts = entry.Split(";"c)
                Assert.Equal(parts(0), CStr(r.GetReportName(parts(1))))
                Assert.NotEqual("", CStr(r(parts(1))))
            Next
        Next
    End Sub

    <Fact>
    Public Sub PermissionReportsAreCategoryTwoOthersOne()
        Dim r = NewReports("Reports-Permissions")
        Assert.Equal(2S, r.GetReportCategoryIDForReport("Report214"))
        Assert.Equal(1S, r.GetReportCategoryIDForReport("Report301"))
        Assert.Equal("Permissions", r.GetReportCategoryNamesForID(2)(0))
    End Sub

    <Fact>
    Public Sub QueryJoinsTheFieldsTablesAndFolderOfTheReportWithItsSortOrder()
        Dim r = NewReports("Reports-Report212")
        r.IncludeSID = True
        r.PutUNCFolderPathName("\\SRV\Data")
        Assert.StartsWith("Select  [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[SID],[Account Type] ,[Access Type],[Inherited], [Security], [Apply To] From [tblFiles-UserGroups], [tblFiles-UserGroups-FileSecurity] Where ", r.Query)
        Assert.EndsWith(" And ([Folder/File Path] like '%\\SRV\Data%') ORDER BY [SNo], [Folder/File Type] DESC", r.Query)
    End Sub

    ' A collection run without a window (handle zero, the unattended export) over a folder whose
    ' previous collection was canceled: no refresh prompt is shown, as its answer would not count.
    <Fact>
    Public Sub UnattendedFolderReportAsksNothingAboutACanceledCollection()
        Dim handler As New DataHandler With {.GStr_Tab = "Reports-Report213", .GStr_Path = folder, .GGrid = New System.Windows.Forms.DataGridView, .GStr_Resource = "Reports"}
        Dim r As New Reports With {.GObj_DataHandler = handler}
        handler.CheckDb("Reports")
        Dim cn As Object = CreateObject("ADODB.Connection")
        cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & handler.DbName("Reports"))
        cn.Execute("Insert into [tblStatus] ([ReportName],[ReportStatus],[Folder Path]) values ('Report213','C','/vm/none|False|0|False')")
        cn.Close()
        Assert.False(Prompts(Sub() r.Collect("Report213", 0, False, , , , New Object() {"/vm/none", Nothing})))
    End Sub

    ' The same for a share collection that is not interactive (006 Resource): no prompt, and the
    ' canceled run is returned as it stands.
    <Fact>
    Public Sub UnattendedShareCollectionAsksNothingAboutACanceledCollection()
        NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB
        Dim handler As New DataHandler With {.GStr_Tab = "Resources-Shares", .GStr_Path = folder, .GGrid = New System.Windows.Forms.DataGridView, .GStr_Resource = "Resources", .GStr_Host = "HOST1", .GStr_Interactive = "N"}
        handler.CheckDb("Resources")
        Dim cn As Object = CreateObject("ADODB.Connection")
        cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & handler.DbName("Resources"))
        cn.Execute("Insert into [tblStatus] ([Src],[ReportName],[ReportStatus],[ReportDate]) values ('\\HOST1','Resources','C','01 Jan 2020')")
        cn.Close()
        Dim status As String = ""
        Assert.False(Prompts(Sub() Assert.True(New Resource With {.GObj_DataHandler = handler}.Collect(status, False))))
        Assert.Equal("Canceled", status)
    End Sub

    ' A report whose collector cannot be made here (the local users report's ARKRpt70.UsersGroups):
    ' the host is not marked as collected, so the next run collects it again.
    <Fact>
    Public Sub FailedCollectorLeavesTheHostUncollected()
        NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB
        Dim handler As New DataHandler With {.GStr_Tab = "Reports-Report9", .GStr_Path = folder, .GGrid = New System.Windows.Forms.DataGridView, .GStr_Resource = "Reports"}
        handler.CheckDb("Reports")
        Dim r As New Reports With {.GObj_DataHandler = handler}
        r.Collect("Report9", 0, False, Nothing, New Object() {"\\HOST1", ""})
        Dim cn As Object = CreateObject("ADODB.Connection")
        cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & handler.DbName("Reports"))
        Dim rs As Object = CreateObject("ADODB.Recordset")
        rs.Open("Select Src from tblStatus", cn, 0, 1)
        Assert.True(rs.EOF)
        rs.Close()
        cn.Close()
    End Sub

    ' The report wizard's choices stand in tblReportConfig: the account filter and the share
    ' report's query both keep the rows whose column holds a value.
    <Fact>
    Public Sub ReportConfigChoicesReachTheAccountFilterAndTheSharesReport()
        NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB
        Dim handler As New DataHandler With {.GStr_Tab = "Reports-Report16", .GStr_Path = folder, .GStr_Resource = "Reports"}
        Dim r As New Reports With {.GObj_DataHandler = handler}
        handler.CheckDb("Reports")
        Dim cn As Object = CreateObject("ADODB.Connection")
        cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & handler.DbName("Reports"))
        cn.Execute("Insert into tblReportConfig (ReportID, Name, Detail, Detail1) values ('Report16', 'Folder Share', 'Admins', 'HOST1')")
        cn.Execute("Insert into tblShare (DomainName, ServerName, ShareName, ShareType) values (' ', 'HOST1', 'Data', 'Folder Share')")
        Assert.Equal(" ((AccountName like '%\Admins'))", GetType(Reports).GetMethod("BuildAccountFilter", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(r, Nothing))
        Dim rs As Object = CreateObject("ADODB.Recordset")
        rs.Open(r.Query, cn, 0, 1)
        Assert.False(rs.EOF)
        rs.Close()
        cn.Close()
    End Sub

    ' A report with no saved shared folders, or no chosen accounts, gets no filter rather than an
    ' empty "()", which breaks the query it is joined to.
    <Fact>
    Public Sub FiltersOverNoSavedRowsAreNothing()
        Dim handler As New DataHandler With {.GStr_Tab = "Reports-Report211", .GStr_Path = folder, .GStr_Resource = "Reports"}
        Dim r As New Reports With {.GObj_DataHandler = handler}
        handler.CheckDb("Reports")
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Assert.Null(GetType(Reports).GetMethod("BuildSharedFolderFilter", flags).Invoke(r, {"Report211", "[Folder Path]"}))
        Assert.Null(GetType(Reports).GetMethod("BuildAccountFilter", flags).Invoke(r, Nothing))
    End Sub

End Class
