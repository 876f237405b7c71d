' Keeps a computer tree view in step with the servers and workstations stored for a domain.
' FillTreeWithComputersForEnterPrise picks a route from the connection manager's enumeration mode,
' either handing off to browser-service enumeration or going through AddNodesForEnterprise, which
' reads tblADServers rows from an Access list file or a SQL database and adds one node per host.
' Around that work it holds a wait cursor, the shared Processing flag and a window-update lock,
' and a Finally block resets all three. The other routines walk a node's ancestors or descendants,
' counting or setting check images and Checked states.
Option Strict Off
Option Explicit On
Namespace ReportScheduling
Partial Module DomainTreeHelpers

    ''' <summary>
    ''' Walks from ANode's parent up to the root, comparing at each ancestor the number of direct
    ''' children with the number whose image key is "checked1", and testing within each outcome
    ''' whether the ancestor is tagged as a server or scan server; a root node is left alone.
    ''' </summary>
    Public Sub SetParentNodeChkImage(ByRef ANode As System.Windows.Forms.TreeNode)
        Dim ParentNode As System.Windows.Forms.TreeNode
        If ANode.Parent Is Nothing Then
        Else
            If ANode.ImageKey = "checked1" And Not (ANode.ImageKey = "checked1") Then
                Exit Sub
            End If
            ParentNode = ANode.Parent
            Do While Not (ParentNode Is Nothing)
                ' GetNodeCount(False) counts only direct children, matching what
                ' GetChildchkImgCount scans, so equal counts mean every direct child carries the
                ' checked image.
                If ParentNode.GetNodeCount(False) = GetChildchkImgCount(ParentNode) Then
                    If ParentNode.Tag = "server" Or ParentNode.Tag = "scanserver" Then
                    End If
                Else
                    If ParentNode.Tag = "server" Or ParentNode.Tag = "scanserver" Then
                    End If
                End If
                ParentNode = ParentNode.Parent
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Counts direct children of ANode whose image key is "checked1", without visiting
    ''' grandchildren. The first child is read before the loop condition is tested, so ANode needs
    ''' at least one child. Example: children keyed checked1, unchecked1, checked1 give 2.
    ''' </summary>
    Public Function GetChildchkImgCount(ByRef ANode As System.Windows.Forms.TreeNode) As Short
        Dim CheckedCount As Short
        Dim ChildNode As System.Windows.Forms.TreeNode = ANode.FirstNode
        Do
            If ChildNode.ImageKey = "checked1" Then CheckedCount += 1
            ChildNode = ChildNode.NextNode
        Loop While Not (ChildNode Is Nothing)
        Return CheckedCount
    End Function

    ''' <summary>
    ''' Applies blnCheck up to three levels below ANode and returns how many nodes actually changed.
    ''' Direct children with children get the "checked1" or "unchecked1" image key; deeper nodes and
    ''' childless direct children get Checked set; nothing below great-grandchildren is touched.
    ''' Example: blnCheck True, one child keyed "unchecked1" and not Checked, holding two leaf
    ''' subchildren of which one is already Checked, returns 2.
    ''' </summary>
    Public Function SetChildNodeschkImage(ByRef ANode As System.Windows.Forms.TreeNode, ByRef blnCheck As Boolean) As Short
        Dim ChangedCount As Short
        Dim GrandChildNode As System.Windows.Forms.TreeNode
        Dim SubChildNode As System.Windows.Forms.TreeNode
        Dim ChildNode As System.Windows.Forms.TreeNode = ANode.FirstNode
        Do While Not (ChildNode Is Nothing)
            If ChildNode.GetNodeCount(False) > 0 Then
                ' A direct child only gets the new image key when it already shows "checked1" or
                ' its Checked box is clear, so a Checked child with another key keeps its image.
                If ChildNode.ImageKey = "checked1" Or Not ChildNode.Checked Then
                    If ChildNode.ImageKey <> IIf(blnCheck, "checked1", "unchecked1") Then ChangedCount += 1
                    ChildNode.ImageKey = IIf(blnCheck, "checked1", "unchecked1")
                End If
                SubChildNode = ChildNode.FirstNode
                Do While Not (SubChildNode Is Nothing)
                    If SubChildNode.Checked Or Not SubChildNode.Checked Then
                        If SubChildNode.Checked <> IIf(blnCheck, True, False) Then ChangedCount += 1
                        SubChildNode.Checked = IIf(blnCheck, True, False)
                    End If
                    ' A subchild with children has those set as well; a leaf subchild reaches the
                    ' second branch, which finds it already set by the earlier step and adds
                    ' nothing more to the count.
                    If SubChildNode.GetNodeCount(False) > 0 Then
                        GrandChildNode = SubChildNode.FirstNode
                        Do While Not (GrandChildNode Is Nothing)
                            If GrandChildNode.Checked Or Not GrandChildNode.Checked Then
                                If GrandChildNode.Checked <> IIf(blnCheck, True, False) Then ChangedCount += 1
                                GrandChildNode.Checked = IIf(blnCheck, True, False)
                            End If
                            GrandChildNode = GrandChildNode.NextNode
                        Loop
                    Else
                        If SubChildNode.Checked Or Not SubChildNode.Checked Then
                            If SubChildNode.Checked <> IIf(blnCheck, True, False) Then ChangedCount += 1
                            SubChildNode.Checked = IIf(blnCheck, True, False)
                        End If
                    End If
                    SubChildNode = SubChildNode.NextNode
                Loop
            Else
                ' A childless direct child counts as a leaf, so only its Checked property changes.
                If ChildNode.Checked Or Not ChildNode.Checked Then
                    If ChildNode.Checked <> IIf(blnCheck, True, False) Then ChangedCount += 1
                    ChildNode.Checked = IIf(blnCheck, True, False)
                End If
            End If
            ChildNode = ChildNode.NextNode
        Loop
        Return ChangedCount
    End Function

    'To fill treeview with computers
    Public Sub FillTreeWithComputersForEnterPrise(ByRef ATTreeView As System.Windows.Forms.TreeView, ByRef ANodeDomain As System.Windows.Forms.TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        ' Fills the computer list under ANodeDomain, or at the tree's top level when ABWithRoot is
        ' False or no domain node is given.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ATTreeView.ImageList = My.Forms.MainForm.img16by16
        ATTreeView.Refresh()
        ' Redraw of the form stays frozen until the Finally block passes 0 to LockWindowUpdate, so
        ' nodes are not repainted one by one.
        LockWindowUpdate(ATTreeView.FindForm().Handle.ToInt32())
        Try
            ' Processing stays True for the whole fill; the Finally block resets it even when a
            ' call throws.
            Processing = True

            If NTFSManagerCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                GetComputersInDomainForEnterPrise(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            ElseIf NTFSManagerCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                Dim ADomain As String = String.Empty
                ' The domain comes from the node text when a root node is in use, otherwise from
                ' AStr_DomainName, the same choice AddNodesForEnterprise makes.
                If ABWithRoot And (Not (ANodeDomain Is Nothing)) Then
                    ADomain = ANodeDomain.Text
                Else
                    ADomain = AStr_DomainName
                End If

                ' Only the SQL backend needs MAIN_DB as a table-name prefix; otherwise it stays
                ' empty.
                Dim DBNameStr As Object = String.Empty
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    DBNameStr = MAIN_DB
                End If

                Dim LocalBinding As Boolean = False
                ' When binding options exist, the ServerEnum credentials are cleared, refilled
                ' from the domain's binding and handed to the status enumeration before the tree
                ' is built from stored rows.
                If NTFSManagerCommon.ADConnectionManager.GetBindingOptions(ADomain, LocalBinding, Nothing) Then
                    NTFSManagerCommon.ADConnectionManager.ServerEnumUserName = String.Empty
                    NTFSManagerCommon.ADConnectionManager.ServerEnumPassword = String.Empty
                    Dim IsLocalBinding As Boolean = False
                    NTFSManagerCommon.ADConnectionManager.GetBindingCredentials(ADomain, NTFSManagerCommon.ADConnectionManager.ServerEnumUserName, NTFSManagerCommon.ADConnectionManager.ServerEnumPassword, IsLocalBinding)
                    NTFSManagerCommon.ADConnectionManager.IsLocalBinding = IsLocalBinding
                    NTFSManagerCommon.ADConnectionManager.ShowStatusEnumeration("enumerate", NTFSManagerCommon.ADConnectionManager.ServerEnumUserName, NTFSManagerCommon.ADConnectionManager.ServerEnumPassword, NTFSManagerCommon.ADConnectionManager.IsLocalBinding, ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                    AddNodesForEnterprise(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                Else
                    ' Without binding options the domain's stored rows are deleted from the Access
                    ' list file or the SQL table, so the following AddNodesForEnterprise finds no
                    ' rows for it.
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Zap("tblADServers", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True), "[Domain Name]=" & Quotes(ADomain))
                    Else
                        ZapSQLTable("[" & DBNameStr & "tblADServers]", "NTFSSecurityManager-" & My.Computer.Name, "[Domain Name]=" & Quotes(ADomain))
                    End If
                    AddNodesForEnterprise(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                    ' A flagged domain node has its first child relabelled with the computer error
                    ' images, which needs the domain node to still have a child.
                    If ANodeDomain IsNot Nothing AndAlso ANodeDomain.ImageKey = "domainerror" Then
                        ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                        ANodeDomain.ImageKey = "domainerror"
                        ANodeDomain.FirstNode.ImageKey = "computererror"
                        ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                    End If
                End If

            Else
                ' Any other mode reads whatever rows are already stored, with the same error
                ' marking.
                AddNodesForEnterprise(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                If ANodeDomain IsNot Nothing AndAlso ANodeDomain.ImageKey = "domainerror" Then
                    ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                    ANodeDomain.ImageKey = "domainerror"
                    ANodeDomain.FirstNode.ImageKey = "computererror"
                    ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                End If
            End If

        Finally
            ' Runs on every path, so the form ends enabled and cursor, flag and redraw lock are
            ' restored even after an exception.
            ATTreeView.FindForm().Enabled = True
            Processing = False
            LockWindowUpdate(0)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub
    'This procedure  will add only the computer names to a node which is passed to this
    Public Sub AddNodesForEnterprise(ByRef ATree As System.Windows.Forms.TreeView, ByRef ANodeDomain As System.Windows.Forms.TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        ' Opens the Access list file or SQL database by backend, selects the tblADServers rows
        ' whose Domain Name matches, and adds one computer node per row, under the domain node or,
        ' without a root, at the top of a cleared tree.
        Dim AddNewNode As System.Windows.Forms.TreeNode
        Dim ADOCn As Object = Nothing, ADORs As Object = Nothing
        Dim AStr_Domain As String
        Dim ABln_ConnectionOpen As Boolean, ABln_RecordsetOpen As Boolean
        AStr_Domain = String.Empty
        ABln_ConnectionOpen = False
        ABln_RecordsetOpen = False

        Try
            'Make Sure root exists
            If ABWithRoot And (Not (ANodeDomain Is Nothing)) Then
                AStr_Domain = ANodeDomain.Text
            Else
                AStr_Domain = AStr_DomainName
            End If

            'Open the connection
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ADOCn = CreateObject("ADODB.Connection")
                'get the recordset for this
                ADORs = CreateObject("ADODB.Recordset")
                'Open the connection  
                ABln_ConnectionOpen = OpenConnection(ADOCn, NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True))
            Else
                ABln_ConnectionOpen = OpenDBConnectionEx(ADOCn, "NTFSSecurityManager-" & My.Computer.Name)
            End If

            If ABln_ConnectionOpen Then
                'Now get the recordset
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' Single quotes in the domain are doubled so the name stays one SQL literal,
                    ' e.g. a'b becomes a''b.
                    ABln_RecordsetOpen = OpenRecordSet(ADORs, "Select * from tblADServers where [Domain Name]='" & Replace(AStr_Domain, "'", "''") & "'", ADOCn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                Else
                    ABln_RecordsetOpen = OpenRecordsetEx(ADOCn, ADORs, "Select * from [" & MAIN_DB & "tblADServers] where [Domain Name]='" & Replace(AStr_Domain, "'", "''") & "'")
                End If
                If ABln_RecordsetOpen Then
                    Dim UInt_Idx As Short = 0
                    If ABWithRoot And (Not (ANodeDomain Is Nothing)) Then
                        ' An empty result turns the existing first child into a placeholder and
                        ' flags the domain node with the error image, which the caller checks
                        ' afterwards.
                        If ADORs.EOF() Then
                            ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                            ANodeDomain.ImageKey = "domainerror"
                            ANodeDomain.FirstNode.ImageKey = "computererror"
                            ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                        Else
                            'First remove the <NIL> nodes
                            ANodeDomain.Nodes.Item(0).Remove()
                            ' Each key is "D", the domain, a backslash and the host name, e.g.
                            ' domain CORP and host SRV1 give "DCORP\SRV1"; the host name is also
                            ' the display text.
                            Do While Not ADORs.EOF
                                AddNewNode = ANodeDomain.Nodes.Add("D" + ANodeDomain.Text & "\" & ADORs("Host Name").Value, ADORs("Host Name").Value, AStr_SelPict, AStr_SelPict)
                                If ABWithSelectedPicture Then
                                    AddNewNode.SelectedImageKey = "greencomputersel"
                                End If
                                ADORs.MoveNext()
                            Loop
                        End If
                    Else
                        ' Without a root the whole tree is cleared and hosts become top-level
                        ' nodes, or one error node when nothing is stored.
                        ATree.Nodes.Clear()
                        If ADORs.EOF() Then
                            ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
                        Else
                            Do While Not ADORs.EOF
                                AddNewNode = ATree.Nodes.Add("D" + AStr_Domain & "\" & ADORs("Host Name").Value, ADORs("Host Name").Value, AStr_SelPict, AStr_SelPict)
                                If ABWithSelectedPicture Then
                                    AddNewNode.SelectedImageKey = "greencomputersel"
                                End If
                                ADORs.MoveNext()
                            Loop
                        End If
                    End If
                End If
                ' The recordset is closed only when the connection opened, while the connection
                ' close below runs either way.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(ADORs, True)
                Else
                    CloseRecordsetEx(ADORs)
                End If
            End If
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(ADOCn)
            Else
                CloseDBConnectionEx(ADOCn)
            End If
            Exit Sub
        Catch ex As Exception
            ' On failure the shared helper closes whatever the open flags report, the error is
            ' logged and the local references are dropped.
            CloseReportDbObjects(ADOCn, ADORs, ABln_ConnectionOpen, ABln_RecordsetOpen)
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "AddNodesForEnterprise")
            If ADOCn IsNot Nothing Then
                ADOCn = Nothing
            End If
            If ADORs IsNot Nothing Then
                ADORs = Nothing
            End If
        End Try
    End Sub
End Module
End Namespace
