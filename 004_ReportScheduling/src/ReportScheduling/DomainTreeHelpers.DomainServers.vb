' Fills a Windows Forms tree with the computers of one domain, read from a server list kept either
' in an MDB file or in a SQL database, depending on ADConnectionManager.BackEndDatabase. If the
' list has no rows for the domain, an ARKInfo COM object is first asked to collect the domain's
' computers into that store. The rows are then read back. When expanding a domain node, they are
' grouped under domain-controller and workstation category nodes, and each computer gets a
' share-search placeholder child. Otherwise the whole tree is cleared and refilled. Any error is
' logged, and the same cleanup block closes every connection and recordset.
Imports NTFSManagerCommon

Namespace ReportScheduling

    Partial Friend Module DomainTreeHelpers

        ''' <summary>
        ''' The function result is set to True before any lookup starts, so every exit after that
        ''' point returns True, including exits after logged errors. Only an error raised before
        ''' that point leaves the default False.
        ''' </summary>
        Private Function PopulateDomainServers(ByRef trDefPermissions As System.Windows.Forms.TreeView, ByRef nodDomain As System.Windows.Forms.TreeNode, ByRef blnDomainExpanding As Boolean, ByRef strImageKey As String, Optional ByRef strDomainVerified As String = "", Optional ByRef blnGetComp As Boolean = True) As Boolean
            On Error GoTo ErrHandler
            Dim strDomain As String
            Dim objARKInfo As Object
            Dim objConn As Object = Nothing
            Dim objRs As Object = Nothing
            Dim strADList As String
            Dim objConnC As Object = Nothing
            Dim objRsC As Object = Nothing
            Dim blnReturn As Boolean = False
            Dim blnAddComputerToDomain As Boolean = False
            Dim strComputerName As String
            Dim nodServer As System.Windows.Forms.TreeNode
            Dim nodCat As System.Windows.Forms.TreeNode
            ' The domain name comes from the node text only when computers are being fetched for
            ' an existing node. In every other case the caller-verified name is used.
            If blnGetComp And Not nodDomain Is Nothing Then
                strDomain = nodDomain.Text
            Else
                strDomain = strDomainVerified
            End If
            strADList = String.Empty
            ' Only the base SELECT is chosen here. The domain filter is appended separately for
            ' the existence check below.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                strADList = NTFS_MDB_COMPUTER_QUERY
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strADList = "Select * from [MainDBtblServers]"
            End If
            PopulateDomainServers = True
            ' Single quotes in the domain name are doubled so the SQL string literal stays intact;
            ' for example A'B becomes 'A''B'. The second argument is the MDB file path for MDB, or
            ' for SQL a connection name built from the local machine name.
            If Not HasData(strADList & " where [Domain Name]='" & Replace(strDomain, "'", "''") & "'", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)) Then
                ' Discovery runs only when the stored list has no rows for this domain. Domains
                ' that are already stored are read without contacting the network again.
                objARKInfo = CreateObject("NTFSManagerSupport.ARKInfo")
                objARKInfo.ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objARKInfo.IsMDB = True
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    objARKInfo.IsMDB = False
                    ' The condition 1=2 returns no rows but yields a recordset with the table's
                    ' columns, which is handed to ARKInfo. If it cannot be opened, the function
                    ' leaves at once without discovery.
                    If Not GetSQLRecordSet(objConnC, objRsC, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [MainDBtblServers] where 1=2") Then
                        Exit Function
                    End If
                    objARKInfo.rsSQLConnct = objRsC
                End If
                ' The MDB path is passed in both backend modes.
                objARKInfo.GetComputersInDomain(strDomain, CurrentPath("NTFSManagerMain.lst", True), 0)
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    ' The SQL objects used for discovery are released as soon as discovery
                    ' finishes. The cleanup block closes them again later.
                    CloseRecordsetEx(objRsC)
                    CloseDBConnectionEx(objConnC)
                End If
                objARKInfo = Nothing
            End If
            ' The list is reopened after any discovery, so computers written just now are included
            ' in the rows read below.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConn = CreateObject("ADODB.Connection")
                objRs = CreateObject("ADODB.Recordset")
                OpenConnection(objConn, CurrentPath("NTFSManagerMain.lst", True))
                OpenRecordSet(objRs, "Select * from tblServers where [Domain Name]='" & Replace(strDomain, "'", "''") & "'", objConn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If OpenDBConnectionEx(objConn, "NTFSSecurityManager-" & My.Computer.Name) Then
                    OpenRecordsetEx(objConn, objRs, "Select * from [MainDBtblServers] where [Domain Name]='" & Replace(strDomain, "'", "''") & "'")
                End If
            End If

            ' This is the expand mode, which fills an existing domain node in place. The other
            ' branch rebuilds the whole tree.
            If blnGetComp And Not nodDomain Is Nothing Then
                ' An empty result reuses the domain's first child for the message and error icons.
                ' That child must already exist; otherwise the error handler logs the failure.
                If objRs.EOF Then
                    nodDomain.FirstNode.Text = "No Servers/Workstations found"
                    nodDomain.ImageKey = "domainerror"
                    nodDomain.FirstNode.ImageKey = "computererror"
                    nodDomain.FirstNode.SelectedImageKey = "computererror"
                Else
                    ' The first child is removed before real entries are added, so it does not
                    ' remain next to them.
                    nodDomain.Nodes(0).Remove()
                    While Not objRs.EOF
                        ' Only a Server Type equal to DC_KEY counts as a domain controller. Any
                        ' other value is placed under the workstation category.
                        strComputerName = objRs("Server Type").value.ToString
                        If strComputerName = DC_KEY Then
                            If Not nodDomain Is Nothing Then
                                ' The category node is created on the first row of its type and
                                ' then found by key for later rows.
                                If Not nodDomain.Nodes.ContainsKey(DC_KEY) Then
                                    nodCat = nodDomain.Nodes.Add(DC_KEY, DC_TEXT)
                                    nodCat.Tag = DC_KEY
                                End If
                                ' Computer keys combine "D", the domain text, a backslash and the
                                ' host name; domain CORP and host FS01 give DCORP\FS01. A repeated
                                ' host row is skipped, so a second expand adds no duplicates.
                                If Not nodDomain.Nodes(DC_KEY).Nodes.ContainsKey("D" & nodDomain.Text & "\" & objRs("Host Name").Value) Then
                                    nodServer = nodDomain.Nodes(DC_KEY).Nodes.Add("D" & nodDomain.Text & "\" & objRs("Host Name").Value, objRs("Host Name").Value, strImageKey, strImageKey)
                                    ' A new computer starts checked only when the caller's image
                                    ' key is "checked".
                                    nodServer.Checked = strImageKey = "checked"
                                    nodServer.Tag = "server"
                                    If Not nodServer.Nodes.ContainsKey(SHARE_TAG) Then
                                        ' The child keyed SHARE_TAG with the text "Searching for
                                        ' shares" gives each computer an expand sign before any
                                        ' shares are known.
                                        nodServer.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                                        nodServer.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                                    End If
                                    ' The green selected-image key is set only when called while a
                                    ' domain is expanding.
                                    If blnDomainExpanding Then
                                        nodServer.SelectedImageKey = "greencomputersel"
                                    End If
                                End If
                            Else
                                trDefPermissions.Nodes.Add("D" & strDomain & "\" & objRs("Host Name").Value, objRs("Host Name").Value, strImageKey, strImageKey).Tag = "server"
                            End If
                        Else
                            If Not nodDomain Is Nothing Then
                                If Not nodDomain.Nodes.ContainsKey(WK_KEY) Then
                                    nodCat = nodDomain.Nodes.Add(WK_KEY, WK_TEXT)
                                    nodCat.Tag = WK_KEY
                                End If
                                If Not nodDomain.Nodes(WK_KEY).Nodes.ContainsKey("D" & nodDomain.Text & "\" & objRs("Host Name").Value) Then
                                    nodServer = nodDomain.Nodes(WK_KEY).Nodes.Add("D" & nodDomain.Text & "\" & objRs("Host Name").Value, objRs("Host Name").Value, strImageKey, strImageKey)
                                    nodServer.Checked = strImageKey = "checked"
                                    nodServer.Tag = "server"
                                    If Not nodServer.Nodes.ContainsKey(SHARE_TAG) Then
                                        nodServer.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                                        nodServer.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                                    End If
                                    If blnDomainExpanding Then
                                        nodServer.SelectedImageKey = "greencomputersel"
                                    End If
                                End If
                            Else
                                trDefPermissions.Nodes.Add("D" & strDomain & "\" & objRs("Host Name").Value, objRs("Host Name").Value, strImageKey, strImageKey).Tag = "server"
                            End If
                        End If
                        objRs.MoveNext()
                    End While
                End If
            Else
                ' In this mode the whole tree is emptied first, so nothing from an earlier fill
                ' remains.
                trDefPermissions.Nodes.Clear()
                If objRs.EOF Then
                    ' When no computers are found, a single root node with an empty key and the
                    ' domain error icon carries the message.
                    trDefPermissions.Nodes.Add("", "No Servers/Workstations found", "domainerror")
                Else
                    While Not objRs.EOF
                        strComputerName = objRs("Server Type").value.ToString
                        If strComputerName = DC_KEY Then
                            ' When a domain node is still supplied here, computers are grouped
                            ' under it exactly as in expand mode.
                            If Not nodDomain Is Nothing Then
                                If Not nodDomain.Nodes.ContainsKey(DC_KEY) Then
                                    nodCat = nodDomain.Nodes.Add(DC_KEY, DC_TEXT)
                                    nodCat.Tag = DC_KEY
                                End If
                                If Not nodDomain.Nodes(DC_KEY).Nodes.ContainsKey("D" & nodDomain.Text & "\" & objRs("Host Name").Value) Then
                                    nodServer = nodDomain.Nodes(DC_KEY).Nodes.Add("D" & nodDomain.Text & "\" & objRs("Host Name").Value, objRs("Host Name").Value, strImageKey, strImageKey)
                                    nodServer.Tag = "server"
                                    ' The tag is set before the checked state here, the reverse of
                                    ' the expand branch. Neither property depends on the other.
                                    nodServer.Checked = strImageKey = "checked"
                                    If Not nodServer.Nodes.ContainsKey(SHARE_TAG) Then
                                        nodServer.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                                        nodServer.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                                    End If
                                    If blnDomainExpanding Then
                                        nodServer.SelectedImageKey = "greencomputersel"
                                    End If
                                End If
                            Else
                                ' Without a domain node, each computer becomes a flat root node
                                ' with the same key format but no placeholder and no checked
                                ' state.
                                trDefPermissions.Nodes.Add("D" & strDomain & "\" & objRs("Host Name").Value, objRs("Host Name").Value, strImageKey, strImageKey).Tag = "server"
                            End If
                        Else
                            ' Workstations follow the same category pattern, using WK_KEY instead
                            ' of DC_KEY.
                            If Not nodDomain Is Nothing Then
                                If Not nodDomain.Nodes.ContainsKey(WK_KEY) Then
                                    nodCat = nodDomain.Nodes.Add(WK_KEY, WK_TEXT)
                                    nodCat.Tag = WK_KEY
                                End If
                                If Not nodDomain.Nodes(WK_KEY).Nodes.ContainsKey("D" & nodDomain.Text & "\" & objRs("Host Name").Value) Then
                                    nodServer = nodDomain.Nodes(WK_KEY).Nodes.Add("D" & nodDomain.Text & "\" & objRs("Host Name").Value, objRs("Host Name").Value, strImageKey, strImageKey)
                                    nodServer.Tag = "server"
                                    nodServer.Checked = strImageKey = "checked"
                                    If Not nodServer.Nodes.ContainsKey(SHARE_TAG) Then
                                        nodServer.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                                        nodServer.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                                    End If
                                    If blnDomainExpanding Then
                                        nodServer.SelectedImageKey = "greencomputersel"
                                    End If
                                End If
                            Else
                                ' This is the flat root node form for non-controller rows.
                                trDefPermissions.Nodes.Add("D" & strDomain & "\" & objRs("Host Name").Value, objRs("Host Name").Value, strImageKey, strImageKey).Tag = "server"
                            End If
                        End If
                        objRs.MoveNext()
                    End While
                End If
            End If
' This block is reached both by normal completion and through Resume after an error, so the
' objects are released either way.
expfunc:
            ' Closing uses the helpers that match the backend that opened the objects. Any backend
            ' value other than MDB takes the SQL helpers.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseRecordset(objRs, True)
                CloseConnection(objConn)
            Else
                CloseRecordsetEx(objRs)
                CloseDBConnectionEx(objConn)
                ' The discovery recordset and connection are closed here as well, covering the
                ' case where an error interrupted discovery before its own close calls.
                CloseRecordsetEx(objRsC)
                CloseDBConnectionEx(objConnC)
            End If
            Exit Function
ErrHandler:
            ' The error number and description are logged under fixed module and procedure labels.
            WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomainexForShares")
            ' Resume clears the error state and continues at the cleanup block instead of raising
            ' the error to the caller.
            Resume expfunc
        End Function

    End Module

End Namespace
