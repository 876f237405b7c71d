' Walks the wizard's tree views recursively and turns marked nodes into selections. Checked server
' nodes go into _accountProfiles or _folderProfiles, depending on their parent group's tag. Share
' nodes whose ImageKey is "checked1" go into _sharedFolderCollection and the lvwFolders list.
' Marked account nodes are handed to AddSelectedAccount. Each public entry point loops over the
' root nodes and calls a matching recursive Search method that handles a node and then its
' children, so many nodes are examined more than once; ContainsKey, Contains and list-key checks
' keep a repeat from adding a second entry. Each method logs its own exceptions through
' mGlob.WriteToLog and does not rethrow, so a failure ends only that call's remaining work.
Imports System.Security.AccessControl
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Imports System.Security.Principal
Imports NTFSManagerCommon

Namespace NTFSMANAGER
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds both server dictionaries from the whole tree, so it has to run after the user's
    ''' last check change and before anything reads _accountProfiles or _folderProfiles.
    ''' </summary>
    Public Sub GetSelectedServers(ByRef trvServers As TreeView)
        Dim strDomain As String
        Dim arrtmp() As String = Nothing
        Dim ServerNode As TreeNode
        strDomain = String.Empty
        Try
            ' Clearing first means a server unchecked since the previous call drops out instead of
            ' lingering.
            _accountProfiles.Clear()
            _folderProfiles.Clear()

            For Each ServerNode In trvServers.Nodes
                ' A checked root is added here and again at the start of SearchSubNodes; the
                ' ContainsKey guards keep a single entry.
                If (ServerNode.Checked) Then
                    AddSelecetedServerstoDictionary(ServerNode)
                End If
                SearchSubNodes(ServerNode)
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "GetSelectedServers")
        End Try
    End Sub

    ''' <summary>
    ''' Only nodes tagged "server" (in any case) count, and they must sit in a domain &gt; group
    ''' &gt; server layout. For example, a checked "SRV1" under a "DC"-tagged group under domain
    ''' "CORP" gives _accountProfiles("SRV1") = "CORP".
    ''' </summary>
    Public Sub AddSelecetedServerstoDictionary(ByVal CurrentNode As TreeNode)
        Dim strServerName As String = String.Empty
        Dim NodeTag As String = String.Empty
        Dim ParentNodeTag As String = String.Empty
        Dim ParentDomainNode As String = String.Empty
        Try
            NodeTag = CStr(CurrentNode.Tag)
            If (String.Equals("server", NodeTag, StringComparison.InvariantCultureIgnoreCase)) Then
                strServerName = CurrentNode.Text
                If (Not CurrentNode.Parent Is Nothing) Then
                    ParentNodeTag = CStr(CurrentNode.Parent.Tag)
                    ' The grandparent's text is the domain. If the server's parent is a root node,
                    ' Parent.Parent is Nothing, the exception is logged, and nothing is added.
                    ParentDomainNode = CurrentNode.Parent.Parent.Text
                    ' Servers under a group tagged anything other than DC or WKC are skipped.
                    If (String.Equals(ParentNodeTag, "DC", StringComparison.InvariantCultureIgnoreCase)) Then
                        ' The first domain recorded for a server name wins; the same name under a
                        ' second domain is not stored again.
                        If Not _accountProfiles.ContainsKey(strServerName) Then
                            _accountProfiles.Add(strServerName, ParentDomainNode)
                        End If
                    ElseIf (String.Equals(ParentNodeTag, "WKC", StringComparison.InvariantCultureIgnoreCase)) Then
                        If Not _folderProfiles.ContainsKey(strServerName) Then
                            _folderProfiles.Add(strServerName, ParentDomainNode)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "AddSelecetedSeverstoDictionary")
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first: the node itself, then each child, then recursion into that child, so each child
    ''' is passed to AddSelecetedServerstoDictionary twice when checked.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode)
        Dim CurrentSubNode As TreeNode
        Try
            If (PresentNode.Checked) Then
                AddSelecetedServerstoDictionary(PresentNode)
            End If
            If (PresentNode.Nodes.Count > 0) Then
                For Each CurrentSubNode In PresentNode.Nodes
                    If (CurrentSubNode.Checked) Then
                        AddSelecetedServerstoDictionary(CurrentSubNode)
                    End If
                    SearchSubNodes(CurrentSubNode)
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "SearchSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' True as soon as any node at any depth has Checked set; an empty tree gives False. Unlike the
    ''' share methods, this uses the Checked property, not ImageKey.
    ''' </summary>
    Private Function HasCheckedNode(ByRef treeSource As TreeView) As Boolean
        Dim blnCheck As Boolean
        Dim CurrentNode As TreeNode
        blnCheck = False
        For Each CurrentNode In treeSource.Nodes
            If (CurrentNode.Checked) Then
                blnCheck = True
                Exit For
            Else
                ' Roots are tested here and again inside ScanNodeForChecked, which repeats the
                ' Checked test before descending.
                ScanNodeForChecked(CurrentNode, blnCheck)
                If (blnCheck) Then
                    Exit For
                End If
            End If
        Next
        Return blnCheck
    End Function

    ''' <summary>
    ''' The ByRef flag is shared by every level of the recursion, so once one node sets it, each
    ''' caller up the chain leaves its loop.
    ''' </summary>
    Private Sub ScanNodeForChecked(ByVal PresentNode As TreeNode, ByRef blnCheck As Boolean)
        Dim CurrentSubNode As TreeNode
        If (PresentNode.Checked) Then
            blnCheck = True
            Exit Sub
        End If
        For Each CurrentSubNode In PresentNode.Nodes
            ScanNodeForChecked(CurrentSubNode, blnCheck)
            If (blnCheck) Then
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' A share counts as selected when its ImageKey is "checked1", not by its Checked property.
    ''' blnCollect gates adding to _sharedFolderCollection, and a True blnIsCanelled stops list
    ''' additions.
    ''' </summary>
    Public Sub CollectSelectedShares(ByRef trvShareFolder As TreeView, blnIsCanelled As Boolean, blnCollect As Boolean)
        Dim CurrentNode As TreeNode
        Dim strTag As String = String.Empty
        Dim strpath As String = String.Empty
        Dim blnIsSubFolder As Boolean = False
        Dim subLevel As Integer = 0
        Try
            For Each CurrentNode In trvShareFolder.Nodes
                ' Nodes tagged "server" or "scanserver" are containers and are never collected
                ' themselves.
                If CurrentNode IsNot Nothing And CurrentNode.ImageKey = "checked1" And Not (CurrentNode.Tag = "server" Or CurrentNode.Tag = "scanserver") Then
                    strpath = CStr(CurrentNode.Tag)
                    ' Read through the double negative: a root is collected only when blnCollect
                    ' is True and its tag is exactly "#SHARE#".
                    If Not (Not blnCollect OrElse String.IsNullOrEmpty(strpath) OrElse strpath <> "#SHARE#") Then
                        Dim objBackupSharedPath As New ReportScheduling.SharedFolderOptions()
                        objBackupSharedPath.SharedFolderName = CurrentNode.Text
                        ' The include-subfolder flag and level are read from a freshly built
                        ' options object; nothing later in this method uses them.
                        blnIsSubFolder = objBackupSharedPath.IncludeSubFolders
                        subLevel = objBackupSharedPath.SubFolderLevel
                        ' Keyed by the lowercased share text, so the same share name seen under
                        ' two servers yields one entry.
                        If Not _sharedFolderCollection.Contains(LCase(CurrentNode.Text)) Then
                            _sharedFolderCollection.Add(objBackupSharedPath, LCase(CurrentNode.Text))
                        End If
                        objBackupSharedPath = Nothing
                    End If
                End If
                If CurrentNode.ImageKey = "checked1" And Not (CurrentNode.Tag = "server" Or CurrentNode.Tag = "scanserver") Then
                    strTag = CStr(CurrentNode.Tag)
                    ' The list entry is made only when not cancelled and the tag begins with the
                    ' "*$^&@" prefix.
                    If Not (blnIsCanelled OrElse String.IsNullOrEmpty(strTag) OrElse Not strTag.StartsWith("*$^&@")) Then
                        Dim arrTag As String = strTag.Replace("*$^&@", "").Trim()
                        ' Chooses the owner text for the list. In domain > WKC > server > share,
                        ' the share's grandparent is the WKC group, so the domain one level higher
                        ' is used; otherwise the grandparent's own text is used.
                        If (CurrentNode.Parent.Parent.Tag = "WKC" Or CurrentNode.Parent.Parent.Tag = "DC") Then
                            AddSharedFolderToListView(lvwFolders, CurrentNode.Text, CurrentNode.Parent.Parent.Parent.Text)
                        Else
                            AddSharedFolderToListView(lvwFolders, CurrentNode.Text, CurrentNode.Parent.Parent.Text)
                        End If
                    End If
                End If
                SearchSharesSubNodes(CurrentNode, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Handles PresentNode, then each direct child inline, then recurses into each child. Below the
    ''' roots, collection depends on the "*$^&amp;@" tag prefix rather than on "#SHARE#".
    ''' </summary>
    Public Sub SearchSharesSubNodes(ByRef PresentNode As TreeNode, blnIsCancelled As Boolean, blnCollect As Boolean)
        Dim CurrentSubNode As TreeNode
        Dim strTag As String = String.Empty
        Dim strpath As String = String.Empty
        Dim blnIsSubFolder As Boolean = False
        Dim subLevel As Integer = 0
        Try
            If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strpath = CStr(PresentNode.Tag)
                ' The empty Then branch means "skip": collection happens only when blnCollect is
                ' True and the tag starts with the prefix.
                If (Not blnCollect OrElse String.IsNullOrEmpty(strpath) OrElse Not strpath.StartsWith("*$^&@")) Then

                Else
                    Dim objBackupSharedPath As New ReportScheduling.SharedFolderOptions()
                    objBackupSharedPath.SharedFolderName = PresentNode.Text
                    blnIsSubFolder = objBackupSharedPath.IncludeSubFolders
                    subLevel = objBackupSharedPath.SubFolderLevel
                    If Not _sharedFolderCollection.Contains(LCase(PresentNode.Text)) Then
                        _sharedFolderCollection.Add(objBackupSharedPath, LCase(PresentNode.Text))
                    End If
                    objBackupSharedPath = Nothing
                End If
            End If
            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strTag = CStr(PresentNode.Tag)
            End If
            ' strTag stays empty unless the node passed the test above, so unmarked and server
            ' nodes fail this check.
            If Not (blnIsCancelled OrElse String.IsNullOrEmpty(strTag) OrElse Not strTag.StartsWith("*$^&@")) Then

                If (PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC") Then
                    AddSharedFolderToListView(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                Else
                    AddSharedFolderToListView(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
                End If
            End If
            ' Each child is handled here and again as PresentNode in the recursive call; the
            ' collection key and list key absorb the repeat.
            If (PresentNode.Nodes.Count > 0) Then
                For Each CurrentSubNode In PresentNode.Nodes
                    If CurrentSubNode IsNot Nothing Then
                        strpath = String.Empty
                        strpath = CStr(CurrentSubNode.Tag)
                        ' Combines the ImageKey test with the collection rule used above, again as
                        ' an empty Then branch that skips.
                        If (Not blnCollect OrElse CurrentSubNode.ImageKey <> "checked1" OrElse String.IsNullOrEmpty(strpath) OrElse Not strpath.StartsWith("*$^&@")) Then

                        Else
                            Dim objBackupSharedPath As New ReportScheduling.SharedFolderOptions()
                            objBackupSharedPath.SharedFolderName = CurrentSubNode.Text
                            blnIsSubFolder = objBackupSharedPath.IncludeSubFolders
                            subLevel = objBackupSharedPath.SubFolderLevel
                            If Not _sharedFolderCollection.Contains(LCase(CurrentSubNode.Text)) Then
                                _sharedFolderCollection.Add(objBackupSharedPath, LCase(CurrentSubNode.Text))
                            End If
                            objBackupSharedPath = Nothing
                        End If
                        ' Reset per child so a previous child's tag cannot trigger a list entry
                        ' for this one.
                        strTag = String.Empty
                        If CurrentSubNode.ImageKey = "checked1" And Not (CurrentSubNode.Tag = "server" Or CurrentSubNode.Tag = "scanserver") Then
                            strTag = CStr(CurrentSubNode.Tag)
                            If Not (blnIsCancelled OrElse String.IsNullOrEmpty(strTag) OrElse Not strTag.StartsWith("*$^&@")) Then

                                If (CurrentSubNode.Parent.Parent.Tag = "WKC" Or CurrentSubNode.Parent.Parent.Tag = "DC") Then
                                    AddSharedFolderToListView(lvwFolders, CurrentSubNode.Text, CurrentSubNode.Parent.Parent.Parent.Text)
                                Else
                                    AddSharedFolderToListView(lvwFolders, CurrentSubNode.Text, CurrentSubNode.Parent.Parent.Text)
                                End If
                            End If
                        End If
                    End If
                    ' Runs for every child, marked or not, so marked descendants below unmarked
                    ' folders are still found.
                    SearchSharesSubNodes(CurrentSubNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' The list item key is the lowercased share name, and a share already in the list is left
    ''' untouched. Items.Item with a string key returns Nothing when no item has that key.
    ''' </summary>
    Private Sub AddSharedFolderToListView(ByRef lvwFolders As ListView, ByRef strShare As String, ByVal strAccount As String)
        Dim lvwAdd As ListViewItem
        Dim blnIsSubFolder As Boolean
        Dim subLevel As Short
        Try
            If (lvwFolders IsNot Nothing) Then
                Err.Clear()
                lvwAdd = lvwFolders.Items.Item(LCase(strShare))
                If (lvwAdd Is Nothing) Then
                    ' This overload is Add(key, text, imageKey), so strAccount becomes the image
                    ' key; it is also stored in Tag.
                    lvwAdd = lvwFolders.Items.Add(LCase(strShare), strShare, strAccount)
                    lvwAdd.Tag = strAccount
                    Err.Clear()
                    Dim objBackupSharedPath As New ReportScheduling.SharedFolderOptions()
                    objBackupSharedPath.SharedFolderName = strShare
                    blnIsSubFolder = objBackupSharedPath.IncludeSubFolders
                    subLevel = objBackupSharedPath.SubFolderLevel
                    objBackupSharedPath = Nothing
                    ' A newly added item has one subitem (its own text), so the Insert branches
                    ' run and the columns become name, include-subfolders, level.
                    If (lvwAdd.SubItems.Count > 1) Then
                        lvwAdd.SubItems(0).Text = CStr(blnIsSubFolder)
                    Else
                        lvwAdd.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, CStr(blnIsSubFolder)))
                    End If
                    ' A level of 0 is shown as "All"; any other value is shown as its number, e.g.
                    ' 3 shows "3".
                    If (subLevel = 0) Then
                        If (lvwAdd.SubItems.Count > 2) Then
                            lvwAdd.SubItems(1).Text = "All"
                        Else
                            lvwAdd.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If (lvwAdd.SubItems.Count > 2) Then
                            lvwAdd.SubItems(1).Text = CStr(subLevel)
                        Else
                            lvwAdd.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, CStr(subLevel)))
                        End If
                    End If
                    ' New rows start checked in the list.
                    lvwAdd.Checked = True
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "AddCollectedSharedFolderToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Root-level account nodes are passed with an empty last argument, because a root has no
    ''' grandparent to supply it. blnCollect is only passed down to the recursion.
    ''' </summary>
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As TreeView, blnIsCanelled As Boolean, blnCollect As Boolean)
        Dim CurrentNode As TreeNode
        Dim StrNodeTag As String = String.Empty
        Dim strTag As String = String.Empty
        Dim strRemoveStart As String
        Dim blnIsSubFolder As Boolean = False
        Dim subLevel As Integer = 0
        Try
            For Each CurrentNode In trvShareFolder.Nodes
                If CurrentNode IsNot Nothing And CurrentNode.ImageKey = "checked1" And Not (CurrentNode.Tag = "server" Or CurrentNode.Tag = "scanserver") Then
                    StrNodeTag = CStr(CurrentNode.Tag)

                End If
                If CurrentNode.ImageKey = "checked1" And Not (CurrentNode.Tag = "server" Or CurrentNode.Tag = "scanserver") Then
                    strTag = CStr(CurrentNode.Tag)
                    ' The tag with every "*$^&@" occurrence removed and trimmed is what
                    ' AddSelectedAccount receives.
                    strRemoveStart = strTag.Replace("*$^&@", "").Trim()
                    If Not (blnIsCanelled OrElse String.IsNullOrEmpty(strTag) OrElse Not strTag.StartsWith("*$^&@")) Then
                        AddSelectedAccount(lvwFolders, CurrentNode.Text, strRemoveStart, "")
                    End If

                End If
                SearchSharesSubNodesUsers(CurrentNode, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "CollectSelectedUsers")
        End Try
    End Sub

    ''' <summary>
    ''' Handles PresentNode with its grandparent's text, then each child, then recurses into each
    ''' child. For PresentNode only "server" is excluded; for children "scanserver" is excluded as
    ''' well.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As TreeNode, blnIsCancelled As Boolean, blnCollect As Boolean)
        Dim CurrentSubNode As TreeNode
        Dim StrNodeTag As String = String.Empty
        Dim strTag As String = String.Empty
        Dim blnIsSubFolder As Boolean = False
        Dim subLevel As Integer = 0
        Try
            If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" And Not PresentNode.Tag = "server" Then

                StrNodeTag = CStr(PresentNode.Tag)
            End If
            If PresentNode.ImageKey = "checked1" And Not PresentNode.Tag = "server" Then
                strTag = CStr(PresentNode.Tag)
            End If
            ' When strTag is empty, this yields an empty string and the prefix check below fails,
            ' so nothing is added.
            Dim strRemoveStart As String = strTag.Replace("*$^&@", "").Trim()
            If Not (blnIsCancelled OrElse String.IsNullOrEmpty(strTag) OrElse Not strTag.StartsWith("*$^&@")) Then
                ' For a marked root passed in from CollectSelectedUsers, Parent is Nothing, so
                ' this throws. The exception is logged, and that root's children are not visited
                ' in this call.
                AddSelectedAccount(lvwFolders, PresentNode.Text, strRemoveStart, PresentNode.Parent.Parent.Text)
            End If
            If (PresentNode.Nodes.Count > 0) Then
                For Each CurrentSubNode In PresentNode.Nodes
                    If CurrentSubNode IsNot Nothing Then
                        StrNodeTag = String.Empty
                        StrNodeTag = CStr(CurrentSubNode.Tag)
                        strTag = String.Empty
                        If CurrentSubNode.ImageKey = "checked1" And Not (CurrentSubNode.Tag = "server" Or CurrentSubNode.Tag = "scanserver") Then
                            strTag = CStr(CurrentSubNode.Tag)
                            strRemoveStart = strTag.Replace("*$^&@", "").Trim()
                            If Not (blnIsCancelled OrElse String.IsNullOrEmpty(strTag) OrElse Not strTag.StartsWith("*$^&@")) Then
                                ' A marked child is sent here and again as PresentNode in the
                                ' recursive call below, so AddSelectedAccount can receive the same
                                ' account twice.
                                AddSelectedAccount(lvwFolders, CurrentSubNode.Text, strRemoveStart, CurrentSubNode.Parent.Parent.Text)
                            End If
                        End If
                    End If
                    ' Recurses into every child regardless of its mark, so marked accounts nested
                    ' under unmarked nodes are still reached.
                    SearchSharesSubNodesUsers(CurrentSubNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "SearchSharesSubNodesUsers")
        End Try
    End Sub

End Class
End Namespace
