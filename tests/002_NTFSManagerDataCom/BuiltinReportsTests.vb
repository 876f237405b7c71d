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
