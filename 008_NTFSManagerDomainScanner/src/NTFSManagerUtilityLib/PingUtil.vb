' The product's network utility (ProgId NTFSManagerUtility.PingUtil), written from its callers in
' DomainDataManager and the start-up component check: name lookups over System.Net.

Namespace NTFSManagerUtilityLib
<ProgId("NTFSManagerUtility.PingUtil")> _
Public Class PingUtil

    ''' <summary>
    ''' Answers whether the host replies to a ping within a second.
    ''' </summary>
    Private Function IsHostAlive(ByVal strHost As String) As Boolean
        Using objPing As New Ping
            IsHostAlive = (objPing.Send(strHost, 1000).Status = IPStatus.Success)
        End Using
    End Function

    ''' <summary>
    ''' Splits a fully qualified host name into the computer name and the first label of its DNS
    ''' suffix (host.corp.example.com gives HOST and CORP).
    ''' </summary>
    Private Sub SplitHostName(ByVal strFullName As String, ByRef strDomainName As String, ByRef strComputerName As String)
        Dim varParts() As String = Split(strFullName, ".")
        strComputerName = UCase(varParts(0))
        If UBound(varParts) > 0 Then
            strDomainName = UCase(varParts(1))
        Else
            strDomainName = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Resolves an IP address to its computer and domain name. False when the host does not
    ''' reply or has no name.
    ''' </summary>
    Public Function LookupIPAddress(ByVal strIPaddress As String, ByVal blnEstablishSession As Boolean, ByRef strNetbiosDomainName As String, ByRef strNETBIOSComputerName As String) As Boolean
        LookupIPAddress = False
        If IsHostAlive(strIPaddress) Then
            Dim strHostName As String = Dns.GetHostEntry(IPAddress.Parse(strIPaddress)).HostName
            If strHostName <> strIPaddress Then
                SplitHostName(strHostName, strNetbiosDomainName, strNETBIOSComputerName)
                LookupIPAddress = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Finds the domain a computer belongs to from its DNS name. Raises an error saying why when
    ''' the host does not reply or its name carries no domain.
    ''' </summary>
    Public Function GetComputerDomainName(ByVal strComputerName As String, ByVal blnEstablishSession As Boolean, ByVal strUserName As String, ByVal strPassword As String, ByRef strNetbiosDomainName As String) As Boolean
        Dim strHost As String = String.Empty
        Dim strDomain As String = String.Empty
        GetComputerDomainName = False
        If IsHostAlive(strComputerName) Then
            SplitHostName(Dns.GetHostEntry(strComputerName).HostName, strDomain, strHost)
            If strDomain <> String.Empty Then
                strNetbiosDomainName = strDomain
                GetComputerDomainName = True
            Else
                Err.Raise(1355, "NTFSManagerUtility.PingUtil", "The name of computer " & strComputerName & " carries no domain.")
            End If
        Else
            Err.Raise(53, "NTFSManagerUtility.PingUtil", "The computer " & strComputerName & " does not reply.")
        End If
    End Function
End Class
End Namespace
