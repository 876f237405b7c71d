' Fills a Windows Forms tree with the computers of one domain, read from a servers table in either
' an Access file or a SQL database. It also builds a record of server, domain and credentials for
' a computer. PopulateDomainServers first checks whether the table has rows for the domain. If it
' has none, it calls GetComputersInDomain on an NTFSManagerSupport.ARKInfo object. It then reads
' the rows and adds one node per host. ADConnectionManager.BackEndDatabase chooses the table name,
' the connection calls and the cleanup path throughout.
Imports NTFSManagerCommon

Namespace ShareSelection
Partial Class ComputerTreeForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True on every path, including when a runtime error is logged. When boolexpand is
    ''' True and nodDomain is set, nodDomain must already have at least one child. That first child
    ''' is reused for the error text or removed before the hosts are added.
    ''' </summary>
    Private Function PopulateDomainServers(ByRef TreeCtl As TreeView, ByRef nodDomain As TreeNode, ByRef bGreen As Boolean, ByRef checkState As String, Optional ByRef strDomainName As String = "", Optional ByRef boolexpand As Boolean = True) As Boolean
        On Error GoTo errhandler
        Dim cnDomainComputers As Object = Nothing
        Dim rsDomainComputers As Object = Nothing
        Dim strComputer As String
        Dim strComputerType As String
        Dim nodComputers As TreeNode
        Dim nodSubComputers As TreeNode
        Dim strDomain As String

        ' Expanding an existing node takes the domain from the node's text. Otherwise the caller's
        ' strDomainName is used, which defaults to empty.
        If boolexpand And (Not nodDomain Is Nothing) Then
            strDomain = nodDomain.Text
        Else
            strDomain = strDomainName
        End If

        Dim strQuery As String = String.Empty
        Dim cnSQLConnct As Object = Nothing
        Dim rsSQLConnct As Object = Nothing
        Dim bViewAll As Boolean = False
        Dim bServerFound As Boolean = False

        ' If BackEndDatabase is neither MDB nor SQL, strQuery stays empty, and no recordset is
        ' opened below.
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            strQuery = "Select * from [tblServers]"
        ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
            strQuery = "Select * from [MainDBtblServers]"
        End If
        PopulateDomainServers = True

        ' Quotes in the domain are doubled so the SQL literal stays intact: a domain named O'Brien
        ' becomes 'O''Brien'. The second argument is the Access file path for MDB, or a connection
        ' name built from the machine name for SQL.
        If mGlob.HasData(strQuery & " where [Domain Name]='" & Replace(strDomain, "'", "''") & "'", IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)) = False Then
            ' This block runs only when the table has no rows for this domain yet.
            Dim objARKInfo As Object = CreateObject("NTFSManagerSupport.ARKInfo")
            objARKInfo.ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                objARKInfo.IsMDB = True
            ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                objARKInfo.IsMDB = False
                ' The where clause 1=2 matches no rows, so only an empty recordset with the
                ' table's columns is opened and handed to the ARKInfo object. If this fails, the
                ' function exits still returning True.
                If mGlob.GetSQLRecordSet(cnSQLConnct, rsSQLConnct, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [MainDBtblServers] where 1=2") = False Then
                    Exit Function
                End If
                objARKInfo.rsSQLConnct = rsSQLConnct
            End If
            ' The Access file path is passed here even when the back end is SQL.
            objARKInfo.GetComputersInDomain(strDomain, mGlob.CurrentPath("NTFSManagerMain.lst", True), 0)
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                mGlob.CloseRecordsetEx(rsSQLConnct)
                mGlob.CloseDBConnectionEx(cnSQLConnct)
            End If
            objARKInfo = Nothing
        End If

        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            cnDomainComputers = CreateObject("ADODB.Connection")
            rsDomainComputers = CreateObject("ADODB.Recordset")
            mGlob.OpenConnection(cnDomainComputers, mGlob.CurrentPath("NTFSManagerMain.lst", True))
            ' A forward-only, read-only cursor is enough because the rows are read once, top to
            ' bottom, with MoveNext.
            mGlob.OpenRecordSet(rsDomainComputers, "Select * from tblServers where [Domain Name]='" & Replace(strDomain, "'", "''") & "'", cnDomainComputers, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
        ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
            If mGlob.OpenDBConnectionEx(cnDomainComputers, "NTFSSecurityManager-" & My.Computer.Name) Then
                mGlob.OpenRecordsetEx(cnDomainComputers, rsDomainComputers, "Select * from [MainDBtblServers] where [Domain Name]='" & Replace(strDomain, "'", "''") & "'")
            End If
        End If
        ' This is the same condition that chose strDomain above, so the expand branch always has a
        ' node whose text is the domain.
        If boolexpand And (Not nodDomain Is Nothing) Then
            If rsDomainComputers.EOF Then
                ' With no rows, the placeholder child stays in place and is restyled as an error
                ' under an error-marked domain node.
                nodDomain.FirstNode.Text = "No Servers/Workstations found"
                nodDomain.ImageKey = "domainerror"
                nodDomain.FirstNode.ImageKey = "computererror"
                nodDomain.FirstNode.SelectedImageKey = "computererror"
            Else
                ' The placeholder child is removed before any real host node is added.
                nodDomain.Nodes.Item(0).Remove()
                Do While Not rsDomainComputers.EOF
                    strComputerType = rsDomainComputers("Server Type").value.ToString()
                    ' Only the exact value "DC" goes under Domain Controllers. Any other Server
                    ' Type, including an empty one, goes under Servers/Workstations.
                    If strComputerType = "DC" Then
                        If nodDomain Is Nothing = False Then
                            ' The group node is created the first time it is needed. Its key "DC"
                            ' lets ContainsKey and Nodes("DC") find it again on later rows and
                            ' later calls.
                            If nodDomain.Nodes.ContainsKey("DC") = False Then
                                nodSubComputers = nodDomain.Nodes.Add("DC", "Domain Controllers")
                                nodSubComputers.Tag = "DC"
                            End If
                            ' Node keys are "D", the domain text, a backslash and the host name.
                            ' For example, domain CORP and host SRV1 give "DCORP\SRV1". Checking
                            ' the key stops the same host being added twice when a domain is
                            ' expanded again.
                            If nodDomain.Nodes("DC").Nodes.ContainsKey("D" & nodDomain.Text & "\" & rsDomainComputers("Host Name").value) = False Then
                                ' checkState serves as both the image key and the selected image
                                ' key.
                                nodComputers = nodDomain.Nodes("DC").Nodes.Add("D" & nodDomain.Text & "\" & rsDomainComputers("Host Name").value, rsDomainComputers("Host Name").value, checkState, checkState)
                                ' Only the exact string "checked" ticks the node. Any other state
                                ' leaves it unchecked.
                                nodComputers.Checked = (checkState = "checked")
                                nodComputers.Tag = "server"
                                ' bGreen overrides only the selected image. The normal image stays
                                ' as checkState.
                                If bGreen Then
                                    nodComputers.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            ' With no domain node, hosts go straight to the root of TreeCtl, keyed
                            ' the same way from strDomain.
                            TreeCtl.Nodes.Add("D" & strDomain & "\" & rsDomainComputers("Host Name").value, rsDomainComputers("Host Name").value, checkState, checkState).Tag = "server"
                        End If
                    Else
                        If nodDomain Is Nothing = False Then
                            If nodDomain.Nodes.ContainsKey("WKC") = False Then
                                nodSubComputers = nodDomain.Nodes.Add("WKC", "Servers/Workstations")
                                nodSubComputers.Tag = "WKC"
                            End If
                            If nodDomain.Nodes("WKC").Nodes.ContainsKey("D" & nodDomain.Text & "\" & rsDomainComputers("Host Name").value) = False Then
                                nodComputers = nodDomain.Nodes("WKC").Nodes.Add("D" & nodDomain.Text & "\" & rsDomainComputers("Host Name").value, rsDomainComputers("Host Name").value, checkState, checkState)
                                nodComputers.Checked = (checkState = "checked")
                                nodComputers.Tag = "server"
                                If bGreen Then
                                    nodComputers.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            TreeCtl.Nodes.Add("D" & strDomain & "\" & rsDomainComputers("Host Name").value, rsDomainComputers("Host Name").value, checkState, checkState).Tag = "server"
                        End If
                    End If
                    rsDomainComputers.MoveNext()
                Loop
            End If
        Else
            ' In this mode the whole tree is cleared and rebuilt from the rows.
            TreeCtl.Nodes.Clear()
            If rsDomainComputers.EOF Then
                ' With no rows, a single root node carries the message, using an empty key and the
                ' domainerror image.
                TreeCtl.Nodes.Add("", "No Servers/Workstations found", "domainerror")
            Else
                Do While Not rsDomainComputers.EOF
                    strComputerType = rsDomainComputers("Server Type").value.ToString()
                    ' Same grouping and key rules as the expand branch above. Nodes go under
                    ' nodDomain when it is set, and to the root of TreeCtl otherwise.
                    If strComputerType = "DC" Then
                        If nodDomain Is Nothing = False Then
                            If nodDomain.Nodes.ContainsKey("DC") = False Then
                                nodSubComputers = nodDomain.Nodes.Add("DC", "Domain Controllers")
                                nodSubComputers.Tag = "DC"
                            End If
                            If nodDomain.Nodes("DC").Nodes.ContainsKey("D" & nodDomain.Text & "\" & rsDomainComputers("Host Name").value) = False Then
                                nodComputers = nodDomain.Nodes("DC").Nodes.Add("D" & nodDomain.Text & "\" & rsDomainComputers("Host Name").value, rsDomainComputers("Host Name").value, checkState, checkState)
                                nodComputers.Tag = "server"
                                nodComputers.Checked = (checkState = "checked")
                                If bGreen Then
                                    nodComputers.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            TreeCtl.Nodes.Add("D" & strDomain & "\" & rsDomainComputers("Host Name").value, rsDomainComputers("Host Name").value, checkState, checkState).Tag = "server"
                        End If
                    Else
                        If nodDomain Is Nothing = False Then
                            If nodDomain.Nodes.ContainsKey("WKC") = False Then
                                nodSubComputers = nodDomain.Nodes.Add("WKC", "Servers/Workstations")
                                nodSubComputers.Tag = "WKC"
                            End If
                            If nodDomain.Nodes("WKC").Nodes.ContainsKey("D" & nodDomain.Text & "\" & rsDomainComputers("Host Name").value) = False Then
                                nodComputers = nodDomain.Nodes("WKC").Nodes.Add("D" & nodDomain.Text & "\" & rsDomainComputers("Host Name").value, rsDomainComputers("Host Name").value, checkState, checkState)
                                nodComputers.Tag = "server"
                                nodComputers.Checked = (checkState = "checked")
                                If bGreen Then
                                    nodComputers.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            TreeCtl.Nodes.Add("D" & strDomain & "\" & rsDomainComputers("Host Name").value, rsDomainComputers("Host Name").value, checkState, checkState).Tag = "server"
                        End If
                    End If
                    rsDomainComputers.MoveNext()
                Loop
            End If
        End If
' Both the normal path and the error handler arrive here, so the connections opened above are
' closed for the active back end.
CleanUp:
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            mGlob.CloseRecordset(rsDomainComputers, True)
            mGlob.CloseConnection(cnDomainComputers)
        Else
            mGlob.CloseRecordsetEx(rsDomainComputers)
            mGlob.CloseDBConnectionEx(cnDomainComputers)
            ' Closes the schema-only recordset and connection opened for the ARKInfo object. If
            ' that block did not run, the variables are still Nothing.
            mGlob.CloseRecordsetEx(rsSQLConnct)
            mGlob.CloseDBConnectionEx(cnSQLConnct)
        End If
        Exit Function
errhandler:
        ' Logs the error number and description, then jumps to CleanUp. The function still returns
        ' True.
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomainex")
        Resume CleanUp
    End Function


    ''' <summary>
    ''' Returns a new DomainUserNameandPasswordInfo holding ServerName and strDomainName. UserName,
    ''' IsLocal and Password are passed to the ADConnectionManager lookups. The Handle parameter is
    ''' not read.
    ''' </summary>
    Public Function GetComputerDomainNameUserNamePasswordList(ByVal ServerName As String, ByVal Handle As Integer, ByVal strDomainName As String) As DomainUserNameandPasswordInfo
        Dim strUserName As String = String.Empty
        Dim strPassword As String = String.Empty
        Dim DomainUserNameandPasswordInfostruct As New DomainUserNameandPasswordInfo
        Try
            DomainUserNameandPasswordInfostruct.ServerName = ServerName
            DomainUserNameandPasswordInfostruct.DomainName = strDomainName
            ' The lookup is keyed by domain name, and the struct's UserName and IsLocal fields are
            ' passed as arguments.
            NTFSManagerCommon.ADConnectionManager.FindUserNameFromConnectionTable(DomainUserNameandPasswordInfostruct.DomainName, DomainUserNameandPasswordInfostruct.UserName, DomainUserNameandPasswordInfostruct.IsLocal)
            ' strUserName is passed still empty, along with the struct's UserName and Password
            ' fields.
            NTFSManagerCommon.ADConnectionManager.FindCredentailsOfConnectionManager(strUserName, DomainUserNameandPasswordInfostruct.UserName, DomainUserNameandPasswordInfostruct.Password)
        Catch ex As Exception
            ' Exceptions are logged, not rethrown. The caller still receives the struct with at
            ' least ServerName and DomainName set.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "GetComputerDomainNameUserNamePasswordList")
        End Try
        Return DomainUserNameandPasswordInfostruct

    End Function


End Class
End Namespace
