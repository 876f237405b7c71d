' Fills a share-selection tree view with the servers and workstations recorded for one domain.
' FillTreeWithComputersEXForShares picks one of three enumeration modes from
' ADConnectionManager.EnumerationMode, and in every mode it freezes window drawing and sets
' mGlob.Processing for the duration, undoing both in its Finally block. AddNodesForShares reads
' the domain's rows from the server table, in either the MDB list file or the other backend. It
' groups domain controllers and all other hosts under two keyed group nodes and gives each host a
' "Searching for shares" placeholder child. When a domain node is supplied, the domain name comes
' from that node's text. Otherwise it comes from the passed name, and both methods follow this
' same rule.
Imports NTFSManagerCommon

Namespace ShareSelection
Partial Friend Class ComputerTreeForm
    Inherits Form

#Region " Public Functions "
    ''' <summary>
    ''' Entry point for one domain. ANodeDomain is the domain node to fill, and ABWithRoot decides
    ''' whether hosts are grouped under it or the whole tree is rebuilt. AStr_SelPict is the image
    ''' key given to every host node.
    ''' </summary>
    Public Sub FillTreeWithComputersEXForShares(ByRef ATTreeView As TreeView, ByRef ANodeDomain As TreeNode, _
        Optional ByRef ABWithSelectedPicture As Boolean = True, _
        Optional ByRef AStr_SelPict As String = "greencomputer", _
        Optional ByRef AStr_DomainName As String = "", _
        Optional ByRef ABWithRoot As Boolean = True)

        ' The wait cursor is set before the Try, and the Finally block always restores the default
        ' cursor, even when an exception escapes.
        Cursor.Current = Cursors.WaitCursor
        Try

        ' Repaints the tree before LockWindowUpdate freezes drawing on the owning form. The lock
        ' is released by the call with 0 in Finally.
        ATTreeView.Refresh()

        ''lock the window
        NTFSManagerCommon.mGlob.LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)

        ''Enabling the ##processing## variable to avoid further process during enumeration
        mGlob.Processing = True

        ' Mode 0 hands the whole job to PopulateServerTree and never calls AddNodesForShares here.
        ' Mode 1 binds and runs a status enumeration before reading stored rows. Any other value
        ' only reads rows already stored.
        If ADConnectionManager.EnumerationMode = 0 Then
            ''with silent server enumeration
            PopulateServerTree(ATTreeView, ANodeDomain, ABWithSelectedPicture, _
                AStr_SelPict, AStr_DomainName, ABWithRoot)
        ElseIf ADConnectionManager.EnumerationMode = 1 Then
            ''Status enumeration mode

            Dim strDomainName As String = String.Empty
            ' GetBindingOptions receives this flag, but its value is not read again in this
            ' method.
            Dim bIsNo As Boolean = False

            ' Same domain-name rule as in AddNodesForShares, so the binding lookup and the row
            ' query use the same name. For example, with ABWithRoot True and a node titled "CORP",
            ' "CORP" is used and AStr_DomainName is ignored.
            If ABWithRoot = True And ANodeDomain IsNot Nothing Then
                strDomainName = ANodeDomain.Text
            Else
                strDomainName = AStr_DomainName
            End If
            ' When binding options exist, credentials are loaded, the status enumeration runs, and
            ' then the stored rows are turned into nodes. Otherwise mGlob.Zap is called on
            ' tblADServers in the MDB list file with a criterion for this domain, and then the
            ' tree is built.
            If ADConnectionManager.GetBindingOptions(strDomainName, bIsNo, Nothing) Then
                ' The shared credential properties are blanked first, so a value left from another
                ' domain is not passed on if GetBindingCredentials supplies none.
                ADConnectionManager.ServerEnumUserName() = String.Empty
                ADConnectionManager.ServerEnumPassword() = String.Empty
                Dim LBIsLocalBind As Boolean = False
                ADConnectionManager.GetBindingCredentials(strDomainName, _
                 ADConnectionManager.ServerEnumUserName(), _
                  ADConnectionManager.ServerEnumPassword(), LBIsLocalBind)
                ' Kept on ADConnectionManager so the status enumeration call below receives the
                ' binding kind just returned.
                ADConnectionManager.IsLocalBinding = LBIsLocalBind

                ''To improve Performance Initiate the enumeration for the
                ''Specified Domain Server
                ADConnectionManager.ShowStatusEnumeration("enumerateex", _
                 ADConnectionManager.ServerEnumUserName(), _
                  ADConnectionManager.ServerEnumPassword(), ADConnectionManager.IsLocalBinding, _
                   ATTreeView, ANodeDomain, ABWithSelectedPicture, _
                   AStr_SelPict, AStr_DomainName, ABWithRoot)
                ' Runs after the status enumeration, so the tree reflects whatever rows that step
                ' has stored for the domain.
                AddNodesForShares(ATTreeView, ANodeDomain, _
                    ABWithSelectedPicture, AStr_SelPict, _
                     AStr_DomainName, ABWithRoot)
            Else
                mGlob.Zap("tblADServers", mGlob.CurrentPath("NTFSManagerMain.lst", True), _
                    "[Domain Name]=" & NTFSManagerCommon.mGlob.Quotes(strDomainName))
                AddNodesForShares(ATTreeView, ANodeDomain, _
                 ABWithSelectedPicture, AStr_SelPict, _
                  AStr_DomainName, ABWithRoot)

                ' AddNodesForShares sets "domainerror" only when it finds no rows for a supplied
                ' domain node. This block relies on ANodeDomain being set and having a first
                ' child, and it reapplies the same texts and images.
                If ANodeDomain.ImageKey = "domainerror" Then
                    ''if no servers found and 'Domain' picture has been set, change it to block.
                    ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                    ANodeDomain.ImageKey = "domainerror"
                    ANodeDomain.FirstNode.ImageKey = "computererror"
                    ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                End If
            End If
        Else
            ''Dynamic Enumeration Mode
            AddNodesForShares(ATTreeView, ANodeDomain, _
                ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            ' Same empty-result handling as in mode 1. ANodeDomain must not be Nothing here,
            ' because there is no Catch and an exception would leave the method after the Finally
            ' cleanup.
            If ANodeDomain.ImageKey = "domainerror" Then
                ''if no servers found and 'Domain' picture has been set, change it to block.
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
            End If
        End If


        Finally
        ' Re-enables the owning form whichever branch ran. Processing is cleared and the window
        ' unlocked, so a failed enumeration does not leave the form frozen.
        ATTreeView.FindForm.Enabled = True

        mGlob.Processing = False

        ''unlock the screen
        NTFSManagerCommon.mGlob.LockWindowUpdate(0)

        Cursor.Current = Cursors.Default
        End Try

    End Sub


#End Region

#Region " Private Functions "
    ''' <summary>
    ''' Shared, so it needs no form instance. It reads the stored server rows for the domain and
    ''' adds host nodes. Any exception is caught here and not rethrown, so the caller may see a
    ''' partly filled tree and no error.
    ''' </summary>
    Public Shared Sub AddNodesForShares(ByRef ATree As TreeView, ByRef ANodeDomain As TreeNode, _
        ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, _
        Optional ByRef AStr_DomainName As String = "", _
        Optional ByRef ABWithRoot As Boolean = True)

        Dim lsAllDomainsNotEnumerated As Short
        Dim sDummy As Object = New Object
        ' Late-bound Object, so the same variables can hold the ADODB COM objects of the MDB path
        ' or whatever the other backend's helpers supply.
        Dim cCon_Main As Object = Nothing
        Dim rs_ As Object = Nothing

        Dim rNode As TreeNode
        Dim rNodeT As TreeNode = Nothing
        Dim buff As String
        Dim blnConnected As Boolean = False ''if connected to Main db
        Dim lsServType As String
        Dim lsDomainName As String = String.Empty
        Dim bIsToBeEnumerated As Boolean = False


        Try
            ' A supplied domain node's text wins over AStr_DomainName only when ABWithRoot is
            ' True.
            If ABWithRoot = True And ANodeDomain IsNot Nothing Then
                lsDomainName = ANodeDomain.Text
            Else
                lsDomainName = AStr_DomainName
            End If

            ' MDB backend: ADODB objects are created by ProgID and opened on the list file. The
            ' other backend connects under a name built from "NTFSSecurityManager-" plus the local
            ' computer name.
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then

                cCon_Main = CreateObject("ADODB.Connection")
                rs_ = CreateObject("ADODB.Recordset")
                blnConnected = mGlob.OpenConnection(cCon_Main, mGlob.CurrentPath("NTFSManagerMain.lst", True))

            Else
                blnConnected = mGlob.OpenDBConnectionEx(cCon_Main, _
                    "NTFSSecurityManager-" & My.Computer.Name)

            End If

            If blnConnected Then

                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    ' Single quotes are doubled for the SQL literal, so domain a'b becomes 'a''b'.
                    ' The two backends query differently named tables with the same columns.
                    bIsToBeEnumerated = mGlob.OpenRecordSet(rs_, _
                        "Select distinct * from tblADServers where [Domain Name]='" & _
                        Replace(lsDomainName, "'", "''") & "'", _
                            cCon_Main, _
                            mGlob.CursorTypeEnum.adOpenForwardOnly, _
                            mGlob.LockTypeEnum.adLockReadOnly)

                Else
                    bIsToBeEnumerated = mGlob.OpenRecordsetEx(cCon_Main, rs_, _
                        "Select distinct * from [MainDBtblADServers] where [Domain Name]='" & _
                        Replace(lsDomainName, "'", "''") & "'")
                End If

                ' If the query could not be opened, no nodes are added, but the recordset and
                ' connection are still closed below.
                If bIsToBeEnumerated Then

                    lsAllDomainsNotEnumerated = 0

                    ' With a domain node and ABWithRoot, hosts go beneath that node. In the other
                    ' layout the whole tree is cleared first.
                    If ABWithRoot = True And ANodeDomain IsNot Nothing Then
                        If rs_.EOF Then
                            ' An empty result relabels the domain's existing first child instead
                            ' of adding nodes, so that child must exist.
                            ' FillTreeWithComputersEXForShares checks for the "domainerror" key
                            ' set here.
                            ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                            ANodeDomain.ImageKey = "domainerror"
                            ANodeDomain.FirstNode.ImageKey = "computererror"
                            ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                        Else
                            ' Removes the domain's first child before groups are added. A domain
                            ' node with no children makes this throw, and the Catch below ends the
                            ' method.
                            ANodeDomain.Nodes(0).Remove()
                            Do While Not rs_.EOF
                                ' "DC" goes to the Domain Controllers group. Any other value goes
                                ' to Servers/Workstations, including a null column, because
                                ' DBNull.ToString gives an empty string.
                                buff = rs_("Server Type").value.ToString

                                If buff = "DC" Then

                                    If ANodeDomain IsNot Nothing Then
                                        ' The group node is created once under the key "DC". Later
                                        ' rows, and later calls on the same domain node, reuse it.
                                        If Not ANodeDomain.Nodes.ContainsKey("DC") Then
                                            rNodeT = ANodeDomain.Nodes.Add("DC", "Domain Controllers")
                                            rNodeT.Tag = "DC"
                                        End If

                                        ' Host keys are "D", then the domain, a backslash, and the
                                        ' host name. Domain CORP with host SRV1 gives
                                        ' "DCORP\SRV1", so a host listed twice is added only once.
                                        If ANodeDomain IsNot Nothing _
                                            And Not ANodeDomain.Nodes("DC").Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & _
                                            rs_("Host Name").value) Then

                                            rNode = ANodeDomain.Nodes("DC").Nodes.Add("D" & ANodeDomain.Text & "\" & _
                                                rs_("Host Name").value, _
                                                rs_("Host Name").value, _
                                                AStr_SelPict, AStr_SelPict)

                                            rNode.Tag = "server"

                                            If Not rNode.Nodes.ContainsKey("#SHARE#") Then
                                                ' The placeholder child makes the host expandable.
                                                ' Its tag and image key are both "#SHARE#", which
                                                ' marks it as the placeholder.
                                                rNode.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                                rNode.Nodes("#SHARE#").ImageKey = "#SHARE#"
                                            End If

                                            ' Without this flag, the selected image stays
                                            ' AStr_SelPict as passed to Add.
                                            If ABWithSelectedPicture Then
                                                rNode.SelectedImageKey = "greencomputersel"
                                            End If
                                        End If
                                    Else
                                        ' With no domain node, hosts are added flat at the tree's
                                        ' top level, with no group and no placeholder child.
                                        ATree.Nodes.Add("D" & lsDomainName & "\" & _
                                            rs_("Host Name").value, rs_("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"

                                    End If
                                Else
                                    If ANodeDomain IsNot Nothing Then
                                        ' Every non-DC host shares the single "WKC" group, built
                                        ' the same way as the DC group.
                                        If Not ANodeDomain.Nodes.ContainsKey("WKC") Then
                                            rNodeT = ANodeDomain.Nodes.Add("WKC", "Servers/Workstations")
                                            rNodeT.Tag = "WKC"
                                        End If

                                        If Not ANodeDomain.Nodes("WKC").Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & _
                                            rs_("Host Name").value) Then

                                            rNode = ANodeDomain.Nodes("WKC").Nodes.Add("D" & ANodeDomain.Text & "\" & _
                                                rs_("Host Name").value, rs_("Host Name").value, AStr_SelPict, AStr_SelPict)
                                            rNode.Tag = "server"

                                            If Not rNode.Nodes.ContainsKey("#SHARE#") Then
                                                rNode.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                                rNode.Nodes("#SHARE#").ImageKey = "#SHARE#"
                                            End If

                                            If ABWithSelectedPicture Then
                                                rNode.SelectedImageKey = "greencomputersel"
                                            End If
                                        End If
                                    Else
                                        ATree.Nodes.Add("D" & lsDomainName & "\" & _
                                            rs_("Host Name").value, rs_("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                    End If
                                End If
                                ' Advances the forward-only cursor. Without this step the loop
                                ' would never reach EOF.
                                rs_.MoveNext()
                            Loop
                        End If
                    Else
                        ' Without a root layout, the existing tree is replaced rather than merged.
                        ATree.Nodes.Clear()
                        If rs_.EOF Then
                            ' The empty-result entry has an empty key and uses the "domainerror"
                            ' image.
                            ATree.Nodes.Add("", "No Servers/Workstations found", _
                                            "domainerror")
                        Else
                            ' Same grouping and keying as the rooted loop above. Groups are still
                            ' placed under ANodeDomain when one is passed.
                            Do While Not rs_.EOF
                                lsServType = rs_("Server Type").value.ToString
                                If lsServType = "DC" Then

                                    If ANodeDomain IsNot Nothing Then
                                        If Not ANodeDomain.Nodes.ContainsKey("DC") Then
                                            rNodeT = ANodeDomain.Nodes.Add("DC", "Domain Controllers")
                                            rNodeT.Tag = "DC"
                                        End If

                                        If Not ANodeDomain.Nodes("DC").Nodes.ContainsKey("D" & _
                                            ANodeDomain.Text & "\" & rs_("Host Name").value) Then

                                            rNode = ANodeDomain.Nodes("DC").Nodes.Add("D" & _
                                                ANodeDomain.Text & "\" & _
                                                rs_("Host Name").value, _
                                                rs_("Host Name").value, _
                                                AStr_SelPict, AStr_SelPict)

                                            rNode.Tag = "server"

                                            If Not rNode.Nodes.ContainsKey("#SHARE#") Then
                                                rNode.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                                rNode.Nodes("#SHARE#").ImageKey = "#SHARE#"
                                            End If

                                            If ABWithSelectedPicture Then
                                                rNode.SelectedImageKey = "greencomputersel"
                                            End If
                                        End If
                                    Else
                                        ATree.Nodes.Add("D" & lsDomainName & "\" & _
                                            rs_("Host Name").value, _
                                            rs_("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                    End If
                                Else
                                    If ANodeDomain IsNot Nothing Then
                                        If Not ANodeDomain.Nodes.ContainsKey("WKC") Then
                                            rNodeT = ANodeDomain.Nodes.Add("WKC", "Servers/Workstations")
                                            rNodeT.Tag = "WKC"
                                        End If

                                        If Not ANodeDomain.Nodes("WKC").Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & _
                                            rs_("Host Name").value) Then

                                            rNode = ANodeDomain.Nodes("WKC").Nodes.Add("D" & ANodeDomain.Text & "\" & _
                                                rs_("Host Name").value, _
                                                rs_("Host Name").value, AStr_SelPict, AStr_SelPict)

                                            rNode.Tag = "server"
                                            If Not rNode.Nodes.ContainsKey("#SHARE#") Then
                                                rNode.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                                rNode.Nodes("#SHARE#").ImageKey = "#SHARE#"
                                            End If

                                            If ABWithSelectedPicture Then
                                                rNode.SelectedImageKey = "greencomputersel"
                                            End If
                                        End If
                                    Else
                                        ATree.Nodes.Add("D" & lsDomainName & "\" & _
                                        rs_("Host Name").value, _
                                        rs_("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                    End If
                                End If

                                rs_.MoveNext()
                            Loop
                        End If
                    End If
                End If

                ' Closed only inside the connected branch, because the recordset is opened only
                ' there.
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(rs_, True)
                Else
                    mGlob.CloseRecordsetEx(rs_)
                End If
            End If

            ' The close helper matching the backend is called even when the connection failed to
            ' open.
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(cCon_Main)
            Else
                mGlob.CloseDBConnectionEx(cCon_Main)
            End If

        Catch Ex As Exception

            ' On error, the recordset and connection are closed where possible, then the
            ' references are dropped.
            mGlob.CloseReportDbObjects(cCon_Main, rs_)
            ' After mGlob.CloseReportDbObjects, the local references are dropped. The exception is
            ' not rethrown, so the caller continues as if the call succeeded.
            If cCon_Main IsNot Nothing Then
                cCon_Main = Nothing
            End If

            If rs_ IsNot Nothing Then
                rs_ = Nothing
            End If

        Finally
        End Try
    End Sub

#End Region

End Class
End Namespace
