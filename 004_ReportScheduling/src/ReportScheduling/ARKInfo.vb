' The product's domain/computer list component (ProgId NTFSManagerSupport.ARKInfo), written from its
' callers in DomainTreeHelpers, HostSelectionForm, AccountSelectionForm and mGlob: it lists the network's
' domains, or the computers of one domain, through 002's Network (netapi32, a Windows host call) and
' stores them in tblDomains / tblServers of the list database, or in the SQL recordset handed in as
' rsSQLConnct. Errors are written to ErrorLogFileName.
Imports System.Runtime.InteropServices

Namespace NTFSManagerSupport
<ProgId("NTFSManagerSupport.ARKInfo")> _
Public Class ARKInfo

    Public Property ErrorLogFileName As String = ""
    Public Property IsMDB As Boolean = True
    Public Property rsSQLConnct As Object
    Public Property WindowHWND As Integer

    ''' <summary>
    ''' The NetBIOS computer and domain names of a computer, through 007's Utilities.GetNetBiosName
    ''' (netapi32 NetWkstaGetInfo, a Windows host call, which logs its own failure). Returns 0 when read.
    ''' </summary>
    Public Function GetNETBIOSName(ByVal strComputerName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal blnShowConnectAsDlg As Boolean, ByRef strNetbiosComputerName As String, ByRef strNetbiosDomainName As String, ByRef strErrDesc As String) As Integer
        Return IIf(New NTFSManagerCommon.Utilities().GetNetBiosName(strComputerName, strUserName, strPassword, strNetbiosDomainName, strNetbiosComputerName, strErrDesc), 0, 1)
    End Function

    ''' <summary>
    ''' Adds the network's domains to tblDomains ([Domain Name]). Returns the number added.
    ''' </summary>
    Public Function GetDomainList(ByVal strListDatabase As String) As Integer
        Dim varDomains() As String = Nothing
        Dim lResult As Integer = New NTFSManagerDataCom.Network().GetDomains(varDomains)
        If lResult <> 0 Or varDomains Is Nothing Then
            WriteError(lResult, "Could not enumerate the domains of the network (netapi32 NetServerEnum, a Windows host call).", "GetDomainList")
            Return 0
        End If
        Dim varRows As New List(Of String())
        For Each strDomain As String In varDomains
            varRows.Add(New String() {strDomain})
        Next
        Return StoreRows(strListDatabase, "tblDomains", New String() {"Domain Name"}, varRows)
    End Function

    ''' <summary>
    ''' Adds the computers of a domain to tblServers ([Domain Name], [Host Name], [Server Type]):
    ''' domain controllers as 'DC', the other servers as 'Member'. Returns the number added.
    ''' </summary>
    Public Function GetComputersInDomain(ByVal strDomainName As String, ByVal strListDatabase As String, Optional ByVal lFlags As Integer = 0) As Integer
        Dim objNetwork As New NTFSManagerDataCom.Network
        Dim varServers() As String = Nothing, varDCs() As String = Nothing
        Dim lResult As Integer = objNetwork.GetServersInDomain(strDomainName, varServers)
        If lResult <> 0 Or varServers Is Nothing Then
            WriteError(lResult, strDomainName & " : Could not enumerate the computers of this domain (netapi32 NetServerEnum, a Windows host call).", "GetComputersInDomain")
            Return 0
        End If
        objNetwork.GetDomainControllersInDomain(strDomainName, varDCs)
        Dim varRows As New List(Of String())
        For Each strServer As String In varServers
            Dim blnDC As Boolean = varDCs IsNot Nothing AndAlso Array.IndexOf(varDCs, strServer) >= 0
            varRows.Add(New String() {strDomainName, strServer, IIf(blnDC, "DC", "Member")})
        Next
        Return StoreRows(strListDatabase, "tblServers", New String() {"Domain Name", "Host Name", "Server Type"}, varRows)
    End Function

    Private Function StoreRows(ByVal strListDatabase As String, ByVal strTable As String, ByVal varFields() As String, ByVal varRows As List(Of String())) As Integer
        Dim objConn As Object = Nothing, objRs As Object
        Try
            If IsMDB Then
                objConn = CreateObject("ADODB.Connection")
                objConn.Provider = "Microsoft.Jet.OLEDB.4.0"
                objConn.Open(strListDatabase)
                objRs = CreateObject("ADODB.Recordset")
                objRs.Open("Select * from [" & strTable & "] where 1=2", objConn, 1, 3)
            Else
                objRs = rsSQLConnct
            End If
            For Each varRow As String() In varRows
                objRs.AddNew()
                For i As Integer = 0 To UBound(varFields)
                    objRs.Fields(varFields(i)).Value = varRow(i)
                Next
                objRs.Update()
            Next
            If IsMDB Then objRs.Close()
            Return varRows.Count
        Catch ex As Exception
            WriteError(Err.Number, ex.Message, "StoreRows")
            Return 0
        Finally
            If objConn IsNot Nothing Then objConn.Close()
        End Try
    End Function

    Private Sub WriteError(ByVal lNumber As Integer, ByVal strDescription As String, ByVal strProcedure As String)
        If ErrorLogFileName = "" Then Exit Sub
        Try
            IO.File.AppendAllText(ErrorLogFileName, Now & vbTab & lNumber & vbTab & strDescription & vbTab & "ARKInfo." & strProcedure & vbCrLf)
        Catch
        End Try
    End Sub

End Class
End Namespace
