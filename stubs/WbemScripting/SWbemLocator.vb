' Stand-in for WMI's scripting locator (ProgId WbemScripting.SWbemLocator). WMI is a Windows host;
' the parts ask it only "SELECT * FROM Win32_PingStatus WHERE Address = '<host>'" and read
' StatusCode. That query is answered by pinging the host through System.Net: 0 when it answers,
' the Windows status code otherwise (IPStatus carries the same numbers), Null when the name does
' not resolve, as Win32_PingStatus gives it. Any other query fails as WMI does for an invalid class.
Namespace WbemScripting

    <Runtime.InteropServices.ProgId("WbemScripting.SWbemLocator")>
    Public Class SWbemLocator
        ''' <summary>Binds to the local namespace; a remote host is reached only by the ping query.</summary>
        Public Function ConnectServer(Optional ByVal strServer As Object = Nothing, Optional ByVal strNamespace As Object = Nothing, Optional ByVal strUser As Object = Nothing, Optional ByVal strPassword As Object = Nothing) As SWbemServices
            Return New SWbemServices
        End Function
    End Class

    Public Class SWbemServices
        Public ReadOnly Property Security_ As New SWbemSecurity

        Public Function ExecQuery(ByVal strQuery As String) As List(Of PingStatus)
            Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(strQuery, "^\s*SELECT\s+\*\s+FROM\s+Win32_PingStatus\s+WHERE\s+Address\s*=\s*['""](.*)['""]\s*$", Text.RegularExpressions.RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New Runtime.InteropServices.COMException("Invalid class", &H80041010)
            Return New List(Of PingStatus) From {New PingStatus(m.Groups(1).Value)}
        End Function
    End Class

    Public Class SWbemSecurity
        Public Property ImpersonationLevel As Integer
    End Class

    Public Class PingStatus
        Public ReadOnly Property Address As String
        Public ReadOnly Property StatusCode As Object

        Public Sub New(ByVal strAddress As String)
            Address = strAddress
            Try
                StatusCode = CInt(New Net.NetworkInformation.Ping().Send(strAddress, 4000).Status)
            Catch ex As Exception When TypeOf ex Is Net.Sockets.SocketException OrElse TypeOf ex.InnerException Is Net.Sockets.SocketException
                ' The name does not resolve (Mono throws the socket error itself, .NET wraps it).
                StatusCode = DBNull.Value
            End Try
        End Sub
    End Class

End Namespace
