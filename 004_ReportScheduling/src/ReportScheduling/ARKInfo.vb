' The product's domain/computer list component (ProgId NTFSManagerSupport.ARKInfo), written from its
' callers in DomainTreeHelpers, HostSelectionForm, AccountSelectionForm and mGlob: it lists the network's
' domains, or the computers of one domain, through 002's Network (netapi32, a Windows host call) and
' stores them in tblDomains / tblServers of the list database, or in the SQL recordset handed in as
' rsSQLConnct. Errors are written to ErrorLogFileName.
' For the report collectors (006 Domain, Resource, Enumerator; FolderPermissionsDialog; 008's account
' picker) it stores the shares of hosts (002 PermissionManager.GetHostShares, NetShareEnum) and the
' accounts of a host (002 ADObjectEnumeration), with a tblStatus row (Src, ReportName = the collection
' key, ReportStatus "D", ReportDate) and a tblError row for what could not be read, in the database
' passed in (IsMDB) or the recordsets handed in (rsSQLConnct, rsStatus, rsErrorInfo ...).

Namespace NTFSManagerSupport
<ProgId("NTFSManagerSupport.ARKInfo")> _
Public Class ARKInfo

    Public Property ErrorLogFileName As String = ""
    Public Property IsMDB As Boolean = True
    Public Property rsSQLConnct As Object
    Public Property WindowHWND As Integer
    Public Property bstrInteractive As String = ""
    Public Property rsSQLConSec As Object
    Public Property rsShareothers As Object
    Public Property rsStatus As Object
    Public Property rsErrorInfo As Object
    Public Property rsEnumeration As Object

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
        Dim varRows As New List(Of Object())
        For Each strDomain As String In varDomains
            varRows.Add(New Object() {strDomain})
        Next
        Return StoreRows(strListDatabase, "tblDomains", New String() {"Domain Name"}, varRows)
    End Function

    ''' <summary>
    ''' Adds the computers of a domain to tblServers ([Domain Name], [Host Name], [Server Type]):
    ''' domain controllers as 'DC', the other servers as 'Member'. Returns the number added.
    ''' </summary>
    Public Function GetComputersInDomain(ByVal strDomainName As String, ByVal strListDatabase As String, Optional ByVal lFlags As Integer = 0) As Integer
        Dim varRows As List(Of Object()) = DomainComputers(strDomainName)
        If varRows Is Nothing Then Return 0
        Return StoreRows(strListDatabase, "tblServers", New String() {"Domain Name", "Host Name", "Server Type"}, varRows)
    End Function

    ''' <summary>
    ''' The computers of a domain as rows of domain, host and 'DC' or 'Member'; Nothing (logged) when
    ''' they cannot be enumerated.
    ''' </summary>
    Private Function DomainComputers(ByVal strDomainName As String) As List(Of Object())
        Dim objNetwork As New NTFSManagerDataCom.Network
        Dim varServers() As String = Nothing, varDCs() As String = Nothing
        Dim lResult As Integer = objNetwork.GetServersInDomain(strDomainName, varServers)
        If lResult <> 0 Or varServers Is Nothing Then
            WriteError(lResult, strDomainName & " : Could not enumerate the computers of this domain (netapi32 NetServerEnum, a Windows host call).", "GetComputersInDomain")
            Return Nothing
        End If
        objNetwork.GetDomainControllersInDomain(strDomainName, varDCs)
        Dim varRows As New List(Of Object())
        For Each strServer As String In varServers
            Dim blnDC As Boolean = varDCs IsNot Nothing AndAlso Array.IndexOf(varDCs, strServer) >= 0
            varRows.Add(New Object() {strDomainName, strServer, IIf(blnDC, "DC", "Member")})
        Next
        Return varRows
    End Function

    ''' <summary>
    ''' Adds the shares of the domain's hosts to tblDisk ([Domain Name], [Host Name] "\\HOST" ...) and
    ''' writes the domain's status row. Scan option 0 takes every computer of the domain, 1 the
    ''' domain's tblDomainSummaryHostsList, 2 the profile's tblProfileComputerList (rsEnumeration on
    ''' SQL Server).
    ''' </summary>
    Public Sub GetDomainDetails(ByVal strDomainName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal strKey As String, ByVal strDatabase As String, Optional ByVal iScanOption As Integer = 0, Optional ByVal strProfileName As String = "")
        Dim varHosts As New List(Of String)
        If iScanOption = 0 Then
            Dim varRows As List(Of Object()) = DomainComputers(strDomainName)
            If varRows Is Nothing Then
                WriteErrorRow(strDatabase, strDomainName, strKey, 0, strDomainName, "Could not enumerate the computers of this domain (netapi32 NetServerEnum, a Windows host call).")
            Else
                varRows.ForEach(Sub(r) varHosts.Add(r(1)))
            End If
        Else
            Dim objRs As Object = rsEnumeration, objConn As Object = Nothing
            Try
                If IsMDB Then
                    objConn = CreateObject("ADODB.Connection")
                    objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDatabase)
                    Dim objCmd As Object = CreateObject("ADODB.Command")
                    objCmd.ActiveConnection = objConn
                    If iScanOption = 1 Then
                        objCmd.CommandText = "Select [Host Name] from tblDomainSummaryHostsList where [Domain Name]=?"
                        objRs = objCmd.Execute(, New Object() {strDomainName})
                    Else
                        objCmd.CommandText = "Select [Host Name] from tblProfileComputerList where [Domain Name]=? And [Profile Name]=?"
                        objRs = objCmd.Execute(, New Object() {strDomainName, strProfileName})
                    End If
                End If
                Do While objRs IsNot Nothing AndAlso Not objRs.EOF
                    varHosts.Add(objRs.Fields("Host Name").Value)
                    objRs.MoveNext()
                Loop
            Catch ex As Exception
                WriteErrorRow(strDatabase, strDomainName, strKey, Err.Number, strDomainName, ex.Message)
            Finally
                If objConn IsNot Nothing Then objConn.Close()
            End Try
        End If
        For Each strHost As String In varHosts
            StoreShares(strHost.TrimStart("\"c), strDomainName, strDomainName, strKey, strDatabase)
        Next
        WriteStatus(strDatabase, strDomainName, strKey)
    End Sub

    ''' <summary>
    ''' Adds the shares of one host to tblDisk ([Host Name] "\\HOST") and writes its status row.
    ''' </summary>
    Public Sub GetResourceDetails(ByVal strHostName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal strKey As String, ByVal strDatabase As String)
        StoreShares(strHostName, Nothing, "\\" & strHostName, strKey, strDatabase)
        WriteStatus(strDatabase, "\\" & strHostName, strKey)
    End Sub

    ''' <summary>
    ''' Adds the shares of one host to the Resources database's tblShares ([Host Name] "\\HOST",
    ''' [Shares Name], [Shares Path]) for the folder dialog.
    ''' </summary>
    Public Sub GetSharesInComputer(ByVal strHostName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal strDatabase As String)
        Dim varRows As New List(Of Object())
        For Each objShare As NTFSManagerDataCom.PermissionManager.ShareType In HostShares(strHostName, "\\" & strHostName, "Shares", strDatabase)
            varRows.Add(New Object() {"\\" & strHostName, objShare.Name, "\\" & strHostName & "\" & objShare.Name})
        Next
        StoreRows(strDatabase, "tblShares", New String() {"Host Name", "Shares Name", "Shares Path"}, varRows)
    End Sub

    ''' <summary>
    ''' The folders of the listed shares ("name|path|name|path...") into tblFolders and their
    ''' permission rows into tblFolderSecurity ([Host Name] "\\HOST"), and the host's status row.
    ''' </summary>
    Public Sub GetFolderDetails(ByVal strHostName As String, ByVal strKey As String, ByVal strListOfShares As String, ByVal strListOption As String, ByVal iListWhat As Short, ByVal blnEnumerate As Boolean, ByVal iSubFolderLevel As Short, ByVal blnHideIdentical As Boolean, ByVal strDatabase As String)
        WalkShares(False, strHostName, strKey, strListOfShares, blnEnumerate, iSubFolderLevel, blnHideIdentical, strDatabase)
    End Sub

    ''' <summary>
    ''' The folders and files of the listed shares into tblFiles and their permission rows into
    ''' tblFileSecurity ([Host Name] "\\HOST"), and the host's status row.
    ''' </summary>
    Public Sub GetFileDetails(ByVal strHostName As String, ByVal strKey As String, ByVal strListOfShares As String, ByVal blnEnumerate As Boolean, ByVal iSubFolderLevel As Short, ByVal blnHideIdentical As Boolean, ByVal strDatabase As String)
        WalkShares(True, strHostName, strKey, strListOfShares, blnEnumerate, iSubFolderLevel, blnHideIdentical, strDatabase)
    End Sub

    ''' <summary>
    ''' The walk is 002 BuiltinReports' own (GetSharesPermissionsForFolders or
    ''' GetSharePermisisonsForFiles, as Report211/212 run them). It writes to the Reports file, into
    ''' work tables of the Report211/212 layout, from which the rows are moved to the Resources
    ''' tables. The walk stores a row for every share root whose ACL it could read (a Windows host
    ''' call, whose failure it logs), so a share without rows gets a tblError row.
    ''' </summary>
    Private Sub WalkShares(ByVal blnFiles As Boolean, ByVal strHostName As String, ByVal strKey As String, ByVal strListOfShares As String, ByVal blnEnumerate As Boolean, ByVal iSubFolderLevel As Short, ByVal blnHideIdentical As Boolean, ByVal strDatabase As String)
        Dim strSrc As String = "\\" & strHostName
        Dim varList() As String = Split(strListOfShares, "|")
        ' The walk's loops stop one short of the upper bound, so each array has one entry more.
        Dim n As Integer = (UBound(varList) + 1) \ 2
        Dim varPaths(n) As Object, varEnum(n) As Object, varLevels(n) As Object, varDomains(n) As Object
        For i As Integer = 0 To n - 1
            varPaths(i) = varList(2 * i + 1) : varEnum(i) = blnEnumerate : varLevels(i) = CLng(iSubFolderLevel) : varDomains(i) = ""
        Next
        Dim varTables() As String = If(blnFiles, New String() {"tblFiles", "tblFileSecurity", "tblUserGroups-Files", "tblUserGroups-FileSecurity"}, New String() {"tblFolders", "tblFolderSecurity", "tblUserGroups-Folders", "tblUserGroups-FolderSecurity"})
        Dim objWalk As New NTFSManagerDataCom.BuiltinReports
        ' The walk's files are in strDatabase's folder.
        objWalk.AppPath = Left(strDatabase, Math.Max(InStrRev(strDatabase, "\"), InStrRev(strDatabase, "/")))
        objWalk.ConnectionMGRObject = NTFSManagerCommon.gobjConnectionMGR
        objWalk.ErrorLogFileName = ErrorLogFileName
        ' "N" is the scheduler's mode, which writes to its validator streams; none is handed here.
        objWalk.IsInteractive = "Y"
        ' The work tables' layouts are those of the Reports file, made here as a built-in report makes it.
        Call New NTFSManagerAnalyser.DataHandler With {.GStr_Path = objWalk.AppPath}.CheckDb("Reports")
        Dim strWorkFile As String = objWalk.CurrentPath("NTFSManagerBR.ark")
        MoveRows(strWorkFile, varTables(2), Nothing, strSrc, strKey, strDatabase, Nothing)
        MoveRows(strWorkFile, varTables(3), Nothing, strSrc, strKey, strDatabase, Nothing)
        If blnFiles Then
            objWalk.GetSharePermisisonsForFiles(varPaths, varEnum, varLevels, "[tblResources-" & varTables(2) & "]", "[tblResources-" & varTables(3) & "]", blnHideIdentical, varDomains)
        Else
            objWalk.GetSharesPermissionsForFolders(varPaths, varEnum, varLevels, "[tblResources-" & varTables(2) & "]", "[tblResources-" & varTables(3) & "]", blnHideIdentical, varDomains)
        End If
        strWorkFile = objWalk.CurrentPath(objWalk.DatabaseName)
        Dim varShares As List(Of String) = MoveRows(strWorkFile, varTables(2), varTables(0), strSrc, strKey, strDatabase, rsSQLConnct)
        MoveRows(strWorkFile, varTables(3), varTables(1), strSrc, strKey, strDatabase, rsSQLConSec)
        For i As Integer = 0 To n - 1
            If Not varShares.Contains(varList(2 * i)) Then WriteErrorRow(strDatabase, strSrc, strKey, 0, varPaths(i), "Could not read the permissions of this share (its ACL, a Windows host call); the error log names the failure.")
        Next
        WriteStatus(strDatabase, strSrc, strKey)
    End Sub

    ''' <summary>
    ''' Moves the rows of the work table [tblResources-layout] of the Reports file (made on first
    ''' use with the layout's columns) to strTable with [Host Name] strSrc; with no strTable it only
    ''' empties the work table. The Resources tables hold the layout's columns but the security
    ''' tables' last four (Access Type, SID, Account Type, Member of). Returns the share names moved.
    ''' </summary>
    Private Function MoveRows(ByVal strWorkFile As String, ByVal strLayout As String, ByVal strTable As String, ByVal strSrc As String, ByVal strKey As String, ByVal strDatabase As String, ByVal objSQLRs As Object) As List(Of String)
        Dim varShares As New List(Of String), varRows As New List(Of Object()), varFields As New List(Of String)
        Dim objConn As Object = CreateObject("ADODB.Connection")
        Try
            objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strWorkFile)
            If strTable Is Nothing Then
                Try
                    objConn.Execute("Select * Into [tblResources-" & strLayout & "] From [" & strLayout & "] Where 1=2")
                Catch
                End Try
            Else
                Dim objRs As Object = objConn.Execute("Select * from [tblResources-" & strLayout & "]")
                For i As Integer = 0 To Math.Min(objRs.Fields.Count, 8) - 1
                    varFields.Add(objRs.Fields(i).Name)
                Next
                Do While Not objRs.EOF
                    Dim varRow(varFields.Count - 1) As Object
                    For i As Integer = 0 To varFields.Count - 1
                        varRow(i) = objRs.Fields(i).Value
                    Next
                    varRow(0) = strSrc
                    varShares.Add(varRow(1))
                    varRows.Add(varRow)
                    objRs.MoveNext()
                Loop
                objRs.Close()
            End If
            objConn.Execute("Delete from [tblResources-" & strLayout & "]")
        Catch ex As Exception
            WriteErrorRow(strDatabase, strSrc, strKey, Err.Number, strWorkFile, ex.Message)
        Finally
            If objConn.State <> 0 Then objConn.Close()
        End Try
        If strTable IsNot Nothing Then StoreRows(strDatabase, strTable, varFields.ToArray(), varRows, objSQLRs)
        Return varShares
    End Function

    ''' <summary>
    ''' "Enumeration-Shares": the host's shares into the Enumerator database's tblShares (ServerName
    ''' "\\HOST", [Share Path] "\\HOST\SHARE"). The user and group keys: the host's accounts through 002
    ''' ADObjectEnumeration (tblDCAllAccounts), moved to tblAllAccounts where the account picker reads
    ''' them. Either way the host's status row is written.
    ''' </summary>
    Public Sub EnumerateObjectsEx(ByVal strServerName As String, ByVal strKey As String, ByVal strDatabase As String, ByVal strUserName As String, ByVal strPassword As String)
        Dim strSrc As String = "\\" & strServerName.TrimStart("\"c)
        If strKey = "Enumeration-Shares" Then
            Dim varRows As New List(Of Object())
            For Each objShare As NTFSManagerDataCom.PermissionManager.ShareType In HostShares(strServerName.TrimStart("\"c), strSrc, strKey, strDatabase)
                If objShare.Type = NTFSManagerDataCom.NativeConstants.STYPE_DISKTREE Then varRows.Add(New Object() {"", strSrc, objShare.Name, strSrc & "\" & objShare.Name})
            Next
            StoreRows(strDatabase, "tblShares", New String() {"DomainName", "ServerName", "Share Name", "Share Path"}, varRows)
        Else
            Dim objEnum As New NTFSManagerDataCom.ADObjectEnumeration
            objEnum.IsInteractive = bstrInteractive
            objEnum.ErrorLogFileName = ErrorLogFileName
            objEnum.ConnectionMGRObject = NTFSManagerCommon.gobjConnectionMGR
            objEnum.EnumerateObjects(strServerName.TrimStart("\"c), "", strUserName, strPassword)
            If IsMDB Then
                Dim objConn As Object = CreateObject("ADODB.Connection")
                Try
                    objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDatabase)
                    Dim objCmd As Object = CreateObject("ADODB.Command")
                    objCmd.ActiveConnection = objConn
                    objCmd.CommandText = "Insert into tblAllAccounts Select DomainName, ServerName, [Account Name], [Account Type], [Account SID] from tblDCAllAccounts where ServerName=?"
                    objCmd.Execute(, New Object() {strSrc})
                    objCmd.CommandText = "Delete from tblDCAllAccounts where ServerName=?"
                    objCmd.Execute(, New Object() {strSrc})
                Catch ex As Exception
                    WriteErrorRow(strDatabase, strSrc, strKey, Err.Number, strServerName, ex.Message)
                Finally
                    objConn.Close()
                End Try
            End If
        End If
        WriteStatus(strDatabase, strSrc, strKey)
    End Sub

    ''' <summary>
    ''' The host's tblDisk rows (with [Domain Name] when strDomainName is given).
    ''' </summary>
    Private Sub StoreShares(ByVal strHostName As String, ByVal strDomainName As String, ByVal strSrc As String, ByVal strKey As String, ByVal strDatabase As String)
        Dim varRows As New List(Of Object())
        For Each objShare As NTFSManagerDataCom.PermissionManager.ShareType In HostShares(strHostName, strSrc, strKey, strDatabase)
            varRows.Add(New Object() {strDomainName, "\\" & strHostName, objShare.Name, ShareTypeName(objShare.Type), objShare.Remark, "Microsoft Windows Network", objShare.Path})
        Next
        Dim varFields As New List(Of String)(New String() {"Domain Name", "Host Name", "Share Name", "Share Type", "Comment", "Provider", "Path"})
        If strDomainName Is Nothing Then
            varFields.RemoveAt(0)
            varRows = varRows.ConvertAll(Function(r) r.Skip(1).ToArray())
        End If
        StoreRows(strDatabase, "tblDisk", varFields.ToArray(), varRows)
    End Sub

    ''' <summary>
    ''' The shares of a host (NetShareEnum, a Windows host call); when they cannot be read, none, and
    ''' a tblError row under strSrc and strKey.
    ''' </summary>
    Private Function HostShares(ByVal strHostName As String, ByVal strSrc As String, ByVal strKey As String, ByVal strDatabase As String) As NTFSManagerDataCom.PermissionManager.ShareType()
        Try
            Dim objShares As NTFSManagerDataCom.PermissionManager.ShareCollection = New NTFSManagerDataCom.PermissionManager().GetHostShares("\\" & strHostName)
            Return If(objShares.Shares, New NTFSManagerDataCom.PermissionManager.ShareType() {})
        Catch ex As Exception
            WriteErrorRow(strDatabase, strSrc, strKey, Err.Number, strHostName, "Could not read the shares of this computer (netapi32 NetShareEnum, a Windows host call): " & ex.Message)
            Return New NTFSManagerDataCom.PermissionManager.ShareType() {}
        End Try
    End Function

    Private Shared Function ShareTypeName(ByVal lType As Integer) As String
        Select Case lType And &HFFFF
            Case 0 : ShareTypeName = "Disk"
            Case 1 : ShareTypeName = "Print Queue"
            Case 2 : ShareTypeName = "Device"
            Case Else : ShareTypeName = "IPC"
        End Select
        If lType < 0 Then ShareTypeName = ShareTypeName & " (Admin)"
    End Function

    Private Sub WriteStatus(ByVal strDatabase As String, ByVal strSrc As String, ByVal strKey As String)
        StoreRows(strDatabase, "tblStatus", New String() {"Src", "ReportName", "ReportStatus", "ReportDate"}, New List(Of Object()) From {New Object() {strSrc, strKey, "D", Now.ToString("dd MMM, yyyy hh:mm:ss tt")}}, rsStatus)
    End Sub

    Private Sub WriteErrorRow(ByVal strDatabase As String, ByVal strSrc As String, ByVal strKey As String, ByVal lNumber As Integer, ByVal strItem As String, ByVal strMessage As String)
        WriteError(lNumber, strSrc & " : " & strMessage, strKey)
        StoreRows(strDatabase, "tblError", New String() {"Src", "ReportName", "ErrorNumber", "ErrorItemName", "ErrorMessage"}, New List(Of Object()) From {New Object() {strSrc, strKey, lNumber, strItem, strMessage}}, rsErrorInfo)
    End Sub

    ''' <summary>
    ''' Adds the rows to the table of the Jet database (IsMDB), or to the SQL recordset handed in
    ''' (objSQLRs, else rsSQLConnct).
    ''' </summary>
    Private Function StoreRows(ByVal strListDatabase As String, ByVal strTable As String, ByVal varFields() As String, ByVal varRows As List(Of Object()), Optional ByVal objSQLRs As Object = Nothing) As Integer
        Try
            NTFSManagerCommon.mGlob.AddRows(IsMDB, strListDatabase, strTable, varFields, varRows, If(objSQLRs, rsSQLConnct))
            Return varRows.Count
        Catch ex As Exception
            WriteError(Err.Number, ex.Message, "StoreRows")
            Return 0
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
