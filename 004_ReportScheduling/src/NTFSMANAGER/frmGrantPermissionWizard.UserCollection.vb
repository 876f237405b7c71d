' Turns the marked nodes of a share tree into rows of two list views. Shared folders go to
' lvwFolders along with their subfolder options, and accounts go to lvwSelectedAccounts. Each
' Collect routine scans the top-level nodes and passes every one of them to
' SearchSharesSubNodesUsers, which recurses depth-first through all descendants. A node qualifies
' when it is marked and its Tag starts with the marker prefix, which most variants strip to get
' the account text. Repeats are skipped when the lowercase item key or ListItemPresent finds them,
' and every method except the click handler logs failures through WriteToLog instead of raising
' them.
Imports NTFSManagerCommon.mGlob

Namespace NTFSMANAGER
Partial Public Class frmGrantPermissionWizard
    Inherits Form

    ''' <summary>
    ''' Adds one shared-folder row to lstv, keyed by the lowercased share name, unless that key is
    ''' already present; in an evaluation build the list is capped at five rows. After the name, the
    ''' row gets two subitems: the IncludeSubFolders flag as text, then SubFolderLevel, where 0 is
    ''' shown as All. For example, a share with IncludeSubFolders True and level 3 becomes a row
    ''' reading name, True, 3.
    ''' </summary>
    Private Sub AddSharedFolderToListviewWithLimit(ByRef lstv As ListView, ByRef strSharePointName As String, ByVal strLocalPath As String)

        Dim lvwItem As ListViewItem
        Dim objNTFS As ReportScheduling.SharedFolderOptions
        Dim blnIncludeSubFolder As Boolean
        Dim shtSubFolderLevel As Short

        Try
            ' Re-evaluated on every call, so the cap follows the current value of
            ' gFennodexEvalType.
            If gVssEvalType = VSSEvalType.VssEvalTypeEval Then
                _isEvaluationVersion = True
            Else
                _isEvaluationVersion = False
            End If
            If Not lstv Is Nothing Then
                Err.Clear()
                ' Items.Item with a string key returns Nothing when no row has that key, and that
                ' is the only case in which a row is added; an existing row is left as it is and
                ' not refreshed.
                lvwItem = lstv.Items.Item(LCase(strSharePointName))
                If lvwItem Is Nothing Then
                    If Not _isEvaluationVersion Then
                        ' Items.Add(key, text, imageKey): the lowercase name becomes the key used
                        ' by the lookup above, the original spelling is the shown text, and
                        ' strLocalPath is passed as the image key.
                        lvwItem = lstv.Items.Add(LCase(strSharePointName), strSharePointName, strLocalPath)
                        Err.Clear()
                        ' A fresh SharedFolderOptions object is used only to read the two
                        ' subfolder settings it reports once SharedFolderName is set; it is
                        ' dropped right after those reads.
                        objNTFS = New ReportScheduling.SharedFolderOptions
                        objNTFS.SharedFolderName = strSharePointName
                        blnIncludeSubFolder = objNTFS.IncludeSubFolders
                        shtSubFolderLevel = objNTFS.SubFolderLevel
                        objNTFS = Nothing
                        ' A row just created by Add holds only subitem 0, its own text, so Count
                        ' is 1 and the Insert branch runs, which puts the flag at index 1.
                        If lvwItem.SubItems.Count > 1 Then
                            lvwItem.SubItems(0).Text = blnIncludeSubFolder
                        Else
                            ' The Boolean becomes the subitem text True or False through implicit
                            ' conversion.
                            lvwItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnIncludeSubFolder))
                        End If
                        ' A level of 0 is displayed as All; any other level, such as 2, is shown
                        ' as its number.
                        If shtSubFolderLevel = 0 Then
                            If lvwItem.SubItems.Count > 2 Then
                                lvwItem.SubItems(1).Text = "All"
                            Else
                                ' After the flag insert the row has two subitems, so inserting at
                                ' index 2 appends the level as the third column.
                                lvwItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                            End If
                        Else
                            If lvwItem.SubItems.Count > 2 Then
                                lvwItem.SubItems(1).Text = shtSubFolderLevel
                            Else
                                lvwItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, shtSubFolderLevel))
                            End If
                        End If
                        lvwItem.Checked = True
                    Else
                        ' Evaluation cap: with 4 rows the share is added as the fifth; with 5 rows
                        ' Count < 5 fails and a sixth is refused.
                        If lstv.Items.Count < 5 Then
                            ' These are the same steps as the unrestricted branch above, so the
                            ' two blocks must be kept in step.
                            lvwItem = lstv.Items.Add(LCase(strSharePointName), strSharePointName, strLocalPath)
                            Err.Clear()
                            objNTFS = New ReportScheduling.SharedFolderOptions
                            objNTFS.SharedFolderName = strSharePointName
                            blnIncludeSubFolder = objNTFS.IncludeSubFolders
                            shtSubFolderLevel = objNTFS.SubFolderLevel
                            objNTFS = Nothing
                            If lvwItem.SubItems.Count > 1 Then
                                lvwItem.SubItems(0).Text = blnIncludeSubFolder
                            Else
                                lvwItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnIncludeSubFolder))
                            End If
                            If shtSubFolderLevel = 0 Then
                                If lvwItem.SubItems.Count > 2 Then
                                    lvwItem.SubItems(1).Text = "All"
                                Else
                                    lvwItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                                End If
                            Else
                                If lvwItem.SubItems.Count > 2 Then
                                    lvwItem.SubItems(1).Text = shtSubFolderLevel
                                Else
                                    lvwItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, shtSubFolderLevel))
                                End If
                            End If
                            lvwItem.Checked = True
                        Else
                            ' IsAddingFolder limits the notice to one message: it is set before
                            ' the box is shown, so later refusals return silently while it stays
                            ' True.
                            If Not IsAddingFolder Then
                                IsAddingFolder = True
                                MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.Information, "NTFS Security Manager")
                                Exit Sub
                            End If
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            ' Errors are logged rather than raised, so the caller's tree walk goes on; inside this
            ' Catch, Err carries the number and description of the caught exception.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "AddCollectedSharedFolderToListview")
        End Try

    End Sub

    ''' <summary>
    ''' This variant tests each node's Checked state rather than its image key, and adds qualifying
    ''' shares to lvwFolders through the capped folder adder with an empty local path. Only
    ''' top-level nodes are examined here; deeper nodes go through the recursive
    ''' SearchSharesSubNodesUsers call, which adds accounts, not folders.
    ''' </summary>
    Public Sub CollectSelectedUsers1(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)

        Dim nodesN As TreeNode
        Dim strSYD As String = String.Empty
        Dim strHostName As String = String.Empty
        Dim blnIsLocalUSer As Boolean = False
        Dim shtSubFolderLevel As Integer = 0

        Try
            For Each nodesN In trvShareFolder.Nodes
                If (Not nodesN Is Nothing) And nodesN.ImageKey = "checked1" Then
                    strHostName = nodesN.Tag
                End If
                If nodesN.Checked Then
                    strSYD = nodesN.Tag
                    If Not blnIsCanelled Then
                        If Not String.IsNullOrEmpty(strSYD) Then
                            ' Only tags that start with the marker prefix count; other checked
                            ' nodes are passed over here but are still searched below.
                            If strSYD.StartsWith("*$^&@") Then
                                AddSharedFolderToListviewWithLimit(lvwFolders, nodesN.Text, "")
                            End If
                        End If
                    End If
                End If
                ' This runs for every top-level node, marked or not, so marked descendants of
                ' unmarked parents are still collected.
                Call SearchSharesSubNodesUsers(nodesN, blnIsCanelled, blnCollect)
            Next nodesN

        Catch ex As Exception
            ' A single exception ends the whole loop, so top-level nodes after the failing one are
            ' not visited.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "CollectSelectedUsers")
        End Try
    End Sub
    ''' <summary>
    ''' Tests PresentNode and then each child, and adds accounts whose image key is checked1 and
    ''' whose Tag carries the marker. The account text passed is the node's grandparent text, not
    ''' the tag, and the local path is empty. Recursion goes into SearchSharesSubNodesUsers, not
    ''' into this variant.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers1(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

        Dim childNodes As TreeNode
        Dim strSYD As String = String.Empty
        Dim strHostName As String = String.Empty
        Dim blnIsLocalUser As Boolean = False
        Dim shtSubFolderLevel As Integer = 0
        Dim strPath As String

        Try
            If (Not PresentNode Is Nothing) And PresentNode.ImageKey = "checked1" Then
                strHostName = PresentNode.Tag
            End If
            strPath = String.Empty
            If PresentNode.ImageKey = "checked1" Then
                strSYD = PresentNode.Tag
            End If
            If Not blnIsCancelled Then
                If Not String.IsNullOrEmpty(strSYD) Then
                    If strSYD.StartsWith("*$^&@") Then
                        ' A marked node must have both a parent and a grandparent; with fewer
                        ' ancestors this line throws and the catch ends the call.
                        AddCollectedUserToListview(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text, "")
                    End If
                End If
            End If
            If PresentNode.Nodes.Count > 0 Then

                ' Each marked child is offered here and offered again when the recursive call
                ' treats it as PresentNode; the ListItemPresent check in
                ' AddCollectedUserToListview stops the second offer from adding a row.
                For Each childNodes In PresentNode.Nodes
                    If Not childNodes Is Nothing Then
                        strHostName = String.Empty
                        strHostName = childNodes.Tag
                        strSYD = String.Empty
                        If childNodes.ImageKey = "checked1" Then
                            strSYD = childNodes.Tag
                            If Not blnIsCancelled Then
                                If Not String.IsNullOrEmpty(strSYD) Then
                                    If strSYD.StartsWith("*$^&@") Then
                                        AddCollectedUserToListview(lvwFolders, childNodes.Text, childNodes.Parent.Parent.Text, "")
                                    End If
                                End If
                            End If
                        End If
                    End If
                    Call SearchSharesSubNodesUsers(childNodes, blnIsCancelled, blnCollect)
                Next childNodes
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Unlimited counterpart of AddSharedFolderToListviewWithLimit: it uses the same key check and
    ''' the same two option columns, with no evaluation cap.
    ''' </summary>
    Private Sub AddSharedFolderToListview(ByRef lstv As ListView, ByRef strSharePointName As String, ByVal strLocalPath As String)

        Dim lvwItem As ListViewItem
        Dim objNTFS As ReportScheduling.SharedFolderOptions
        Dim blnIncludeSubFolder As Boolean
        Dim shtSubFolderLevel As Short

        Try
            If Not lstv Is Nothing Then
                Err.Clear()
                lvwItem = lstv.Items.Item(LCase(strSharePointName))
                ' Because the key is lowercased, Share and SHARE map to one row, and a repeat call
                ' leaves the first row unchanged.
                If lvwItem Is Nothing Then
                    lvwItem = lstv.Items.Add(LCase(strSharePointName), strSharePointName, strLocalPath)
                    Err.Clear()
                    objNTFS = New ReportScheduling.SharedFolderOptions
                    objNTFS.SharedFolderName = strSharePointName
                    blnIncludeSubFolder = objNTFS.IncludeSubFolders
                    shtSubFolderLevel = objNTFS.SubFolderLevel
                    objNTFS = Nothing
                    If lvwItem.SubItems.Count > 1 Then
                        lvwItem.SubItems(0).Text = blnIncludeSubFolder
                    Else
                        lvwItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnIncludeSubFolder))
                    End If
                    If shtSubFolderLevel = 0 Then
                        If lvwItem.SubItems.Count > 2 Then
                            lvwItem.SubItems(1).Text = "All"
                        Else
                            lvwItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If lvwItem.SubItems.Count > 2 Then
                            lvwItem.SubItems(1).Text = shtSubFolderLevel
                        Else
                            lvwItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, shtSubFolderLevel))
                        End If
                    End If
                    lvwItem.Checked = True
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "AddCollectedSharedFolderToListview")
        End Try

    End Sub

    ''' <summary>
    ''' Adds strSharePointName to lvwSelectedAccounts as both the display name and the account, with
    ''' an empty third value, unless ListItemPresent already finds it there.
    ''' </summary>
    Private Sub AddCollectedUserIfAbsent(ByRef lstv As ListView, ByRef strSharePointName As String, ByVal strLocalPath As String)
        Try
            If Not DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, strSharePointName) Then
                AddAccountItem(lvwSelectedAccounts, strSharePointName, strSharePointName, "")
                ' Selects whichever row is last after the add; any earlier selection is not
                ' cleared here.
                lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub
    ''' <summary>
    ''' This variant strips the marker to build the account text, so a tag made of the marker
    ''' followed by " abc " yields "abc". Top-level accounts get an empty local path.
    ''' </summary>
    Public Sub CollectSelectedUsers23(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)

        Dim nodesN As TreeNode
        Dim strSYD As String = String.Empty
        Dim strHostName As String = String.Empty
        Dim blnIsLocalUSer As Boolean = False
        Dim shtSubFolderLevel As Integer = 0
        Dim strPath As String

        Try
            For Each nodesN In trvShareFolder.Nodes
                If (Not nodesN Is Nothing) And nodesN.ImageKey = "checked1" Then
                    strHostName = nodesN.Tag
                End If
                If nodesN.ImageKey = "checked1" Then
                    strSYD = nodesN.Tag
                    ' Replace runs before the empty check below, so a marked node whose Tag is
                    ' Nothing throws here and the catch stops the whole loop. Replace also removes
                    ' every occurrence of the marker, not only the leading one.
                    strPath = strSYD.Replace("*$^&@", "").Trim()
                    If Not blnIsCanelled Then
                        If Not String.IsNullOrEmpty(strSYD) Then
                            If strSYD.StartsWith("*$^&@") Then
                                AddCollectedUserToListview(lvwFolders, nodesN.Text, strPath, "")
                            End If
                        End If
                    End If
                End If
                Call SearchSharesSubNodesUsers(nodesN, blnIsCanelled, blnCollect)
            Next nodesN

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "CollectSelectedUsers")
        End Try
    End Sub
    ''' <summary>
    ''' Works like SearchSharesSubNodesUsers1, except that the account is the tag with the marker
    ''' stripped and the grandparent's text becomes the local path.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers23(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

        Dim childNodes As TreeNode
        Dim strSYD As String = String.Empty
        Dim strHostName As String = String.Empty
        Dim blnIsLocalUser As Boolean = False
        Dim shtSubFolderLevel As Integer = 0
        Dim strPath As String

        Try
            If (Not PresentNode Is Nothing) And PresentNode.ImageKey = "checked1" Then
                strHostName = PresentNode.Tag
            End If
            If PresentNode.ImageKey = "checked1" Then
                strSYD = PresentNode.Tag
            End If
            ' For an unmarked PresentNode, strSYD is still String.Empty, so Replace gives an empty
            ' path and the add below is skipped.
            strPath = strSYD.Replace("*$^&@", "").Trim()
            If Not blnIsCancelled Then
                If Not String.IsNullOrEmpty(strSYD) Then
                    If strSYD.StartsWith("*$^&@") Then
                        ' Both ancestors are needed here, even for a marked top-level node; a
                        ' missing one throws and ends this call.
                        AddCollectedUserToListview(lvwFolders, PresentNode.Text, strPath, PresentNode.Parent.Parent.Text)
                    End If
                End If
            End If
            If PresentNode.Nodes.Count > 0 Then

                For Each childNodes In PresentNode.Nodes
                    If Not childNodes Is Nothing Then
                        strHostName = String.Empty
                        strHostName = childNodes.Tag
                        strSYD = String.Empty
                        If childNodes.ImageKey = "checked1" Then
                            strSYD = childNodes.Tag
                            strPath = strSYD.Replace("*$^&@", "").Trim()
                            If Not blnIsCancelled Then
                                If Not String.IsNullOrEmpty(strSYD) Then
                                    If strSYD.StartsWith("*$^&@") Then
                                        AddCollectedUserToListview(lvwFolders, childNodes.Text, strPath, childNodes.Parent.Parent.Text)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    Call SearchSharesSubNodesUsers(childNodes, blnIsCancelled, blnCollect)
                Next childNodes
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SearchSharesSubNodes")
        End Try
    End Sub
    ''' <summary>
    ''' Main entry point: works like CollectSelectedUsers23, but nodes tagged server or scanserver
    ''' are never taken as accounts, even when they are marked.
    ''' </summary>
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)

        Dim nodesN As TreeNode
        Dim strSYD As String = String.Empty
        Dim strHostName As String = String.Empty
        Dim blnIsLocalUSer As Boolean = False
        Dim shtSubFolderLevel As Integer = 0
        Dim strPath As String

        Try
            For Each nodesN In trvShareFolder.Nodes
                If (Not nodesN Is Nothing) And nodesN.ImageKey = "checked1" And Not (nodesN.Tag = "server" Or nodesN.Tag = "scanserver") Then
                    strHostName = nodesN.Tag
                End If
                ' Tag is an Object compared late-bound with strings, so a Nothing tag matches
                ' neither word and is not excluded; the Replace below then throws on it and the
                ' catch ends the loop.
                If nodesN.ImageKey = "checked1" And Not (nodesN.Tag = "server" Or nodesN.Tag = "scanserver") Then
                    strSYD = nodesN.Tag
                    strPath = strSYD.Replace("*$^&@", "").Trim()
                    If Not blnIsCanelled Then
                        If Not String.IsNullOrEmpty(strSYD) Then
                            If strSYD.StartsWith("*$^&@") Then
                                ' Top-level accounts get an empty local path. The recursive call
                                ' below offers the same node again, also with an empty path
                                ' because it has no parent, and the presence check keeps a single
                                ' row.
                                AddCollectedUserToListview(lvwFolders, nodesN.Text, strPath, "")
                            End If
                        End If
                    End If
                End If
                ' Every top-level node is searched, including excluded and unmarked ones.
                Call SearchSharesSubNodesUsers(nodesN, blnIsCanelled, blnCollect)
            Next nodesN

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "CollectSelectedUsers")
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first walk that adds each qualifying account at or below PresentNode to
    ''' lvwSelectedAccounts. PresentNode is tested first; then each child is tested in the loop and
    ''' recursed into, so any node below the top level is offered twice and kept once by the
    ''' presence check. The local path is the text of the node's grandparent.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

        Dim childNodes As TreeNode
        Dim strSYD As String = String.Empty
        Dim strHostName As String = String.Empty
        Dim blnIsLocalUser As Boolean = False
        Dim shtSubFolderLevel As Integer = 0
        Dim strPath As String

        Try
            If (Not PresentNode Is Nothing) And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strHostName = PresentNode.Tag
            End If
            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strSYD = PresentNode.Tag
            End If
            ' For an unmarked or excluded PresentNode, strSYD stays String.Empty, which gives an
            ' empty path and no add.
            strPath = strSYD.Replace("*$^&@", "").Trim()
            If Not blnIsCancelled Then
                If Not String.IsNullOrEmpty(strSYD) Then
                    If strSYD.StartsWith("*$^&@") Then
                        ' A marked root PresentNode gets an empty local path. Any other marked
                        ' PresentNode must have a grandparent. If it has none, the
                        ' exception ends this call and the rest of this subtree is not visited.
                        AddCollectedUserToListview(lvwFolders, PresentNode.Text, strPath, If(PresentNode.Parent Is Nothing, "", PresentNode.Parent.Parent.Text))
                    End If
                End If
            End If
            If PresentNode.Nodes.Count > 0 Then

                For Each childNodes In PresentNode.Nodes
                    If Not childNodes Is Nothing Then
                        strHostName = String.Empty
                        strHostName = childNodes.Tag
                        strSYD = String.Empty
                        ' Children get the same server and scanserver exclusion as PresentNode.
                        If childNodes.ImageKey = "checked1" And Not (childNodes.Tag = "server" Or childNodes.Tag = "scanserver") Then
                            strSYD = childNodes.Tag
                            strPath = strSYD.Replace("*$^&@", "").Trim()
                            If Not blnIsCancelled Then
                                If Not String.IsNullOrEmpty(strSYD) Then
                                    If strSYD.StartsWith("*$^&@") Then
                                        ' A child of a top-level PresentNode has no grandparent,
                                        ' so for a marked child carrying the marker
                                        ' Parent.Parent.Text throws; the catch then ends this
                                        ' call, and that child's subtree and its later siblings
                                        ' are not visited.
                                        AddCollectedUserToListview(lvwFolders, childNodes.Text, strPath, childNodes.Parent.Parent.Text)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Recursion happens for every child, marked or not, so all descendants are
                    ' reached; blnIsCancelled stops adds but not the walk.
                    Call SearchSharesSubNodesUsers(childNodes, blnIsCancelled, blnCollect)
                Next childNodes
            End If

        Catch ex As Exception
            ' Each call logs its own failures, so an error deep in the tree ends only that
            ' subtree's walk and the caller's loop continues.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Adds one account row to lvwSelectedAccounts unless ListItemPresent finds strSharePointName
    ''' there. The name, account and local path go to AddAccountItem in that order, and the last row
    ''' is then selected.
    ''' </summary>
    Private Sub AddCollectedUserToListview(ByRef lstv As ListView, ByRef strSharePointName As String, ByRef strUserAccount As String, ByVal strLocalPath As String)
        Try
            If Not DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, strSharePointName) Then
                AddAccountItem(lvwSelectedAccounts, strSharePointName, strUserAccount, strLocalPath)
                lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "AddCollectedUsersToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Removes rows from lvwFolders through RemoveListItem, then keeps cmdCancel enabled only while
    ''' lvwFolders still has rows, so removing the last row disables it.
    ''' </summary>
    Private Sub OnRemoveFolderClick(ByVal sender As Object, ByVal e As EventArgs) Handles _cmdAddAccount.Click
        RemoveListItem(lvwFolders)
        cmdCancel.Enabled = lvwFolders.Items.Count > 0
    End Sub
End Class
End Namespace
