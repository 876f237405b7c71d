' Fills a Windows Forms TreeView with the computers stored for a domain and reads one report's
' stored status. Either the MDB back end or the SQL back end is used, depending on
' ADConnectionManager.BackEndDatabase. LoadServerNodes first checks whether the servers table
' already has rows for the domain. If it has none, a COM support object enumerates the domain into
' that store; the rows are then read back and turned into nodes grouped under DC and workstation
' category nodes. Each open and close in both routines branches on the same back-end setting, so
' MDB helpers and SQL helpers are never mixed on one object.
Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Module DomainTreeHelpers

    ''' <summary>
    ''' Reads and writes the public isReportCancelled field, so a value set through either the
    ''' property or the field is seen by both.
    ''' </summary>
    Public Property CollectionCancelled() As Boolean
        Get
            Return isReportCancelled
        End Get
        Set(ByVal Value As Boolean)
            isReportCancelled = Value
        End Set
    End Property
    Public isReportCancelled As Boolean

    ''' <summary>
    ''' With blnLoadSubNodes True and trvNode given, the domain is trvNode.Text and hosts are added
    ''' beneath trvNode. Otherwise strDomainName is used and trvObj's root nodes are cleared and
    ''' refilled. pcStatus serves both as the image key and as the tick state, since a node is
    ''' checked only when it equals "checked".
    ''' </summary>
    Private Function LoadServerNodes(ByRef trvObj As TreeView, ByRef trvNode As TreeNode, ByRef blnSetImg As Boolean, ByRef pcStatus As String, Optional ByRef strDomainName As String = "", Optional ByRef blnLoadSubNodes As Boolean = True) As Boolean
        Dim objARKInfo As Object = Nothing
        Dim mdbConct As Object = Nothing
        Dim mdbRst As Object = Nothing
        Dim var As String
        Dim sqlConct As Object = Nothing
        Dim rst As Object = Nothing
        Dim retStatus As Boolean
        Dim domain As String
        On Error GoTo Err_Handler
        Dim sSql As String = String.Empty
        sqlConct = Nothing
        rst = Nothing
        retStatus = False
        Dim booAddDc As Boolean = False
        Dim trvDCNode As TreeNode
        Dim trvWKNode As TreeNode
        ' Both conditions are needed, because the sub-node path reads trvNode.Text and trvNode's
        ' child nodes.
        If (blnLoadSubNodes = True And Not trvNode Is Nothing) Then
            domain = trvNode.Text
        Else
            domain = strDomainName
        End If

        ' Chooses the base query for the existence check below; the same table is reread later
        ' with its own query.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            sSql = NTFS_MDB_COMPUTER_QUERY
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            sSql = "Select * from [MainDBtblServers]"
        End If
        ' Set before any database work, so later errors that are logged through Err_Handler still
        ' return True; only failures before this point leave it False.
        retStatus = True
        ' Single quotes in the domain are doubled, so O'Neil becomes O''Neil in the filter. The
        ' second argument is the MDB file path or the SQL connection name built from the machine
        ' name. Enumeration runs only when no rows exist yet, so a domain that has already been
        ' loaded is not queried again.
        If HasData(sSql & " where [Domain Name]='" & Replace(domain, "'", "''") & "'", IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)) = False Then
            objARKInfo = CreateObject("NTFSManagerSupport.ARKInfo")
            objARKInfo.ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objARKInfo.IsMDB = True
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                objARKInfo.IsMDB = False
                ' The filter 1=2 matches no rows, so this opens an empty recordset carrying the
                ' table's columns for the COM object to write into. If it cannot be opened, the
                ' function returns at once with retStatus, skipping the cleanup block.
                If GetSQLRecordSet(sqlConct, rst, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [MainDBtblServers] where 1=2") = False Then Return retStatus
                objARKInfo.rsSQLConnct = rst
            End If
            ' The list-file path is passed on both back ends; the recordset assigned above is set
            ' only in SQL mode.
            objARKInfo.GetComputersInDomain(domain, mGlob.CurrentPath("NTFSManagerMain.lst", True), 0)
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' The scratch recordset and connection are closed before the read connection
                ' opens, so two SQL connections are not held at once.
                CloseRecordsetEx(rst)
                CloseDBConnectionEx(sqlConct)
            End If
            objARKInfo = Nothing
        End If
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            mdbConct = CreateObject("ADODB.Connection")
            mdbRst = CreateObject("ADODB.Recordset")
            OpenConnection(mdbConct, mGlob.CurrentPath("NTFSManagerMain.lst", True))
            ' Forward-only and read-only fit here, because the rows are walked once, top to
            ' bottom, with MoveNext.
            OpenRecordSet(mdbRst, "Select * from tblServers where [Domain Name]='" & Replace(domain, "'", "''") & "'", mdbConct, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If OpenDBConnectionEx(mdbConct, "NTFSSecurityManager-" & My.Computer.Name) = True Then
                OpenRecordsetEx(mdbConct, mdbRst, "Select * from [MainDBtblServers] where [Domain Name]='" & Replace(domain, "'", "''") & "'")
            End If
        End If
        If blnLoadSubNodes = True And Not trvNode Is Nothing Then
            If mdbRst.EOF = True Then
                ' This branch expects trvNode to already have a child at index 0; that child is
                ' relabelled and marked with error images instead of being removed.
                trvNode.FirstNode.Text = "No Servers/Workstations found"
                trvNode.ImageKey = "domainerror"
                trvNode.FirstNode.ImageKey = "computererror"
                trvNode.FirstNode.SelectedImageKey = "computererror"
            Else
                ' Removes the existing first child before the real host nodes are added.
                trvNode.Nodes(0).Remove()
                While mdbRst.EOF = False
                    var = mdbRst("Server Type").Value.ToString
                    ' Rows whose Server Type equals DC_KEY go under the DC category node; rows of
                    ' every other type go under the workstation category node.
                    If var = DC_KEY Then
                        If Not trvNode Is Nothing Then
                            ' The category node is created on the first matching row, keyed by
                            ' DC_KEY so that later rows find it through ContainsKey.
                            If trvNode.Nodes.ContainsKey(DC_KEY) = False Then
                                trvDCNode = trvNode.Nodes.Add(DC_KEY, DC_TEXT)
                                trvDCNode.Tag = DC_KEY
                            End If
                            ' A child key is "D", then the domain node text, a backslash and the
                            ' host name; domain CORP and host SRV1 give "DCORP\SRV1". The
                            ' ContainsKey check skips duplicate host rows and hosts that are
                            ' already shown.
                            If trvNode.Nodes(DC_KEY).Nodes.ContainsKey("D" & trvNode.Text & "\" & mdbRst("Host Name").Value) = False Then
                                Dim trvnode1 As TreeNode
                                trvnode1 = trvNode.Nodes(DC_KEY).Nodes.Add("D" & trvNode.Text & "\" & mdbRst("Host Name").Value, mdbRst("Host Name").Value, pcStatus, pcStatus)
                                trvnode1.Checked = (pcStatus = "checked")
                                trvnode1.Tag = "server"
                                ' blnSetImg changes only the selected-image key; the unselected
                                ' image stays pcStatus.
                                If blnSetImg = True Then trvnode1.SelectedImageKey = "greencomputersel"
                            End If
                        Else
                            Dim trvnode1 As TreeNode
                            trvnode1 = trvObj.Nodes.Add("D" & domain & "\" & mdbRst("Host Name").Value, mdbRst("Host Name").Value, pcStatus, pcStatus)
                            trvnode1.Tag = "server"
                        End If
                    Else
                        If Not trvNode Is Nothing Then
                            ' The workstation category node is created lazily, the same way as the
                            ' DC node.
                            If trvNode.Nodes.ContainsKey(WK_KEY) = False Then
                                trvWKNode = trvNode.Nodes.Add(WK_KEY, WK_TEXT)
                                trvWKNode.Tag = WK_KEY
                            End If
                            If trvNode.Nodes(WK_KEY).Nodes.ContainsKey("D" & trvNode.Text & "\" & mdbRst("Host Name").Value) = False Then
                                Dim trvnode1 As TreeNode
                                trvnode1 = trvNode.Nodes(WK_KEY).Nodes.Add("D" & trvNode.Text & "\" & mdbRst("Host Name").Value, mdbRst("Host Name").Value, pcStatus, pcStatus)
                                trvnode1.Checked = (pcStatus = "checked")
                                trvnode1.Tag = "server"
                                If blnSetImg = True Then trvnode1.SelectedImageKey = "greencomputersel"
                            End If
                        Else
                            Dim trvnode1 As TreeNode
                            trvnode1 = trvObj.Nodes.Add("D" & domain & "\" & mdbRst("Host Name").Value, mdbRst("Host Name").Value, pcStatus, pcStatus)
                            trvnode1.Tag = "server"
                        End If
                    End If
                    mdbRst.MoveNext()
                End While
            End If
        Else
            ' In this mode the whole tree is rebuilt, so stale roots from an earlier domain are
            ' dropped first.
            trvObj.Nodes.Clear()
            If mdbRst.EOF = True Then
                ' The placeholder root has an empty key and the domainerror image, so no host key
                ' can ever match it.
                trvObj.Nodes.Add("", "No Servers/Workstations found", "domainerror")
            Else
                While mdbRst.EOF = False
                    var = mdbRst("Server Type").Value.ToString
                    If var = DC_KEY Then
                        ' If trvNode is still supplied while blnLoadSubNodes is False, rows are
                        ' grouped under trvNode exactly as above, after trvObj has been cleared.
                        If Not trvNode Is Nothing Then
                            If trvNode.Nodes.ContainsKey(DC_KEY) = False Then
                                trvDCNode = trvNode.Nodes.Add(DC_KEY, DC_TEXT)
                                trvDCNode.Tag = DC_KEY
                            End If
                            If trvNode.Nodes(DC_KEY).Nodes.ContainsKey("D" & trvNode.Text & "\" & mdbRst("Host Name").Value) = False Then
                                Dim trvnode1 As TreeNode
                                trvnode1 = trvNode.Nodes(DC_KEY).Nodes.Add("D" & trvNode.Text & "\" & mdbRst("Host Name").Value, mdbRst("Host Name").Value, pcStatus, pcStatus)
                                trvnode1.Tag = "server"
                                trvnode1.Checked = (pcStatus = "checked")
                                If blnSetImg = True Then trvnode1.SelectedImageKey = "greencomputersel"
                            End If
                        Else
                            ' Root host nodes get the same key format and the "server" tag, but
                            ' their Checked state is not set.
                            trvObj.Nodes.Add("D" & domain & "\" & mdbRst("Host Name").Value, mdbRst("Host Name").Value, pcStatus, pcStatus).Tag = "server"
                        End If
                    Else
                        If Not trvNode Is Nothing Then
                            If trvNode.Nodes.ContainsKey(WK_KEY) = False Then
                                trvWKNode = trvNode.Nodes.Add(WK_KEY, WK_TEXT)
                                trvWKNode.Tag = WK_KEY
                            End If
                            If trvNode.Nodes(WK_KEY).Nodes.ContainsKey("D" & trvNode.Text & "\" & mdbRst("Host Name").Value) = False Then
                                Dim trvnode1 As TreeNode
                                trvnode1 = trvNode.Nodes(WK_KEY).Nodes.Add("D" & trvNode.Text & "\" & mdbRst("Host Name").Value, mdbRst("Host Name").Value, pcStatus, pcStatus)
                                trvnode1.Tag = "server"
                                trvnode1.Checked = (pcStatus = "checked")
                                If blnSetImg = True Then trvnode1.SelectedImageKey = "greencomputersel"
                            End If
                        Else
                            trvObj.Nodes.Add("D" & domain & "\" & mdbRst("Host Name").Value, mdbRst("Host Name").Value, pcStatus, pcStatus).Tag = "server"
                        End If
                    End If
                    mdbRst.MoveNext()
                End While
            End If
        End If
        GoTo CloseAllObjects
' Logs the error and resumes at CloseAllObjects, so a failure anywhere after the early return
' above still releases the recordset and connection.
Err_Handler:
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomainex")
        Resume CloseAllObjects
CloseAllObjects:
        ' The SQL branch also closes rst and sqlConct, which were opened only during enumeration.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(mdbRst, True) ' Close the Recordset
            CloseConnection(mdbConct) ' Close the Connection
        Else
            CloseRecordsetEx(mdbRst)
            CloseDBConnectionEx(mdbConct)
            CloseRecordsetEx(rst)
            CloseDBConnectionEx(sqlConct)
        End If
        Return retStatus
    End Function
    ''' <summary>
    ''' Outputs empty strings when no row matches, when opening fails or when an exception occurs.
    ''' strReportDBName is a file path in MDB mode and a connection name in SQL mode. strResName
    ''' prefixes the table name only in SQL mode, so "Res" reads [RestblStatus].
    ''' </summary>
    Public Sub GetBuiltinReportStatus(ByRef strFolderPath As String, ByRef strReportID As String, ByRef strReportDBName As String, ByRef strStatus As String, ByVal strResName As String, ByRef ReportDate As String)
        Dim conn As Object = Nothing
        Dim rst As Object = Nothing
        Dim strSQL As String
        Try
            strStatus = String.Empty
            ReportDate = String.Empty
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' The filter matches both ReportName and Folder Path; Quotes is used to build the
                ' literal values.
                strSQL = "Select [ReportStatus],[ReportDate] from tblStatus where [ReportName]=" & Quotes(strReportID) & " and [Folder Path]=" & Quotes(strFolderPath)
                conn = CreateObject("ADODB.Connection")
                rst = CreateObject("ADODB.Recordset")
                If OpenConnection(conn, strReportDBName) = True Then
                    If OpenRecordSet(rst, strSQL, conn, CursorType.adOpenForwardOnly, LockType.adLockBatchOptimistic) = True Then
                        ' Only the first matching row is read, and both outputs are set together
                        ' on that same line.
                        If Not rst.Eof Then strStatus = rst("ReportStatus").Value : ReportDate = rst("ReportDate").Value
                    End If
                    CloseRecordset(rst, True)
                End If
                CloseConnection(conn)
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strSQL = "Select [ReportStatus],[ReportDate] from [" & strResName & "tblStatus] where [ReportName]=" & Quotes(strReportID) & " and [Folder Path]=" & Quotes(strFolderPath)
                If OpenDBConnectionEx(conn, strReportDBName) = True Then
                    If OpenRecordsetEx(conn, rst, strSQL) = True Then
                        If Not rst.Eof Then strStatus = rst("ReportStatus").Value : ReportDate = rst("ReportDate").Value
                    End If
                    CloseRecordsetEx(rst)
                End If
                CloseDBConnectionEx(conn)
            End If
        Catch ex As Exception
            ' Err.Number and Err.Description are filled from the caught exception, which is how
            ' the legacy logger receives it.
            mGlob.WriteToLog(Err.Number, Err.Description, "modglob", "GetBuiltinReportStatus")
        Finally
            ' conn and rst are not set to Nothing after the earlier closes, so these calls run on
            ' the normal path as well as after an exception.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                If Not conn Is Nothing Then CloseConnection(conn)
                If Not rst Is Nothing Then CloseRecordset(rst, True)
            Else
                If Not conn Is Nothing Then CloseDBConnectionEx(conn)
                If Not rst Is Nothing Then CloseRecordsetEx(rst)
            End If
        End Try
    End Sub

End Module
End Namespace
