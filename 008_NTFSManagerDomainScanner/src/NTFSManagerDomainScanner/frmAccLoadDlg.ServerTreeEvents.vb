' Fills in and manages the account-loading dialog's server tree. Expanding a node loads its
' contents and the accounts for that machine, and clicking a node toggles its checkbox image.
' Expanding a domain whose first child is a placeholder fills it with computers. Expanding a
' server or scan-server node collects data for that machine and loads its accounts into the list.
' Each load stores ServerName, ReferenceTreeNode and ISScanProfile so that OnProcessStart can
' repeat the same load later. Checkbox state is kept in the ImageKey values "checked1" and
' "unchecked1", and the flags _skipNextCheck, _ignoreCheckChange and _isDirty pass between the
' expand and click handlers to swallow the next click on a checkbox-image node.
Imports NTFSManagerAnalyser.ADManager
Imports NTFSManagerCommon
Imports NTFSManagerCommon.UserManagement
Imports Pelvera.Windows.Application.UI
Imports Pelvera.NTFSManager.Common
Imports Pelvera.Windows.Application
Imports NTFSManagerDomainScanner.mGlob
Imports System.DirectoryServices
Namespace NTFSManagerDomainScanner
Partial Public Class frmAccLoadDlg
    Inherits Form

    ''' <summary>
    ''' Runs after a node in tvwUserListServers expands. The tag tests below are independent If
    ''' blocks, not an ElseIf chain, so a node matching more than one runs each matching block.
    ''' Server branches take the domain from the grandparent, scan-server branches from the parent.
    ''' Scan-server loads pass True as the last argument and set ISScanProfile to True, so a later
    ''' reload through OnProcessStart uses the same mode.
    ''' </summary>
    Private Sub HandleNodeSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwUserListServers.AfterExpand
        Dim objNodes As TreeNode = e.Node

        _ignoreCheckChange = False


        ' HandleNodeCheck tests this flag and ignores the next click on a node showing "checked1"
        ' or "unchecked1", clearing both flags when it does.
        _skipNextCheck = True

        If objNodes.ImageKey = "net" Then
            Exit Sub
        End If

        ' A first child with image "torch" marks a domain whose computers are not loaded yet, and
        ' FillTreeWithComputersEXForShares fills them in. FirstNode is read without a Nothing
        ' check, so the expanded node needs at least one child.
        If objNodes.FirstNode.ImageKey = "torch" Then

                Me.Text = "Searching servers in " & Chr(39) & objNodes.Text & Chr(39) & " domain..."
                FillTreeWithComputersEXForShares(tvwUserListServers, objNodes, False, "unchecked", "", True)


            ' Lets the window repaint the progress title before it is cleared.
            Application.DoEvents()

            Me.Text = ""
            ' For a checked domain, Checked is flipped with _isDirty cleared and HandleNodeCheck
            ' is called as if clicked. Because _skipNextCheck was just set, that call returns
            ' early when the domain node carries a checkbox image.
            If objNodes.Checked Then

                If objNodes.Checked Or Not objNodes.Checked Then
                    _isDirty = False
                    objNodes.Checked = IIf(objNodes.Checked, False, True)
                    HandleNodeCheck(tvwUserListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(objNodes, Windows.Forms.MouseButtons.None, 0, 0, 0))
                End If
            End If
        End If

        ' A server node whose first child is tagged SHARE_TAG has not been loaded yet. The child
        ' is removed by its Name key, so it only goes if it was added under the key SHARE_TAG.
        If objNodes.Tag = "server" And objNodes.FirstNode.Tag = SHARE_TAG Then

            If objNodes.Nodes.ContainsKey(SHARE_TAG) Then
                objNodes.Nodes.Item(SHARE_TAG).Remove()
            End If


            Me.Text = "Searching shares inServers/Workstations " & Chr(39) & objNodes.Text & Chr(39) & " ..."
            If objNodes.Tag = "server" Then

                Dim strServerName As String = objNodes.Text
                If objNodes.Parent IsNot Nothing Then

                    ' Under a DC_KEY group the grandparent is taken as the domain. When the group
                    ' has no parent, the Else branch runs with strDomain left empty.
                    If objNodes.Parent.Tag = DC_KEY Then

                        If objNodes.Parent.Parent IsNot Nothing Then
                            Dim strDomain As String = String.Empty
                            If objNodes.Parent.Parent IsNot Nothing Then
                                strDomain = objNodes.Parent.Parent.Text
                            End If
                            ' Collect gathers data for this server using the stored configuration,
                            ' with the error-log path built by CurrentPath.
                            Collect(strServerName, strDomain, NTFSManagerCommon.mGlob.RetrieveDataFromConfiguration(), NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True))

                            ' OnProcessStart reads these three fields, so they must be set before
                            ' any AddAllDCAccounts or AddAllWKAccounts process starts.
                            ServerName = strServerName
                            ReferenceTreeNode = objNodes
                            ISScanProfile = False
                            ' The storage argument depends on the back end. With an MDB database
                            ' it is the ENUMERATION path; otherwise it is "NTFSSecurityManager-"
                            ' plus the local computer name, e.g. "NTFSSecurityManager-PC01" on a
                            ' machine named PC01.
                            AddAllWksAccountsListToListView(objNodes, strServerName, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, NTFSManagerCommon.mGlob.CurrentPath(ENUMERATION, True), "NTFSSecurityManager-" & My.Computer.Name), False)

                        Else
                            Dim strDomain As String = String.Empty
                            If objNodes.Parent.Parent IsNot Nothing Then
                                strDomain = objNodes.Parent.Parent.Text
                            End If
                            Collect(strServerName, strDomain, NTFSManagerCommon.mGlob.RetrieveDataFromConfiguration(), NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True))

                            ServerName = strServerName
                            ReferenceTreeNode = objNodes
                            ISScanProfile = False
                            AddAllWksAccountsListToListView(objNodes, strServerName, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, NTFSManagerCommon.mGlob.CurrentPath(ENUMERATION, True), "NTFSSecurityManager-" & My.Computer.Name), False)

                        End If

                    ElseIf objNodes.Parent.Tag = WK_KEY Then

                        ' Workstation group: the domain comes from the grandparent, or stays empty
                        ' when there is none.
                        Dim strDomain As String = String.Empty
                        If objNodes.Parent.Parent IsNot Nothing Then
                            strDomain = objNodes.Parent.Parent.Text
                        End If
                        Collect(strServerName, strDomain, NTFSManagerCommon.mGlob.RetrieveDataFromConfiguration(), NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True))

                        ServerName = strServerName
                        ReferenceTreeNode = objNodes
                        ISScanProfile = False
                        AddAllWksAccountsListToListView(objNodes, strServerName, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, NTFSManagerCommon.mGlob.CurrentPath(ENUMERATION, True), "NTFSSecurityManager-" & My.Computer.Name), False)

                    End If

                End If

            End If

            Application.DoEvents()

            Me.Text = ""
        End If

        ' Scan-server nodes are matched by tag alone, with no placeholder test, so collection and
        ' loading run again on every expand.
        If objNodes.Tag = "scanserver" Then


            ' A USER_TAG child is removed by key before reloading, if present.
            If objNodes.Nodes.ContainsKey(USER_TAG) Then
                objNodes.Nodes.Item(USER_TAG).Remove()
            End If


            Me.Text = "Searching shares inServers/Workstations " & Chr(39) & objNodes.Text & Chr(39) & " ..."
            If objNodes.Tag = "scanserver" Then

                Dim strServerName As String = objNodes.Text


                If objNodes.Parent IsNot Nothing Then

                    ' Under a DC_KEY group the group node's own text is used as the domain.
                    If objNodes.Parent.Tag = DC_KEY Then

                        If objNodes.Parent IsNot Nothing Then
                            Dim strDomain As String = objNodes.Parent.Text

                            ServerName = strServerName
                            Collect(strServerName, strDomain, NTFSManagerCommon.mGlob.RetrieveDataFromConfiguration(), NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True))

                            ReferenceTreeNode = objNodes
                            ISScanProfile = True
                            ' This is the only branch in this handler that loads through
                            ' AddDCAllAccountsListToListView.
                            AddDCAllAccountsListToListView(objNodes, strServerName, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, NTFSManagerCommon.mGlob.CurrentPath(ENUMERATION, True), "NTFSSecurityManager-" & My.Computer.Name), True)

                        Else
                            Dim strDomain As String = String.Empty
                            If objNodes.Parent IsNot Nothing Then
                                strDomain = objNodes.Parent.Text
                            End If
                            Collect(strServerName, strDomain, NTFSManagerCommon.mGlob.RetrieveDataFromConfiguration(), NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True))

                            ServerName = strServerName
                            ReferenceTreeNode = objNodes
                            ISScanProfile = True
                            AddAllWksAccountsListToListView(objNodes, strServerName, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, NTFSManagerCommon.mGlob.CurrentPath(ENUMERATION, True), "NTFSSecurityManager-" & My.Computer.Name), True)

                        End If

                    ElseIf objNodes.Parent.Tag = WK_KEY Then


                        Dim strDomain As String = String.Empty
                        If objNodes.Parent IsNot Nothing Then
                            strDomain = objNodes.Parent.Text
                        End If
                        Collect(strServerName, strDomain, NTFSManagerCommon.mGlob.RetrieveDataFromConfiguration(), NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True))

                        ServerName = strServerName
                        ReferenceTreeNode = objNodes
                        ISScanProfile = True
                        AddAllWksAccountsListToListView(objNodes, strServerName, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, NTFSManagerCommon.mGlob.CurrentPath(ENUMERATION, True), "NTFSSecurityManager-" & My.Computer.Name), True)

                    Else

                        ' Any other parent also loads as a workstation, with the parent's text as
                        ' the domain.
                        Dim strDomain As String = String.Empty
                        If objNodes.Parent IsNot Nothing Then
                            strDomain = objNodes.Parent.Text
                        End If
                        Collect(strServerName, strDomain, NTFSManagerCommon.mGlob.RetrieveDataFromConfiguration(), NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True))

                        ServerName = strServerName
                        ReferenceTreeNode = objNodes
                        ISScanProfile = True
                        AddAllWksAccountsListToListView(objNodes, strServerName, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, NTFSManagerCommon.mGlob.CurrentPath(ENUMERATION, True), "NTFSSecurityManager-" & My.Computer.Name), True)

                    End If

                End If

            End If

            Application.DoEvents()

            Me.Text = ""
        End If

        ' Expanding the ROOT_SCAN node enumerates users for each server node beneath it.
        If objNodes.Tag = ROOT_SCAN Then

            TraverseEachServerNodeAndEnumerateUsers(objNodes)

        End If

    End Sub

    ''' <summary>
    ''' Handles node clicks and is also called directly from HandleNodeSelected. Under On Error
    ''' Resume Next, a failing statement is skipped and the handler carries on with the next one.
    ''' </summary>
    Private Sub HandleNodeCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwUserListServers.NodeMouseClick

        Dim intCount As Short


        Dim objNodes As TreeNode

        objNodes = e.Node

        On Error Resume Next

        ' While _isDirty is True every click is ignored; HandleNodeSelected clears it before
        ' calling in directly.
        If _isDirty = True Then Exit Sub

        ' Checkbox code near the root node
        If objNodes.ImageKey = "unchecked1" Or objNodes.ImageKey = "checked1" Then
            ' Both flags are one-shot. Whichever one is set, both are cleared and this click is
            ' ignored, but only for nodes showing a checkbox image.
            If _skipNextCheck = True Then _skipNextCheck = False : _ignoreCheckChange = False : Exit Sub
            If _ignoreCheckChange = True Then _ignoreCheckChange = False : _skipNextCheck = False : Exit Sub
        End If


        ' The toggle only swaps "unchecked1" and "checked1". Nodes with other image keys keep
        ' their image but still run the steps below.
        tvwUserListServers.SelectedNode = objNodes
        If objNodes.ImageKey = "unchecked1" Then
            tvwUserListServers.SelectedNode.ImageKey = "checked1"
            tvwUserListServers.SelectedNode.SelectedImageKey = "checked1"
        ElseIf objNodes.ImageKey = "checked1" Then
            tvwUserListServers.SelectedNode.ImageKey = "unchecked1"
            tvwUserListServers.SelectedNode.SelectedImageKey = "unchecked1"
        End If

        ' The OK button state is recomputed after every toggle, from the whole tree.
        Me.OkButton.Enabled = HasCheckedServerNode()

        ' Checking the ROOT_SCAN node enumerates users right away; unchecking it does nothing
        ' extra here.
        If objNodes.Tag = ROOT_SCAN And objNodes.ImageKey = "checked1" Then
            TraverseEachServerNodeAndEnumerateUsers(objNodes)
        End If

        ' For a leaf, the parent's image is refreshed and the counter moves by one. The direction
        ' follows the node's Checked property, not its image key.
        If objNodes.GetNodeCount(False) = 0 Then

            SetParentNodeChkImage(objNodes)

            If objNodes.Checked = True Then
                _checkedLeafCount = _checkedLeafCount + 1
            Else
                _checkedLeafCount = _checkedLeafCount - 1
            End If
        Else
            ' A server's new image is copied to its direct children only. Deeper descendants keep
            ' their images.
            If objNodes.Tag = "server" Or objNodes.Tag = "scanserver" Then

                If (objNodes.ImageKey = "checked1") Then
                    If objNodes.Nodes.Count > 0 Then
                        For Each subNode As TreeNode In objNodes.Nodes
                            If (subNode.ImageKey = "unchecked1") Then
                                subNode.ImageKey = "checked1"
                            End If
                        Next
                    End If
                ElseIf (objNodes.ImageKey = "unchecked1") Then
                    If objNodes.Nodes.Count > 0 Then
                        For Each subNode As TreeNode In objNodes.Nodes
                            If (subNode.ImageKey = "checked1") Then
                                subNode.ImageKey = "unchecked1"
                            End If
                        Next
                    End If
                End If

            End If


            If objNodes.Parent IsNot Nothing Then
                SetParentNodeChkImage(objNodes)
            End If


            If objNodes.Checked = True Then
                _checkedLeafCount = _checkedLeafCount + intCount
            Else
                _checkedLeafCount = _checkedLeafCount - intCount
            End If
        End If

    End Sub

    ''' <summary>
    ''' Walks the root nodes in order and stops at the first checked node that qualifies. A node
    ''' qualifies by showing "checked1" and having a server, scanserver, ROOT_SCAN or scanuserserver
    ''' tag, or a tag starting with the literal prefix. Example: a checked "server" under an
    ''' unchecked domain still returns True.
    ''' </summary>
    Private Function HasCheckedServerNode() As Boolean
        Dim blnFound As Boolean
        Dim strTagValue As String
        For Each objNode As TreeNode In tvwUserListServers.Nodes
            strTagValue = objNode.Tag
            If objNode.ImageKey = "checked1" AndAlso (objNode.Tag = "server" Or objNode.Tag = "scanserver" Or objNode.Tag = ROOT_SCAN Or objNode.Tag = "scanuserserver" Or strTagValue.StartsWith("*$^&@") = True) Then
                blnFound = True
                Exit For
            End If
            SearchCheckedServer(objNode, blnFound)
            If blnFound = True Then
                Exit For
            End If
        Next
        Return blnFound
    End Function

    ''' <summary>
    ''' Depth-first search in pre-order. The ByRef flag lets each caller stop its own loop once any
    ''' descendant matches, so no further siblings are visited.
    ''' </summary>
    Private Sub SearchCheckedServer(ByVal objNode As TreeNode, ByRef blnFound As Boolean)
        Dim strTagValue As String = objNode.Tag
        If objNode.ImageKey = "checked1" AndAlso (objNode.Tag = "server" Or objNode.Tag = "scanserver" Or objNode.Tag = ROOT_SCAN Or objNode.Tag = "scanuserserver" Or strTagValue.StartsWith("*$^&@") = True) Then
            blnFound = True
            Exit Sub
        Else
            For Each node As TreeNode In objNode.Nodes
                SearchCheckedServer(node, blnFound)
                If blnFound = True Then
                    Exit For
                End If
            Next
        End If
    End Sub

    Public Sub ProcessManualUserServerInput(ByVal strServerName As String, ByVal blnIsRefresh As Boolean, ByVal ReferenceNode As TreeNode)

            Dim SPAccountList As List(Of String)

            Dim i As Int16 = Replace("Report255", "Report", "")
            If i > 220 Then
                SPAccountList = New List(Of String)
                If Not SPAccountList.Contains(strServerName) Then
                    SPAccountList.Add(strServerName)
                End If
                Cursor.Current = Cursors.WaitCursor
                Cursor.Current = Cursors.Default
            End If


    End Sub

    Public Sub AddAllItems()
        Try

        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddAllItems")
        End Try
    End Sub

    ''' <summary>
    ''' Runs when objStatusUpdater starts a named process, showing a marquee bar that cannot be
    ''' cancelled. The names dispatch to the same loaders used on expand, with the fields stored by
    ''' HandleNodeSelected. Unknown names do nothing, and exceptions are logged rather than
    ''' rethrown.
    ''' </summary>
    Private Sub OnProcessStart(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True
        Try

            Select Case e.ProcessName
                Case "AddItems"
                    AddAllItems()
                Case "AddAllDCAccounts"
                    AddDCAllAccountsListToListView(ReferenceTreeNode, ServerName, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, NTFSManagerCommon.mGlob.CurrentPath(ENUMERATION, True), "NTFSSecurityManager-" & My.Computer.Name), ISScanProfile)
                Case "AddAllWKAccounts"
                    AddAllWksAccountsListToListView(ReferenceTreeNode, ServerName, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, NTFSManagerCommon.mGlob.CurrentPath(ENUMERATION, True), "NTFSSecurityManager-" & My.Computer.Name), ISScanProfile)
            End Select


        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "objStatusUpdater_ProcessStart")
        End Try
  
    End Sub

    ''' <summary>
    ''' Copies items from lvwlst into tlv, skipping any whose Text ListItemPresent already finds in
    ''' tlv, so duplicates by Text are added only once.
    ''' </summary>
    Private Sub MergeListItems(ByRef lvwlst As ListView, ByRef tlv As ListView)
        Dim objNewItem As New ListViewItem
        Dim strName As String = String.Empty
        Dim objSourceItem As ListViewItem
        Dim strSIDData As String
        Dim objListSub As ListViewItem.ListViewSubItem

        strSIDData = String.Empty
        Try

            For Each objSourceItem In lvwlst.Items
                If Not ListItemPresent(tlv, objSourceItem.Text) Then


                    ' The new item uses the source Text as both key and text, with an empty image
                    ' key.
                    objNewItem = tlv.Items.Add(objSourceItem.Text, objSourceItem.Text, "")

                    ' A freshly added item has a single subitem, its own Text, so the Else branch
                    ' is what normally runs. When more than two subitems exist, the source's
                    ' second column instead overwrites subitem 0, the item's own Text.
                    If objNewItem.SubItems.Count > 2 Then
                        strName = objSourceItem.SubItems(1).Text

                        strSIDData = CStr(objSourceItem.SubItems(1).Tag)

                        objNewItem.SubItems.Item(0).Text = strName
                        objNewItem.SubItems.Item(0).Tag = strSIDData


                    Else

                        ' Inserts the source's name column at index 1, carrying its Tag (the SID
                        ' data) along with it.
                        objListSub = New System.Windows.Forms.ListViewItem.ListViewSubItem
                        strName = objSourceItem.SubItems(1).Text
                        objListSub.Text = strName
                        objListSub.Tag = objSourceItem.SubItems(1).Tag
                        objNewItem.SubItems.Insert(1, objListSub)

                    End If

                End If

            Next

        Catch ex As Exception
            ' On an error the loop stops, items already added stay in tlv, and the error is logged
            ' under the name "AllSelectedEnumAccounts".
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AllSelectedEnumAccounts")
        End Try

    End Sub

End Class
End Namespace
