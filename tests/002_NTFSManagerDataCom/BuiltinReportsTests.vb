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
