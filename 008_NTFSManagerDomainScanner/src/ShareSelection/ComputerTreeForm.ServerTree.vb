' Fills a TreeView with the servers and workstations recorded for one domain, and scans the domain
' first when the database holds no rows for it. The backend setting picks both the table name and
' whether an Access file or a SQL connection is used, and that same choice drives the scan, the
' read and the cleanup. Rows are grouped by their Server Type under the domain node, or placed
' flat at the tree's root when no domain node is used. Errors are logged and turn the result into
' False after the open handles are closed.
Imports System.Security.Principal
Imports Pelvera.Windows.Application
Imports System.DirectoryServices
Imports NTFSManagerCommon
Imports Pelvera.NTFSManager.Analyser
Imports Microsoft.VisualBasic.Compatibility.VB6

Namespace ShareSelection
Partial Friend Class ComputerTreeForm
    Inherits Form

    ''' <summary>
    ''' Returns True when the tree was filled, including when no computers are found. When a domain
    ''' node is used, it must already hold at least one child, because that first child is either
    ''' relabelled or removed.
    ''' </summary>
    Private Function PopulateServerTree(ByRef tree As TreeView, ByRef domainNode As TreeNode, ByRef highlightSelection As Boolean, ByRef imageKey As String, Optional ByRef defaultDomainName As String = "", Optional ByRef useDomainNode As Boolean = True) As Boolean
        On Error GoTo ErrorHandler
        Dim res As Object
        Dim conn As Object = Nothing
        Dim Child As TreeNode
        Dim ChildDC As TreeNode
        Dim rs As Object = Nothing

        Dim ServerType As String

        Dim domainName As String
        ' useDomainNode takes effect only with a non-null node; otherwise defaultDomainName names
        ' the domain, and it defaults to an empty string.
        If useDomainNode And domainNode IsNot Nothing Then
            domainName = domainNode.Text
        Else
            domainName = defaultDomainName
        End If
        Dim strconn As String = String.Empty
        Dim AdoSqlConn As Object = Nothing
        Dim rsSQLConnct As Object = Nothing
        ' Only the MDB and SQL options set a query; for any other backend, strconn stays empty.
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            strconn = "Select * from [tblServers]"
        Else
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                strconn = "Select * from [MainDBtblServers]"
            End If
        End If
        ' The result is set to True before any work and is set back to False when the scan
        ' recordset cannot be opened or an error occurs.
        PopulateServerTree = True
        ' The domain name goes into the SQL text with each single quote doubled, so Dept'A becomes
        ' Dept''A and stays inside the literal. The second argument is either the Access file path
        ' or the SQL connection name, matching the target opened below, and IIf evaluates both
        ' before choosing. A scan runs only when no rows exist for the domain, so an existing list
        ' is reused rather than refreshed.
        If Not mGlob.HasData(strconn & " where [Domain Name]='" & Replace(domainName, "'", "''") & "'", IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)) Then
            ' The scan is done by a late-bound COM object created from its ProgID, and it is given
            ' the error log file on the next line.
            res = CreateObject("NTFSManagerSupport.ARKInfo")
            res.ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                res.IsMDB = True
            ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                res.IsMDB = False
                ' The condition 1=2 matches no rows, so this yields an empty recordset that
                ' carries the servers table's columns. That recordset is handed to the scanner
                ' through rsSQLConnct.
                If Not mGlob.GetSQLRecordSet(AdoSqlConn, rsSQLConnct, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [MainDBtblServers] where 1=2") Then
                    ' If the SQL recordset cannot be opened, the function returns False here: no
                    ' scan, no tree change, and CleanUp is skipped.
                    PopulateServerTree = False
                    Exit Function
                End If

                res.rsSQLConnct = rsSQLConnct
            End If
            ' The scan receives the domain name and the Access file path whatever the backend is.
            res.GetComputersInDomain(domainName, mGlob.CurrentPath("NTFSManagerMain.lst", True), 0)
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                ' The scan's SQL handles are released before the read connection below is opened.
                ' CleanUp also closes them, which covers an error raised during the scan.
                mGlob.CloseRecordsetEx(rsSQLConnct)
                mGlob.CloseDBConnectionEx(AdoSqlConn)
            End If
            res = Nothing
        End If
        ' A second query, forward-only and read-only for Access, fetches the domain's rows after
        ' any scan. If the SQL connection fails, rs stays Nothing.
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            conn = CreateObject("ADODB.Connection")
            rs = CreateObject("ADODB.Recordset")
            mGlob.OpenConnection(conn, mGlob.CurrentPath("NTFSManagerMain.lst", True))
            mGlob.OpenRecordSet(rs, "Select * from tblServers where [Domain Name]='" & Replace(domainName, "'", "''") & "'", conn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
        ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
            If mGlob.OpenDBConnectionEx(conn, "NTFSSecurityManager-" & My.Computer.Name) Then
                mGlob.OpenRecordsetEx(conn, rs, "Select * from [MainDBtblServers] where [Domain Name]='" & Replace(domainName, "'", "''") & "'")
            End If
        End If
        ' If no recordset was opened, reading rs.EOF raises an error, and the handler turns that
        ' error into a False result.
        If useDomainNode And domainNode IsNot Nothing Then
            ' With no rows, the existing first child is kept as a message node, and both it and
            ' the domain node switch to error images.
            If rs.EOF Then
                domainNode.FirstNode.Text = "No Servers/Workstations found"
                domainNode.ImageKey = "domainerror"
                domainNode.FirstNode.ImageKey = "computererror"
                domainNode.FirstNode.SelectedImageKey = "computererror"

            Else
                ' The existing first child is removed before the group nodes are added in its
                ' place.
                domainNode.Nodes(0).Remove()
                While Not rs.EOF
                    ServerType = rs("Server Type").Value.ToString
                    ' Only the exact value DC selects the Domain Controllers group; every other
                    ' type goes to Servers/Workstations.
                    If ServerType = "DC" Then
                        If domainNode IsNot Nothing Then
                            ' Group nodes use the fixed keys DC and WKC, so each is created once
                            ' per domain node and reused for later rows and later calls.
                            If Not domainNode.Nodes.ContainsKey("DC") Then
                                ChildDC = domainNode.Nodes.Add("DC", "Domain Controllers")
                                ChildDC.Tag = "DC"
                            End If
                            ' Keys join D, the domain node text and the host name, so host FS01 in
                            ' domain CORP gets the key DCORP\FS01. This check skips any host
                            ' already present in the group.
                            If Not domainNode.Nodes("DC").Nodes.ContainsKey("D" & domainNode.Text & "\" & rs("Host Name").Value) Then
                                Child = domainNode.Nodes("DC").Nodes.Add("D" & domainNode.Text & "\" & rs("Host Name").Value, rs("Host Name").Value, imageKey, imageKey)
                                ' Checked is true exactly when imageKey is the string checked.
                                Child.Checked = imageKey = "checked"
                                Child.Tag = "server"
                                ' The placeholder child gives the server node an expand glyph
                                ' before any shares are known. Its #SHARE# key, tag and image mark
                                ' it as the share placeholder.
                                If Not Child.Nodes.ContainsKey("#SHARE#") Then
                                    Child.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                    Child.Nodes("#SHARE#").ImageKey = "#SHARE#"
                                End If
                                ' The highlight changes only the image shown while the node is
                                ' selected.
                                If highlightSelection Then
                                    Child.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            tree.Nodes.Add("D" & domainName & "\" & rs("Host Name").Value, rs("Host Name").Value, imageKey, imageKey).Tag = "server"
                        End If
                    Else
                        If domainNode IsNot Nothing Then
                            If Not domainNode.Nodes.ContainsKey("WKC") Then
                                ChildDC = domainNode.Nodes.Add("WKC", "Servers/Workstations")
                                ChildDC.Tag = "WKC"
                            End If
                            If Not domainNode.Nodes("WKC").Nodes.ContainsKey("D" & domainNode.Text & "\" & rs("Host Name").Value) Then
                                Child = domainNode.Nodes("WKC").Nodes.Add("D" & domainNode.Text & "\" & rs("Host Name").Value, rs("Host Name").Value, imageKey, imageKey)
                                Child.Checked = imageKey = "checked"
                                Child.Tag = "server"
                                If Not Child.Nodes.ContainsKey("#SHARE#") Then
                                    Child.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                    Child.Nodes("#SHARE#").ImageKey = "#SHARE#"
                                End If
                                If highlightSelection Then
                                    Child.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            tree.Nodes.Add("D" & domainName & "\" & rs("Host Name").Value, rs("Host Name").Value, imageKey, imageKey).Tag = "server"
                        End If
                    End If
                    rs.MoveNext()
                End While
            End If
        Else
            ' Without a domain node in use, the whole root collection is cleared first, so a
            ' repeated call replaces the list instead of appending to it.
            tree.Nodes.Clear()
            If rs.EOF Then
                ' The message node has an empty key and uses domainerror as its image.
                tree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
            Else
                While Not rs.EOF
                    ServerType = rs("Server Type").Value.ToString
                    ' This grouping matches the branch above and applies when a domain node was
                    ' passed with useDomainNode set to False.
                    If ServerType = "DC" Then
                        If domainNode IsNot Nothing Then
                            If Not domainNode.Nodes.ContainsKey("DC") Then
                                ChildDC = domainNode.Nodes.Add("DC", "Domain Controllers")
                                ChildDC.Tag = "DC"
                            End If
                            If Not domainNode.Nodes("DC").Nodes.ContainsKey("D" & domainNode.Text & "\" & rs("Host Name").Value) Then
                                Child = domainNode.Nodes("DC").Nodes.Add("D" & domainNode.Text & "\" & rs("Host Name").Value, rs("Host Name").Value, imageKey, imageKey)
                                Child.Tag = "server"
                                Child.Checked = imageKey = "checked"
                                If Not Child.Nodes.ContainsKey("#SHARE#") Then
                                    Child.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                    Child.Nodes("#SHARE#").ImageKey = "#SHARE#"
                                End If
                                If highlightSelection Then
                                    Child.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            ' With no domain node, each row becomes a root node keyed with
                            ' domainName in the same D-domain\host form. These nodes get no share
                            ' placeholder, checkbox state or duplicate check.
                            tree.Nodes.Add("D" & domainName & "\" & rs("Host Name").Value, rs("Host Name").Value, imageKey, imageKey).Tag = "server"
                        End If
                    Else
                        If domainNode IsNot Nothing Then
                            If Not domainNode.Nodes.ContainsKey("WKC") Then
                                ChildDC = domainNode.Nodes.Add("WKC", "Servers/Workstations")
                                ChildDC.Tag = "WKC"
                            End If
                            If Not domainNode.Nodes("WKC").Nodes.ContainsKey("D" & domainNode.Text & "\" & rs("Host Name").Value) Then
                                Child = domainNode.Nodes("WKC").Nodes.Add("D" & domainNode.Text & "\" & rs("Host Name").Value, rs("Host Name").Value, imageKey, imageKey)
                                Child.Tag = "server"
                                Child.Checked = imageKey = "checked"
                                If Not Child.Nodes.ContainsKey("#SHARE#") Then
                                    Child.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                    Child.Nodes("#SHARE#").ImageKey = "#SHARE#"
                                End If
                                If highlightSelection Then
                                    Child.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            tree.Nodes.Add("D" & domainName & "\" & rs("Host Name").Value, rs("Host Name").Value, imageKey, imageKey).Tag = "server"
                        End If
                    End If
                    rs.MoveNext()
                End While
            End If
        End If
' CleanUp is reached both after a normal fill and through Resume from the handler. It closes the
' handles for whichever backend is configured, including the scan handles on SQL.
CleanUp:
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            mGlob.CloseRecordset(rs, True)
            mGlob.CloseConnection(conn)
        Else
            mGlob.CloseRecordsetEx(rs)
            mGlob.CloseDBConnectionEx(conn)
            mGlob.CloseRecordsetEx(rsSQLConnct)
            mGlob.CloseDBConnectionEx(AdoSqlConn)
        End If
        Exit Function
ErrorHandler:
        ' The log entry records the current error number and description.
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomainexForShares")
        PopulateServerTree = False
        ' Resume CleanUp clears the error state and continues at cleanup, so the False result is
        ' returned only after the handles are closed.
        Resume CleanUp
    End Function

End Class
End Namespace
