' Tests of 006 Reports: the report catalogue and the SELECT text Query builds for a report tab.

Public Class ReportsTests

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

End Class
