' Gathers the nodes a user marked in server, share and account tree views and turns them into rows
' of the export form's list views. A node counts as marked when its ImageKey is "checked1" (one
' path reads the Checked property instead) and its Tag begins with the "*$^&@" marker. Stripping
' that marker from the tag yields the display name. Each Collect method loops over the root nodes
' and passes every root to a Search method that examines the node itself, then its children,
' recursively. Rows are keyed by lower-cased name, and each method catches and logs its own
' exceptions through mGlob.WriteToLog, so a failure in one subtree ends only that call.
Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Scans only the root level of trvShareFolder; deeper levels go to SearchSharesSubNodes, which
    ''' receives every root whether or not it matched. blnCollect controls recording share options
    ''' and blnIsCanelled controls adding list rows, so the two outputs can be switched
    ''' independently.
    ''' </summary>
    Public Sub CollectSelectedShares23(ByRef trvShareFolder As System.Windows.Forms.TreeView, _
    ByVal blnIsCanelled As Boolean, _
   ByVal blnCollect As Boolean)
        Dim ShareClsRef As SharedFolderOptions
        Dim strSelectedUsers As String = String.Empty
        Dim strSelectedFolders As String = String.Empty
        Dim blnIncludeSubs As Boolean = False
        Dim resultrecord As Integer = 0

        Try
            Dim Node As TreeNode
            Dim strShareName As String

            ' Each root is tested twice below, once as a share to record and once as an item to
            ' list, and the two tests look for different tag values.
            For Each Node In trvShareFolder.Nodes
                If (Not Node Is Nothing) And Node.ImageKey = "checked1" Then
                    strSelectedFolders = Node.Tag

                    ' A root is recorded here only when its tag is exactly "#SHARE#", which is a
                    ' different test from the marker prefix used for list rows.
                    If blnCollect AndAlso Not String.IsNullOrEmpty(strSelectedFolders) AndAlso strSelectedFolders = "#SHARE#" Then
                        ShareClsRef = New SharedFolderOptions
                        ShareClsRef.SharedFolderName = Node.Text
                        blnIncludeSubs = ShareClsRef.IncludeSubFolders
                        resultrecord = ShareClsRef.SubFolderLevel
                        ' The lower-cased node text is the key, so "Data" and "DATA" produce one
                        ' entry and whichever is recorded first is kept.
                        If Not _addedShares.Contains(LCase(Node.Text)) Then
                            _addedShares.Add(ShareClsRef, LCase(Node.Text))
                        End If
                        ShareClsRef = Nothing
                    End If
                End If


                If Node.ImageKey = "checked1" Then
                    strSelectedUsers = Node.Tag

                    ' Rows are added only when the caller did not cancel and the tag carries the
                    ' marker prefix, for example a tag "*$^&@ Finance".
                    If Not blnIsCanelled AndAlso (Not String.IsNullOrEmpty(strSelectedUsers) AndAlso strSelectedUsers.StartsWith("*$^&@")) Then
                        strShareName = strSelectedUsers.Replace("*$^&@", "").Trim()

                        ' When the grandparent's tag is "WKC" or "DC" the great-grandparent's text
                        ' is the server name, otherwise the grandparent's text is; for A > B(tag
                        ' "DC") > C > node and for A > B > node, A's text is passed in both cases.
                        If (Node.Parent.Parent.Tag = "WKC" Or Node.Parent.Parent.Tag = "DC") Then
                            AddCollectedFolderItem(lvwFolders, Node.Text, Node.Parent.Parent.Parent.Text)
                        Else
                            AddCollectedFolderItem(lvwFolders, Node.Text, Node.Parent.Parent.Text)
                        End If


                    End If
                End If

                ' The subtree is searched for every root, matched or not, so marked nodes at any
                ' depth are found.
                SearchSharesSubNodes(Node, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            ' Err.Number and Err.Description describe the exception just caught; the log records
            ' the method name without its numeric suffix.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "CollectSelectedShares")
        End Try
    End Sub
    ''' <summary>
    ''' Handles one node and its subtree: PresentNode is tested first, then each direct child, then
    ''' each child is passed on for its own subtree. Unlike the root pass, share options are
    ''' recorded here for nodes whose tag starts with the marker prefix rather than equals
    ''' "#SHARE#".
    ''' </summary>
    Public Sub SearchSharesSubNodes23(ByRef PresentNode As System.Windows.Forms.TreeNode, _
    ByVal blnIsCancelled As Boolean, _
    ByVal blnCollect As Boolean)
        Dim Node As TreeNode
        Dim ShareClsRef As SharedFolderOptions
        Dim strSelectedUsers As String = String.Empty
        Dim strSelectedFolders As String = String.Empty
        Dim blnIncludeSubs As Boolean = False
        Dim resultrecord As Integer = 0
        Try

            If (Not PresentNode Is Nothing) And PresentNode.ImageKey = "checked1" Then
                strSelectedFolders = PresentNode.Tag

                If blnCollect AndAlso Not String.IsNullOrEmpty(strSelectedFolders) AndAlso strSelectedFolders.StartsWith("*$^&@") Then
                    ShareClsRef = New SharedFolderOptions
                    ShareClsRef.SharedFolderName = PresentNode.Text
                    blnIncludeSubs = ShareClsRef.IncludeSubFolders
                    resultrecord = ShareClsRef.SubFolderLevel
                    If Not _addedShares.Contains(LCase(PresentNode.Text)) Then
                        _addedShares.Add(ShareClsRef, LCase(PresentNode.Text))
                    End If
                    ShareClsRef = Nothing
                End If
            End If

            ' strSelectedUsers stays empty unless PresentNode is marked, which makes the test
            ' below fail for unmarked nodes.
            If PresentNode.ImageKey = "checked1" Then
                strSelectedUsers = PresentNode.Tag
            End If

            If Not blnIsCancelled AndAlso (Not String.IsNullOrEmpty(strSelectedUsers) AndAlso strSelectedUsers.StartsWith("*$^&@")) Then
                If (PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC") Then
                    AddCollectedFolderItem(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                Else
                    AddCollectedFolderItem(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
                End If


            End If


            ' Each child is tested in this loop before the recursive call searches below it, so a
            ' marked child's row is added from here with the child's own ancestors supplying the
            ' server name.
            If PresentNode.Nodes.Count > 0 Then
                For Each Node In PresentNode.Nodes
                    If Not Node Is Nothing Then
                        ' Both strings are reset per child so a tag read from an earlier sibling
                        ' cannot carry over into this child's tests.
                        strSelectedFolders = String.Empty
                        strSelectedFolders = Node.Tag
                        If blnCollect AndAlso Node.ImageKey = "checked1" AndAlso Not String.IsNullOrEmpty(strSelectedFolders) AndAlso strSelectedFolders.StartsWith("*$^&@") Then
                            ShareClsRef = New SharedFolderOptions
                            ShareClsRef.SharedFolderName = Node.Text
                            blnIncludeSubs = ShareClsRef.IncludeSubFolders
                            resultrecord = ShareClsRef.SubFolderLevel
                            If Not _addedShares.Contains(LCase(Node.Text)) Then
                                _addedShares.Add(ShareClsRef, LCase(Node.Text))
                            End If
                            ShareClsRef = Nothing
                        End If
                        strSelectedUsers = String.Empty
                        If (Node.ImageKey = "checked1") Then
                            strSelectedUsers = Node.Tag
                            If Not blnIsCancelled AndAlso (Not String.IsNullOrEmpty(strSelectedUsers) AndAlso strSelectedUsers.StartsWith("*$^&@")) Then

                                ' Node.Parent is PresentNode, so Node.Parent.Parent is
                                ' PresentNode's parent, and the same "WKC"/"DC" rule as at root
                                ' level picks the server name.
                                If (Node.Parent.Parent.Tag = "WKC" Or Node.Parent.Parent.Tag = "DC") Then
                                    AddCollectedFolderItem(lvwFolders, Node.Text, Node.Parent.Parent.Parent.Text)
                                Else
                                    AddCollectedFolderItem(lvwFolders, Node.Text, Node.Parent.Parent.Text)

                                End If

                            End If
                        End If
                    End If

                    ' The subtree below each child, matched or not, is searched next.
                    SearchSharesSubNodes(Node, blnIsCancelled, blnCollect)

                Next

            End If


        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Adds one row per folder to lvwList, keyed by the lower-cased name strFolderName. A name
    ''' already present in any casing is left untouched, so repeated calls are harmless. The server
    ''' name strServerName becomes both the image key and the Tag.
    ''' </summary>
    Private Sub AddCollectedFolderItem(ByRef lvwList As System.Windows.Forms.ListView, ByRef strFolderName As String, ByVal strServerName As String)
        Dim blnIncludeSubs As Boolean
        Dim shtSubFolderLevel As Short
        Dim objShareItm As ListViewItem
        Dim ShareClsRef As SharedFolderOptions
        Try
            Dim path As String = String.Empty
            If Not lvwList Is Nothing Then
                Err.Clear()
                ' Looking a row up by its string key returns Nothing when no row has that key,
                ' which is what the duplicate check below depends on.
                objShareItm = lvwList.Items(LCase(strFolderName))
                If (objShareItm Is Nothing) Then
                    ' For folder "Projects" on server "SRV1" the row gets key "projects", visible
                    ' text "Projects" and image key "SRV1".
                    objShareItm = lvwList.Items.Add(LCase(strFolderName), strFolderName, strServerName)
                    objShareItm.Tag = strServerName
                    Err.Clear()


                    ' A fresh SharedFolderOptions is built only to read the include-subfolders
                    ' flag and subfolder level it reports for this folder name; the object is not
                    ' kept.
                    ShareClsRef = New SharedFolderOptions
                    ShareClsRef.SharedFolderName = strFolderName
                    blnIncludeSubs = ShareClsRef.IncludeSubFolders
                    shtSubFolderLevel = ShareClsRef.SubFolderLevel
                    ShareClsRef = Nothing

                    ' A row just created by Items.Add holds a single subitem, its own text, so the
                    ' Insert branches run and the columns become name, include-subfolders flag,
                    ' level. The Boolean is written in its string form, "True" or "False".
                    If objShareItm.SubItems.Count > 1 Then
                        objShareItm.SubItems(0).Text = blnIncludeSubs
                    Else
                        objShareItm.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnIncludeSubs))
                    End If
                    ' A level of 0 is shown as "All"; any other level is shown as its number, so
                    ' level 3 appears as "3".
                    If shtSubFolderLevel = 0 Then
                        If objShareItm.SubItems.Count > 2 Then
                            objShareItm.SubItems(1).Text = "All"
                        Else
                            objShareItm.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If objShareItm.SubItems.Count > 2 Then
                            objShareItm.SubItems(1).Text = shtSubFolderLevel
                        Else
                            objShareItm.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, shtSubFolderLevel))
                        End If
                    End If
                    ' Only newly created rows are checked; a row that already existed keeps
                    ' whatever checked state it had.
                    objShareItm.Checked = True


                End If
            End If
        Catch ex As Exception
            ' Failures are logged under the name AddCollectedSharedFolderToListview, which
            ' AddFolderItemWithoutTag and AddSelectedAccountItem use as well.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "AddCollectedSharedFolderToListview")
        End Try
    End Sub
    ''' <summary>
    ''' Walks the roots like CollectSelectedUsers, but a root counts as selected when its Checked
    ''' property is set rather than by its image key. Matched roots go to lvwFolders through
    ''' AddCollectedFolderItem with an empty server name.
    ''' </summary>
    Public Sub CollectSelectedUsers1(ByRef trvShareFolder As System.Windows.Forms.TreeView, _
     ByVal blnIsCanelled As Boolean, _
    ByVal blnCollect As Boolean)
        Dim strSelectedUsers As String = String.Empty
        Dim strSelectedFolders As String = String.Empty
        Dim blnIncludeSubs As Boolean = False
        Dim resultrecord As Integer = 0

        Try
            Dim Node As TreeNode

            For Each Node In trvShareFolder.Nodes
                If (Not Node Is Nothing) And Node.ImageKey = "checked1" Then
                    strSelectedFolders = Node.Tag

                End If

                If Node.Checked Then
                    strSelectedUsers = Node.Tag
                    If Not blnIsCanelled AndAlso (Not String.IsNullOrEmpty(strSelectedUsers) AndAlso strSelectedUsers.StartsWith("*$^&@")) Then

                        AddCollectedFolderItem(lvwFolders, Node.Text, "")

                    End If
                End If
                ' Each root's subtree, the root itself included, is then handled by
                ' SearchSharesSubNodesUsers.
                SearchSharesSubNodesUsers(Node, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "CollectSelectedUsers")
        End Try
    End Sub
    ''' <summary>
    ''' Walks PresentNode's children and hands each to SearchSharesSubNodesUsers, which performs the
    ''' collection for that child and its subtree; the tag tests in this method add no rows
    ''' themselves.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers1(ByRef PresentNode As System.Windows.Forms.TreeNode, _
    ByVal blnIsCancelled As Boolean, _
    ByVal blnCollect As Boolean)
        Dim Node As TreeNode
        Dim strSelectedUsers As String = String.Empty
        Dim strSelectedFolders As String = String.Empty
        Dim blnIncludeSubs As Boolean = False
        Dim resultrecord As Integer = 0

        Try

            If (Not PresentNode Is Nothing) And PresentNode.ImageKey = "checked1" Then
                strSelectedFolders = PresentNode.Tag

            End If

            If PresentNode.ImageKey = "checked1" Then
                strSelectedUsers = PresentNode.Tag
            End If

            If Not blnIsCancelled AndAlso (Not String.IsNullOrEmpty(strSelectedUsers) AndAlso strSelectedUsers.StartsWith("*$^&@")) Then

            End If


            ' A leaf has no children, so the method returns without further calls.
            If PresentNode.Nodes.Count > 0 Then
                For Each Node In PresentNode.Nodes
                    If Not Node Is Nothing Then
                        strSelectedFolders = String.Empty
                        strSelectedFolders = Node.Tag
                        strSelectedUsers = String.Empty

                        If (Node.ImageKey = "checked1") Then
                            strSelectedUsers = Node.Tag
                            If Not blnIsCancelled AndAlso (Not String.IsNullOrEmpty(strSelectedUsers) AndAlso strSelectedUsers.StartsWith("*$^&@")) Then

                            End If
                        End If
                    End If

                    SearchSharesSubNodesUsers(Node, blnIsCancelled, blnCollect)

                Next

            End If


        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "SearchSharesSubNodes")
        End Try
    End Sub
    ''' <summary>
    ''' Builds a folder row the same way as AddCollectedFolderItem, with lower-cased key,
    ''' include-subfolders column and level column, but leaves the row's Tag as Nothing, so the
    ''' server name is held only as the image key.
    ''' </summary>
    Private Sub AddFolderItemWithoutTag(ByRef lvwList As System.Windows.Forms.ListView, ByRef strFolderName As String, ByVal strServerName As String)
        Dim blnIncludeSubs As Boolean
        Dim shtSubFolderLevel As Short
        Dim objShareItm As ListViewItem
        Dim ShareClsRef As SharedFolderOptions
        Try
            If Not lvwList Is Nothing Then
                Err.Clear()
                objShareItm = lvwList.Items(LCase(strFolderName))

                If (objShareItm Is Nothing) Then
                    objShareItm = lvwList.Items.Add(LCase(strFolderName), strFolderName, strServerName)
                    Err.Clear()


                    ShareClsRef = New SharedFolderOptions
                    ShareClsRef.SharedFolderName = strFolderName
                    blnIncludeSubs = ShareClsRef.IncludeSubFolders
                    shtSubFolderLevel = ShareClsRef.SubFolderLevel
                    ShareClsRef = Nothing

                    If objShareItm.SubItems.Count > 1 Then
                        objShareItm.SubItems(0).Text = blnIncludeSubs
                    Else
                        objShareItm.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnIncludeSubs))
                    End If
                    ' As in AddCollectedFolderItem, level 0 shows as "All" and any other level as
                    ' its number.
                    If shtSubFolderLevel = 0 Then
                        If objShareItm.SubItems.Count > 2 Then
                            objShareItm.SubItems(1).Text = "All"
                        Else
                            objShareItm.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If objShareItm.SubItems.Count > 2 Then
                            objShareItm.SubItems(1).Text = shtSubFolderLevel
                        Else
                            objShareItm.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, shtSubFolderLevel))
                        End If
                    End If
                    objShareItm.Checked = True


                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "AddCollectedSharedFolderToListview")
        End Try
    End Sub
    ''' <summary>
    ''' Only strAccountName and lvwSelectedAccounts are used, with strAccountName passed as both
    ''' text arguments. An account already listed is skipped and the selection is not moved.
    ''' </summary>
    Private Sub AddSelectedAccountItem(ByRef lvwList As System.Windows.Forms.ListView, ByRef strAccountName As String, ByVal strServerName As String)

        Try

            If Not DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, strAccountName) Then
                AddAccountItem(lvwSelectedAccounts, strAccountName, strAccountName, "")
                ' Selecting by the last index relies on the new row being the last item in
                ' lvwSelectedAccounts.
                lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "AddCollectedSharedFolderToListview")
        End Try

    End Sub
    ''' <summary>
    ''' Collects marked account nodes into lvwFolders through AddCollectedUsersToListView. Nodes
    ''' tagged "server" or "scanserver" are skipped, so server entries do not become rows even when
    ''' their image shows them checked.
    ''' </summary>
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As System.Windows.Forms.TreeView, _
     ByVal blnIsCanelled As Boolean, _
    ByVal blnCollect As Boolean)
        Dim strSelectedUsers As String = String.Empty
        Dim strSelectedFolders As String = String.Empty
        Dim blnIncludeSubs As Boolean = False
        Dim resultrecord As Integer = 0

        Try
            Dim Node As TreeNode

            For Each Node In trvShareFolder.Nodes
                If (Not Node Is Nothing) And Node.ImageKey = "checked1" And Not (Node.Tag = "server" Or Node.Tag = "scanserver") Then
                    strSelectedFolders = Node.Tag
                End If

                If Node.ImageKey = "checked1" And Not (Node.Tag = "server" Or Node.Tag = "scanserver") Then
                    strSelectedUsers = Node.Tag
                    ' The display name is the tag with every occurrence of the marker removed and
                    ' surrounding spaces trimmed: "*$^&@ Sales" gives "Sales".
                    Dim displayName As String = strSelectedUsers.Replace("*$^&@", "").Trim()
                    If Not blnIsCanelled AndAlso (Not String.IsNullOrEmpty(strSelectedUsers) AndAlso strSelectedUsers.StartsWith("*$^&@")) Then

                        ' Roots are passed with an empty server name, since a root has no ancestor
                        ' to supply one.
                        AddCollectedUsersToListView(lvwFolders, Node.Text, displayName, "")


                    End If
                End If


                ' Inside SearchSharesSubNodesUsers the root is tested again as PresentNode, where
                ' its missing parent also yields an empty server name, so a marked root reaches
                ' AddCollectedUsersToListView twice.
                SearchSharesSubNodesUsers(Node, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "CollectSelectedUsers")
        End Try
    End Sub
    ''' <summary>
    ''' The recursive step shared by CollectSelectedUsers and CollectSelectedUsers1: PresentNode is
    ''' tested first, then each direct child, then each child's subtree through a call to this same
    ''' method.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As System.Windows.Forms.TreeNode, _
    ByVal blnIsCancelled As Boolean, _
    ByVal blnCollect As Boolean)
        Dim Node As TreeNode
        Dim strSelectedUsers As String = String.Empty
        Dim strSelectedFolders As String = String.Empty
        Dim blnIncludeSubs As Boolean = False
        Dim resultrecord As Integer = 0

        Try

            If (Not PresentNode Is Nothing) And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strSelectedFolders = PresentNode.Tag

            End If

            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strSelectedUsers = PresentNode.Tag
            End If


            ' Because strSelectedUsers starts as String.Empty, an unmarked or server node yields
            ' an empty display name and the test below fails.
            Dim displayName As String = strSelectedUsers.Replace("*$^&@", "").Trim()

            If Not blnIsCancelled AndAlso (Not String.IsNullOrEmpty(strSelectedUsers) AndAlso strSelectedUsers.StartsWith("*$^&@")) Then

                ' Uses the grandparent text as the server name, or an empty name for a root, so a
                ' marked non-root node must have at least two ancestors here.
                AddCollectedUsersToListView(lvwFolders, PresentNode.Text, displayName, If(PresentNode.Parent Is Nothing, "", PresentNode.Parent.Parent.Text))

            End If


            If PresentNode.Nodes.Count > 0 Then
                For Each Node In PresentNode.Nodes
                    If Not Node Is Nothing Then
                        strSelectedFolders = String.Empty
                        strSelectedFolders = Node.Tag
                        strSelectedUsers = String.Empty

                        ' The same "server"/"scanserver" exclusion is applied to each child.
                        If (Node.ImageKey = "checked1") And Not (Node.Tag = "server" Or Node.Tag = "scanserver") Then
                            strSelectedUsers = Node.Tag
                            Dim newdisplayName As String = strSelectedUsers.Replace("*$^&@", "").Trim()
                            If Not blnIsCancelled AndAlso (Not String.IsNullOrEmpty(strSelectedUsers) AndAlso strSelectedUsers.StartsWith("*$^&@")) Then

                                ' Node.Parent is PresentNode, so the server name passed here is
                                ' the text of PresentNode's parent.
                                AddCollectedUsersToListView(lvwFolders, Node.Text, newdisplayName, Node.Parent.Parent.Text)

                            End If
                        End If
                    End If

                    ' The recursive call tests the child again as PresentNode, so a marked child
                    ' is passed to AddCollectedUsersToListView both from this loop and from its
                    ' own call, with the same grandparent text both times.
                    SearchSharesSubNodesUsers(Node, blnIsCancelled, blnCollect)

                Next

            End If


        Catch ex As Exception
            ' A failure inside a child's call is caught and logged there, and this loop then
            ' continues with the next sibling.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "SearchSharesSubNodesUsers")
        End Try
    End Sub
End Class
End Namespace
