' Tests of 002 BuiltinReports' permission rules: the effective permission (allow minus deny, with
' Full Control opened into its rights) and the basic-permission and Full Control recognition.

Public Class BuiltinReportsTests

    Private Shared Function EffectiveRights(ByVal allow As String, ByVal deny As String) As String
        Dim args As Object() = {allow, deny, Nothing}
        GetType(BuiltinReports).GetMethod("InterSectGrouprights", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(New BuiltinReports, args)
        Return CStr(args(2))
    End Function

    <Fact>
    Public Sub EffectivePermissionIsTheAllowedRightsNotDenied()
        Assert.Equal("Read Attributes#", EffectiveRights("Read Attributes#Delete#", "Delete#"))
        Assert.Equal("Read Attributes#Delete#", EffectiveRights("Read Attributes#Delete#Delete#", ""))
    End Sub

    <Fact>
    Public Sub EffectivePermissionOpensFullControlIntoItsRights()
        Dim rights As String = EffectiveRights("Full Control#", "Delete#Take Ownership#")
        Assert.Equal(11, rights.Split(New Char() {"#"c}, StringSplitOptions.RemoveEmptyEntries).Length)
        Assert.DoesNotContain("Delete#", rights.Replace("Delete Subfolders and Files#", ""))
        Assert.Equal("", EffectiveRights("Read Attributes#", "Full Control#"))
    End Sub

    ' Full Control opened into its rights adds no empty right.
    <Fact>
    Public Sub FullControlAddsNoEmptyRight()
        Assert.DoesNotContain("##", EffectiveRights("Full Control#", "Delete#"))
    End Sub

    ' Only the Guest (501) and Domain Guests (514) RIDs are guests, not any RID ending in those digits.
    <Fact>
    Public Sub OnlyTheGuestRidsAreGuests()
        Dim reports As New BuiltinReports
        Assert.True(reports.IsGuestAccount("S-1-5-21-1004336348-1177238915-682003330-501"))
        Assert.True(reports.IsGuestAccount("S-1-5-21-1004336348-1177238915-682003330-514"))
        Assert.False(reports.IsGuestAccount("S-1-5-21-1004336348-1177238915-682003330-1501"))
        Assert.False(reports.IsGuestAccount("S-1-5-21-1004336348-1177238915-682003330-2514"))
    End Sub

    <Fact>
    Public Sub BasicPermissionIsFoundAmongAdvancedOnes()
        Dim reports As New BuiltinReports
        Assert.True(reports.IsBasicPermission1(New List(Of String) From {"Delete", "Modify"}))
        Assert.False(reports.IsBasicPermission1(New List(Of String) From {"Delete", "Read Attributes"}))
    End Sub

    <Fact>
    Public Sub AllThirteenRightsAreReportedAsFullControl()
        Dim present As New List(Of String)
        Dim reports As New BuiltinReports
        reports.SearchForAllEqualityPermissions1(New List(Of String), "S-1-5-32-544",
            "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#" &
            "Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#" &
            "Delete Subfolders and Files#Delete#Read Permissions#Change Permissions#Take Ownership#", present, New List(Of String))
        Assert.Equal(New String() {"Full Control"}, present.ToArray())
    End Sub

    ' An account audited on failure only, with the Failure and All audit kinds both chosen: each
    ' audit search writes its one row under Failure, and none under All (both outcomes).
    <Fact>
    Public Sub FailureAuditEntryIsReportedUnderFailureOnly()
        Dim folder = Path.Combine(Path.GetTempPath(), "br-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Dim db As String = folder & "PowerSearch.dat"
        Directory.CreateDirectory(folder)
        Try
            NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB
            CreateObject("ADOX.Catalog").Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db)
            AuditRows(db, "Create Table [tblAudit] ([TaskName] Text(255), [Host Name] Text(255), [SecShareName] Text(255), [SecFolder/FileName] Text(255), [SecFolder/FilePath] Memo, [User/Group Name] Text(255), [Permissions] Memo, [Additional Permissions] Memo, [SID] Text(255), [Access Control Type] Text(50), [Inherited] Text(10), [Object Type] Text(50))")
            Dim reports As New BuiltinReports With {.AppPath = folder, .ReportName = "Audit", .BasicPermissions = New List(Of String) From {"Modify"},
                .AdvancedPermissions = New List(Of String), .AuditReportInfoSelection = New AuditInfoSelection}
            GetType(BuiltinReports).GetField("_secondTableName", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(reports, "[tblAudit]")
            Dim sid As String = "S-1-5-21-7"
            Dim entries As New Dictionary(Of String, String) From {{sid & "$Failure", "Modify#"}}
            reports.SearchAuditEntriesForPrincipalAllPermissions(entries, New Dictionary(Of String, String), False, True, sid, "User1", "\\HOST\Data", "User", "Data", "Data", "HOST", "Folder", True)
            Assert.Equal("Failure;", AuditRows(db, "Delete from tblAudit"))
            reports.SearchAuditEntriesForPrincipalPermissions(entries, New Dictionary(Of String, String), False, True, sid, "User1", "\\HOST\Data", "User", "Data", "Data", "HOST", "Folder", True)
            Assert.Equal("Failure;", AuditRows(db, "Delete from tblAudit"))
            reports.SearchAllItemsForAuditPrincipalPermissions(entries, New Dictionary(Of String, String), False, True, sid, "User1", "\\HOST\Data", "Data", "Data", "HOST", "Folder", True)
            Assert.Equal("Failure;", AuditRows(db, "Delete from tblAudit"))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    ' The audit types of the rows stored so far, then runs sql.
    Private Shared Function AuditRows(ByVal db As String, ByVal sql As String) As String
        Dim cn As Object = CreateObject("ADODB.Connection")
        cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db)
        Dim s As String = ""
        If Not sql.StartsWith("Create") Then
            Dim rs As Object = CreateObject("ADODB.Recordset")
            rs.Open("Select [Access Control Type] from tblAudit order by [Access Control Type]", cn, 0, 1)
            Do While Not rs.EOF
                s &= rs(0).Value & ";"
                rs.MoveNext()
            Loop
            rs.Close()
        End If
        cn.Execute(sql)
        cn.Close()
        Return s
    End Function

End Class

' The SQL Server back end with no server to reach: opening the connection and a recordset on it fail.
<Collection("mGlob state")>
Public Class DataAccessHelpersTests

    <Fact>
    Public Sub AnUnreachableSqlServerOpensNothing()
        Dim helpers As Type = GetType(BuiltinReports).Assembly.GetType("AppConstants.DataAccessHelpers")
        Try
            NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL
            Dim args As Object() = {Nothing, "NTFSSecurityManager-TEST"}
            Assert.False(CBool(helpers.GetMethod("OpenDBConnectionEx").Invoke(Nothing, args)))
            Assert.False(CBool(helpers.GetMethod("OpenRecordsetEx").Invoke(Nothing, New Object() {args(0), Nothing, "Select 1"})))
        Finally
            NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB
        End Try
    End Sub

End Class
