' The domain scanner's enumeration helper (ProgId NTFSManagerDomainScannerHelper.ScanProfileHelper),
' written from its callers in ScanProfile, UserProfile and ShareProfile: lists the domains of the
' forest and the computers of a domain from Active Directory. Errors reach the caller's own error path.

Namespace NTFSManagerDomainScannerHelper
<ProgId("NTFSManagerDomainScannerHelper.ScanProfileHelper")> _
Public Class ScanProfileHelper

    Public Property ErrorLogFileName As String

    ''' <summary>
    ''' Fills varDomainList with the names of the current forest's domains and varEntriesRead
    ''' with their count.
    ''' </summary>
    Public Function GetDomainList(ByRef varDomainList As Object, ByRef varEntriesRead As Object) As Boolean
        Dim lstDomains As New List(Of String)
        For Each objDomain As Domain In Forest.GetCurrentForest().Domains
            lstDomains.Add(objDomain.Name)
        Next
        varDomainList = lstDomains.ToArray()
        varEntriesRead = lstDomains.Count
        GetDomainList = True
    End Function

    ''' <summary>
    ''' Tells whether an operating system name falls under the OS_TYPE_* mask; 0 takes every one.
    ''' </summary>
    Private Function MatchesOSMask(ByVal strOS As String, ByVal intMode As Integer) As Boolean
        If intMode = OS_TYPE_ALL Then Return True
        Dim blnServer As Boolean = (InStr(strOS, "Server", CompareMethod.Text) > 0)
        Dim intType As Integer = 0
        If InStr(strOS, "NT", CompareMethod.Binary) > 0 Then
            intType = If(blnServer, OS_TYPE_WINDOWS_NT_SERVER, OS_TYPE_WINDOWS_NT_WORKSTATION)
        ElseIf InStr(strOS, "2000", CompareMethod.Text) > 0 Then
            intType = If(blnServer, OS_TYPE_WINDOWS_2000_SERVER, OS_TYPE_WINDOWS_2000_PROFESSIONAL)
        ElseIf InStr(strOS, "XP", CompareMethod.Text) > 0 Then
            intType = OS_TYPE_WINDOWS_XP_PROFESSIONAL
        ElseIf InStr(strOS, "2003", CompareMethod.Text) > 0 Then
            intType = OS_TYPE_WINDOWS_2003_SERVER
        ElseIf InStr(strOS, "Vista", CompareMethod.Text) > 0 Then
            intType = OS_TYPE_WINDOWS_VISTA
        ElseIf InStr(strOS, "2008 R2", CompareMethod.Text) > 0 Then
            intType = OS_TYPE_WINDOWS_2008_R2
        ElseIf InStr(strOS, "2008", CompareMethod.Text) > 0 Then
            intType = OS_TYPE_WINDOWS_2008_SERVER
        ElseIf InStr(strOS, "Windows 7", CompareMethod.Text) > 0 Then
            intType = OS_TYPE_WINDOWS_7_ENTERPRISE
        ElseIf InStr(strOS, "Windows 8", CompareMethod.Text) > 0 Then
            intType = OS_TYPE_WINDOWS_8
        ElseIf InStr(strOS, "2012", CompareMethod.Text) > 0 Then
            intType = OS_TYPE_WINDOWS_2012
        End If
        MatchesOSMask = (intType And intMode) <> 0
    End Function

    ''' <summary>
    ''' Fills varComputerList with the computer accounts of strDomainName whose operating system
    ''' fits the OS_TYPE_* mask intMode, and varEntriesRead with their count.
    ''' </summary>
    Public Function GetComputerList(ByVal strDomainName As String, ByRef varEntriesRead As Object, ByRef varComputerList As Object, ByVal intMode As Integer) As Boolean
        Dim lstComputers As New List(Of String)
        Using objSearcher As New DirectorySearcher(New DirectoryEntry("LDAP://" & strDomainName), "(objectCategory=computer)", New String() {"name", "operatingSystem"})
            objSearcher.PageSize = 1000
            For Each objResult As SearchResult In objSearcher.FindAll()
                Dim strOS As String = String.Empty
                If objResult.Properties("operatingSystem").Count > 0 Then strOS = CStr(objResult.Properties("operatingSystem")(0))
                If MatchesOSMask(strOS, intMode) Then lstComputers.Add(CStr(objResult.Properties("name")(0)))
            Next
        End Using
        varComputerList = lstComputers.ToArray()
        varEntriesRead = lstComputers.Count
        GetComputerList = True
    End Function
End Class
End Namespace
