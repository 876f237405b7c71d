' Fills a Windows Forms tree view with the computers of one domain, read from a servers table in
' either an Access (MDB) or SQL Server back end. When that table has no rows for the domain, a
' late-bound support component is asked to enumerate the domain first, and the table is then read
' again. Each computer becomes a node, grouped under a domain-controller or a workstation category
' node and given a "Searching for shares" placeholder child, or is added flat at the tree root.
' Errors are logged and jump to a shared cleanup block that closes the recordsets and connections.
' A separate helper tests whether a list view holds an item keyed by a lower-cased account name.
Imports NTFSManagerCommon

Namespace NTFSManagerDomainScanner
Partial Public Class frmAccLoadDlg
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True once execution passes the assignment below, even if a later step fails or exits
    ''' early, so the result does not tell whether any node was added. It is False only when an
    ''' error occurs before that point.
    ''' </summary>
    Private Function FillDomainComputers(ByRef tvDomain As TreeView, ByRef tnDomain As TreeNode, ByRef blnIsParent As Boolean, ByRef strCheckState As String, Optional ByRef strDomainName As String = "", Optional ByRef blnShowSubsInSubThread As Boolean = True) As Boolean

        On Error GoTo ErrHand
        Dim rsSQLRecordset As Object
        Dim cnSQLConnection As Object
        Dim appInfoClass As Object
        Dim strWKSTypeFieldValue As String
        Dim strServerTypeFieldValue As String
        Dim tnNewNode As TreeNode
        Dim tnServerTypeNode As TreeNode
        Dim rsRecordset As Object = Nothing
        Dim cnConnection As Object = Nothing
        Dim blnNoDisplay As Boolean
        Dim blnResult As Boolean
        Dim strSQL As String

        Dim strServerDomain As String
        Dim strDomainConnectString As String

        ' When the tree is expanded under an existing domain node, the domain name is that node's
        ' text. Otherwise, including when the flag is True but no node is passed, the optional
        ' name is used.
        If blnShowSubsInSubThread = True And Not tnDomain Is Nothing Then
            strServerDomain = tnDomain.Text
        Else
            strServerDomain = strDomainName
        End If
        strSQL = String.Empty
        cnSQLConnection = Nothing
        rsSQLRecordset = Nothing

        blnResult = False
        blnNoDisplay = False
        ' The table name depends on the back end. If the option is neither MDB nor SQL, strSQL
        ' stays empty and only the where clause is appended.
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            strSQL = "Select * from [tblServers]"
        ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
            strSQL = "Select * from [MainDBtblServers]"
        End If
        FillDomainComputers = True

        ' Single quotes are doubled so the name stays inside the SQL literal, e.g. domain a'b
        ' becomes 'a''b'.
        strSQL &= " where [Domain Name]='" & Replace(strServerDomain, "'", "''") & "'"

        ' IIf evaluates both arguments, so CurrentPath is called even for the SQL back end. Only
        ' the chosen value is passed on.
        strDomainConnectString = IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)
        ' Enumeration runs only when no row exists for this domain. Rows already stored are
        ' reused, and the domain is not queried again.
        If Not mGlob.HasData(strSQL, strDomainConnectString) Then
            appInfoClass = CreateObject("NTFSManagerSupport.ARKInfo")
            appInfoClass.ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)


            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                appInfoClass.IsMDB = True

            ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                ' Connection and Recordset objects for SQLServer database

                appInfoClass.IsMDB = False
                ' The where 1=2 clause returns no rows, so this opens the servers table without
                ' data and hands it to the component. If opening fails, the function exits with
                ' True and leaves the tree unchanged.
                If Not mGlob.GetSQLRecordSet(cnSQLConnection, rsSQLRecordset, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [MainDBtblServers] where 1=2") Then

                    Exit Function
                End If
                appInfoClass.rsSQLConnct = rsSQLRecordset
            End If

            ' The MDB path is passed whatever the back end is. The third argument is passed as
            ' given.
            appInfoClass.GetComputersInDomain(strServerDomain, mGlob.CurrentPath("NTFSManagerMain.lst", True), 0)


            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                mGlob.CloseRecordsetEx(rsSQLRecordset)
                mGlob.CloseDBConnectionEx(cnSQLConnection)
            End If

            appInfoClass = Nothing
        End If


        ' The table is reopened forward-only and read-only to read the domain's rows, including
        ' any the component has just written.
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            cnConnection = CreateObject("ADODB.Connection")
            rsRecordset = CreateObject("ADODB.Recordset")

            mGlob.OpenConnection(cnConnection, mGlob.CurrentPath("NTFSManagerMain.lst", True))

            mGlob.OpenRecordSet(rsRecordset, "Select * from tblServers where [Domain Name]='" & Replace(strServerDomain, "'", "''") & "'", cnConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
        ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
            ' If the SQL connection fails, rsRecordset stays Nothing. The EOF check below then
            ' raises an error, which is logged and sent to cleanup.
            If mGlob.OpenDBConnectionEx(cnConnection, "NTFSSecurityManager-" & My.Computer.Name) Then
                mGlob.OpenRecordsetEx(cnConnection, rsRecordset, "Select * from [MainDBtblServers] where [Domain Name]='" & Replace(strServerDomain, "'", "''") & "'")
            End If
        End If

        ' There are two modes. One expands an existing domain node in place. The other clears and
        ' rebuilds the whole tree.
        If blnShowSubsInSubThread = True And Not tnDomain Is Nothing Then
            ' An empty result relabels the existing first child instead of adding a node, so the
            ' domain node must already have at least one child.
            If rsRecordset.EOF Then
                tnDomain.FirstNode.Text = "No Servers/Workstations found"
                tnDomain.ImageKey = "domainerror"
                tnDomain.FirstNode.ImageKey = "computererror"
                tnDomain.FirstNode.SelectedImageKey = "computererror"
            Else
                ' Removes the first child, which this branch treats as the placeholder, before the
                ' real computer nodes are added.
                tnDomain.Nodes(0).Remove()
                Do While Not rsRecordset.EOF

                    strServerTypeFieldValue = rsRecordset("Server Type").value.ToString

                    ' Only a Server Type equal to DC_KEY goes under the domain-controller group.
                    ' Any other value, including an empty one, goes under the workstation group.
                    If strServerTypeFieldValue = DC_KEY Then

                        If Not tnDomain Is Nothing Then
                            If Not tnDomain.Nodes.ContainsKey(DC_KEY) Then
                                tnServerTypeNode = tnDomain.Nodes.Add(DC_KEY, DC_TEXT)
                                tnServerTypeNode.Tag = DC_KEY
                            End If


                            ' Keys are "D" + domain + "\" + host, e.g. domain CORP and host FS01
                            ' give "DCORP\FS01". The ContainsKey test means duplicate rows add
                            ' only one node.
                            If Not tnDomain.Nodes(DC_KEY).Nodes.ContainsKey("D" & tnDomain.Text & "\" & rsRecordset("Host Name").value) Then
                                ' strCheckState serves as both the image key and the selected
                                ' image key. The node is checked only when that string is exactly
                                ' "checked".
                                tnNewNode = tnDomain.Nodes(DC_KEY).Nodes.Add("D" & tnDomain.Text & "\" & rsRecordset("Host Name").value, rsRecordset("Host Name").value, strCheckState, strCheckState)
                                tnNewNode.Checked = strCheckState = "checked"
                                tnNewNode.Tag = "server"
                                If Not tnNewNode.Nodes.ContainsKey(SHARE_TAG) Then
                                    ' Each new computer gets one placeholder child, so the node
                                    ' can be expanded before its shares are listed.
                                    tnNewNode.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                                    tnNewNode.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                                End If

                                ' Parent mode gives computer nodes a distinct selected image.
                                If ((blnIsParent = True)) Then
                                    tnNewNode.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            tvDomain.Nodes.Add("D" & strServerDomain & "\" & rsRecordset("Host Name").value, rsRecordset("Host Name").value, strCheckState, strCheckState).Tag = "server"
                        End If

                    Else
                        ' Workstations follow the same steps as domain controllers, under the
                        ' WK_KEY category node, which is created the first time it is needed.
                        If Not tnDomain Is Nothing Then
                            If Not tnDomain.Nodes.ContainsKey(WK_KEY) Then
                                tnServerTypeNode = tnDomain.Nodes.Add(WK_KEY, WK_TEXT)
                                tnServerTypeNode.Tag = WK_KEY
                            End If
                            If Not tnDomain.Nodes(WK_KEY).Nodes.ContainsKey("D" & tnDomain.Text & "\" & rsRecordset("Host Name").value) Then
                                tnNewNode = tnDomain.Nodes(WK_KEY).Nodes.Add("D" & tnDomain.Text & "\" & rsRecordset("Host Name").value, rsRecordset("Host Name").value, strCheckState, strCheckState)
                                tnNewNode.Checked = strCheckState = "checked"
                                tnNewNode.Tag = "server"
                                If Not tnNewNode.Nodes.ContainsKey(SHARE_TAG) Then
                                    tnNewNode.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                                    tnNewNode.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                                End If
                                If ((blnIsParent = True)) Then
                                    tnNewNode.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            tvDomain.Nodes.Add("D" & strServerDomain & "\" & rsRecordset("Host Name").value, rsRecordset("Host Name").value, strCheckState, strCheckState).Tag = "server"
                        End If
                    End If
                    rsRecordset.MoveNext()
                Loop
            End If

        Else
            ' Rebuild mode discards every existing node in the tree before adding the domain's
            ' computers.
            tvDomain.Nodes.Clear()

            If rsRecordset.EOF Then
                ' The message node has an empty key and uses the domainerror image.
                tvDomain.Nodes.Add("", "No Servers/Workstations found", "domainerror")
            Else
                Do While Not rsRecordset.EOF


                    strWKSTypeFieldValue = rsRecordset("Server Type").value.ToString

                    If strWKSTypeFieldValue = DC_KEY Then
                        ' In this mode tnDomain may be Nothing. When it is set, computers are
                        ' grouped under it exactly as in the expand mode.
                        If Not tnDomain Is Nothing Then
                            If Not tnDomain.Nodes.ContainsKey(DC_KEY) Then
                                tnServerTypeNode = tnDomain.Nodes.Add(DC_KEY, DC_TEXT)
                                tnServerTypeNode.Tag = DC_KEY
                            End If
                            If Not tnDomain.Nodes(DC_KEY).Nodes.ContainsKey("D" & tnDomain.Text & "\" & rsRecordset("Host Name").value) Then
                                tnNewNode = tnDomain.Nodes(DC_KEY).Nodes.Add("D" & tnDomain.Text & "\" & rsRecordset("Host Name").value, rsRecordset("Host Name").value, strCheckState, strCheckState)
                                tnNewNode.Tag = "server"
                                tnNewNode.Checked = strCheckState = "checked"

                                If Not tnNewNode.Nodes.ContainsKey(SHARE_TAG) Then
                                    tnNewNode.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                                    tnNewNode.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                                End If
                                If ((blnIsParent = True)) Then
                                    tnNewNode.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            ' Without a domain node, each computer is added flat at the tree root.
                            ' It gets the same "D" + domain + "\" + host key, but no placeholder
                            ' child and no Checked value.
                            tvDomain.Nodes.Add("D" & strServerDomain & "\" & rsRecordset("Host Name").value, rsRecordset("Host Name").value, strCheckState, strCheckState).Tag = "server"
                        End If

                    Else
                        If Not tnDomain Is Nothing Then
                            If Not tnDomain.Nodes.ContainsKey(WK_KEY) Then
                                tnServerTypeNode = tnDomain.Nodes.Add(WK_KEY, WK_TEXT)
                                tnServerTypeNode.Tag = WK_KEY
                            End If
                            If Not tnDomain.Nodes(WK_KEY).Nodes.ContainsKey("D" & tnDomain.Text & "\" & rsRecordset("Host Name").value) Then
                                tnNewNode = tnDomain.Nodes(WK_KEY).Nodes.Add("D" & tnDomain.Text & "\" & rsRecordset("Host Name").value, rsRecordset("Host Name").value, strCheckState, strCheckState)
                                tnNewNode.Tag = "server"
                                tnNewNode.Checked = strCheckState = "checked"
                                If Not tnNewNode.Nodes.ContainsKey(SHARE_TAG) Then
                                    tnNewNode.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                                    tnNewNode.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                                End If
                                If ((blnIsParent = True)) Then
                                    tnNewNode.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            ' Same flat root node as for a domain controller, keyed by the name
                            ' from strServerDomain.
                            tvDomain.Nodes.Add("D" & strServerDomain & "\" & rsRecordset("Host Name").value, rsRecordset("Host Name").value, strCheckState, strCheckState).Tag = "server"
                        End If
                    End If
                    rsRecordset.MoveNext()
                Loop
            End If
        End If

' Both the normal path and the error path reach this block. Any back end other than MDB uses the
' SQL-style closers for all four objects, including the enumeration pair.
Finish:
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            mGlob.CloseRecordset(rsRecordset, True)
            mGlob.CloseConnection(cnConnection)
        Else
            mGlob.CloseRecordsetEx(rsRecordset)
            mGlob.CloseDBConnectionEx(cnConnection)
            mGlob.CloseRecordsetEx(rsSQLRecordset)
            mGlob.CloseDBConnectionEx(cnSQLConnection)
        End If

        Exit Function

ErrHand:
        ' Records the error number and description under the fixed source labels shown. Resume
        ' Finish clears the error and runs the cleanup.
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomainexForShares")
        Resume Finish
    End Function

    ''' <summary>
    ''' Looks up an item by key, using the lower-cased account name, so a match depends on items
    ''' having been added with lower-case keys. Returns False for an empty name, when the lookup
    ''' raises an error, or when no item has that key.
    ''' </summary>
    Public Function ListItemPresent(ByRef objListView As ListView, ByRef strAccountName As String) As Boolean
        On Error Resume Next
        Dim Its As ListViewItem

        If Not NTFSManagerCommon.mGlob.ISEmpty(strAccountName) Then
            ' Resets any earlier error so that Err.Number reflects only this lookup. On Error
            ' Resume Next would otherwise leave a stale value.
            Err.Clear()
            Its = objListView.Items(LCase(strAccountName))
            If Err.Number = 0 And Not Its Is Nothing Then
                ListItemPresent = True
            End If
        End If

    End Function

End Class
End Namespace
