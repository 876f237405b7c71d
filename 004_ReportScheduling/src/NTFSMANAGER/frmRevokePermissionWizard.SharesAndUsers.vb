' Walks the checked nodes of a share or account tree view and copies them into the wizard's folder
' list view and, for shares, into the SelectedServers collection. Each Collect method loops over
' the root nodes of a tree, handles the root itself, then passes it to a sub-node search that
' handles the node and its direct children and hands each child on again. Nodes are picked by an
' ImageKey of "checked1" (or by Checked, for some root tests), and only Tags beginning with the
' "*$^&@" marker are added to a list. Folder rows come from AddSharedFolderItem2, which caps
' evaluation builds at five rows, or from AddSharedFolderItemNoLimit, which has no cap. Any
' exception is written to the log through WriteToLog and not rethrown.
Imports NTFSManagerCommon.mGlob
Imports NTFSMANAGER.clsMain
Imports Pelvera.Win32
Imports Microsoft.Win32
Imports Pelvera.Win32.ActiveDirectory


Namespace NTFSMANAGER
Partial Public Class frmRevokePermissionWizard
    Inherits System.Windows.Forms.Form

#Region "Begin - Common Shares folder code"

    ''' <summary>
    ''' Purpose - This procedure is used to collect the checked shares folder path/UNC path from the treeview
    ''' and adds to the listview and collection.
    ''' </summary>
    Public Sub CollectSelectedShares_t(ByRef trvShareFolder As System.Windows.Forms.TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim mstrCheckedNodes As String = String.Empty
        Dim clsShareFolder As ReportScheduling.SharedFolderOptions
        Dim ATrvNode As System.Windows.Forms.TreeNode
        Dim mstrFullPath As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubLevel As Integer = 0
        Try
            ' Only the top-level nodes are visited here; everything below a root is reached
            ' through SearchSharesSubNodes at the end of each pass.
            For Each ATrvNode In trvShareFolder.Nodes
                ' A root showing the "checked1" image whose Tag is exactly "#SHARE#" is registered
                ' in SelectedServers under its lower-cased text, so "Srv01" and then "srv01"
                ' produce one entry and the second is skipped.
                If (ATrvNode IsNot Nothing) And ATrvNode.ImageKey = "checked1" Then
                    mstrFullPath = ATrvNode.Tag
                    If blnCollect = True _
                                AndAlso Not String.IsNullOrEmpty(mstrFullPath) _
                                         AndAlso mstrFullPath = "#SHARE#" Then
                        ' IncludeSubFolders and SubFolderLevel are read from the new object
                        ' without being set here, so they hold whatever defaults its constructor
                        ' gives.
                        clsShareFolder = New ReportScheduling.SharedFolderOptions
                        clsShareFolder.SharedFolderName = ATrvNode.Text
                        blnIncludeSubFolders = clsShareFolder.IncludeSubFolders
                        intSubLevel = clsShareFolder.SubFolderLevel
                        If SelectedServers.Contains(LCase(ATrvNode.Text)) = False Then
                            SelectedServers.Add(clsShareFolder, LCase(ATrvNode.Text))
                        End If
                        clsShareFolder = Nothing
                    End If
                End If
                ' This test uses the node's Checked property rather than its image, so a root can
                ' reach lvwFolders without passing the SelectedServers test above, and the
                ' reverse.
                If ATrvNode.Checked = True Then
                    mstrCheckedNodes = ATrvNode.Tag
                    If blnIsCanelled = False _
                        AndAlso Not String.IsNullOrEmpty(mstrCheckedNodes) _
                        AndAlso mstrCheckedNodes.StartsWith("*$^&@") Then
                        Dim mstrUserPrinciple As String = mstrCheckedNodes.Replace("*$^&@", "").Trim
                        ' The server column normally comes from the grandparent's text, but when
                        ' the grandparent is tagged "WKC" or "DC" it comes from one level higher.
                        ' A node with too few ancestors makes the Parent chain throw, and the
                        ' Catch then ends the loop over all remaining roots.
                        If ATrvNode.Parent.Parent.Tag = "WKC" Or ATrvNode.Parent.Parent.Tag = "DC" Then
                            AddSharedFolderItem2(lvwFolders, ATrvNode.Text, ATrvNode.Parent.Parent.Parent.Text)
                        Else
                            AddSharedFolderItem2(lvwFolders, ATrvNode.Text, ATrvNode.Parent.Parent.Text)
                        End If

                    End If
                End If
                ' Runs for every root, checked or not, so checked nodes under an unchecked root
                ' are still found.
                SearchSharesSubNodes(ATrvNode, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            ' In Visual Basic a Catch block fills the Err object, so Err.Number and
            ' Err.Description describe the exception caught here.
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "CollectSelectedShares")
        End Try
    End Sub
    ''' <summary>
    ''' Handles one node and its direct children, then passes each child on to SearchSharesSubNodes.
    ''' Unlike the root collector, both the SelectedServers test and the list view test here need a
    ''' Tag starting with "*$^&amp;@", and the list view test goes by ImageKey instead of Checked.
    ''' </summary>
    Public Sub SearchSharesSubNodes_t(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim clsShareFolder As ReportScheduling.SharedFolderOptions
        Dim mstrCheckedNodes As String = String.Empty
        Dim ANode As TreeNode
        Dim mstrFullPath As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubLevel As Integer = 0
        Try
            ' With blnCollect set, a checked node with the marker prefix goes into SelectedServers
            ' keyed by its lower-cased text; an existing key is left as it is.
            If (PresentNode IsNot Nothing) And PresentNode.ImageKey = "checked1" Then
                mstrFullPath = PresentNode.Tag
                If blnCollect = True _
                            AndAlso Not String.IsNullOrEmpty(mstrFullPath) _
                                     AndAlso mstrFullPath.StartsWith("*$^&@") Then
                    clsShareFolder = New ReportScheduling.SharedFolderOptions
                    clsShareFolder.SharedFolderName = PresentNode.Text
                    blnIncludeSubFolders = clsShareFolder.IncludeSubFolders
                    intSubLevel = clsShareFolder.SubFolderLevel
                    If SelectedServers.Contains(LCase(PresentNode.Text)) = False Then
                        SelectedServers.Add(clsShareFolder, LCase(PresentNode.Text))
                    End If
                    clsShareFolder = Nothing
                End If

            End If
            ' The list view add also needs blnIsCancelled to be False, so a cancelled run can
            ' still fill SelectedServers but adds no rows.
            If PresentNode.ImageKey = "checked1" Then
                mstrCheckedNodes = PresentNode.Tag
                If blnIsCancelled = False _
                    AndAlso Not String.IsNullOrEmpty(mstrCheckedNodes) _
                    AndAlso mstrCheckedNodes.StartsWith("*$^&@") Then

                    ' Same ancestor rule as for roots: tags "WKC" or "DC" on the grandparent move
                    ' the server column one level up.
                    If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Then
                        AddSharedFolderItem2(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                    Else
                        AddSharedFolderItem2(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
                    End If
                End If
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each ANode In PresentNode.Nodes
                    If ANode IsNot Nothing Then
                        ' Clearing before reading keeps the previous child's Tag from carrying
                        ' over; a child with no Tag leaves Nothing, which fails the IsNullOrEmpty
                        ' test.
                        mstrFullPath = String.Empty
                        mstrFullPath = ANode.Tag
                        ' A child registers in SelectedServers by its Tag prefix alone, without
                        ' the "checked1" image the node itself needed above.
                        If blnCollect = True _
                                    AndAlso Not String.IsNullOrEmpty(mstrFullPath) _
                                             AndAlso mstrFullPath.StartsWith("*$^&@") Then
                            clsShareFolder = New ReportScheduling.SharedFolderOptions
                            clsShareFolder.SharedFolderName = ANode.Text
                            blnIncludeSubFolders = clsShareFolder.IncludeSubFolders
                            intSubLevel = clsShareFolder.SubFolderLevel
                            If SelectedServers.Contains(LCase(ANode.Text)) = False Then
                                SelectedServers.Add(clsShareFolder, LCase(ANode.Text))
                            End If
                            clsShareFolder = Nothing
                        End If
                        mstrCheckedNodes = String.Empty
                        If ANode.ImageKey = "checked1" Then
                            mstrCheckedNodes = ANode.Tag
                            If blnIsCancelled = False _
                                AndAlso Not String.IsNullOrEmpty(mstrCheckedNodes) _
                                AndAlso mstrCheckedNodes.StartsWith("*$^&@") Then
                                If ANode.Parent.Parent.Tag = "WKC" Or ANode.Parent.Parent.Tag = "DC" Then
                                    AddSharedFolderItem2(lvwFolders, ANode.Text, ANode.Parent.Parent.Parent.Text)
                                Else
                                    AddSharedFolderItem2(lvwFolders, ANode.Text, ANode.Parent.Parent.Text)
                                End If
                            End If
                        End If
                    End If
                    ' Each child, whatever its state, is passed on so its own subtree is searched
                    ' as well.
                    SearchSharesSubNodes(ANode, blnIsCancelled, blnCollect)
                Next

            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Adds one folder row keyed by the lower-cased path, with an include-subfolders column and a
    ''' level column, and checks it. Paths already in the list are ignored, and evaluation builds
    ''' stop at five rows.
    ''' </summary>
    Private Sub AddSharedFolderItem2(ByRef plvwSelectedFolder As System.Windows.Forms.ListView, ByRef mstrFolderPath As String, ByVal mstrServerName As String)
        Dim blnIncludeSubFolders As Boolean
        Dim intSubLevel As Short
        Dim itmSelectFolder As System.Windows.Forms.ListViewItem
        Try
            ' The evaluation flag is recomputed from gVssEvalType on every call, so it always
            ' follows the current global setting.
            If gVssEvalType = VSSEvalType.VssEvalTypeEval Then
                _isEvaluation = True
            Else
                _isEvaluation = False
            End If
            If Not plvwSelectedFolder Is Nothing Then
                Err.Clear()
                ' The string indexer looks up by key and gives Nothing when no item has it;
                ' because keys are lower-cased, "D:\Data" and "d:\data" map to one row.
                itmSelectFolder = plvwSelectedFolder.Items.Item(LCase(mstrFolderPath))
                If itmSelectFolder Is Nothing Then
                    If _isEvaluation = False Then
                        ' With this Add overload the key is the lower-cased path, the visible text
                        ' is the path as given, and the third argument becomes the item's image
                        ' key.
                        itmSelectFolder = plvwSelectedFolder.Items.Add(LCase(mstrFolderPath), mstrFolderPath, mstrServerName)
                        Err.Clear()

                        Dim clsShare As ReportScheduling.SharedFolderOptions
                        clsShare = New ReportScheduling.SharedFolderOptions
                        clsShare.SharedFolderName = mstrFolderPath
                        blnIncludeSubFolders = clsShare.IncludeSubFolders
                        intSubLevel = clsShare.SubFolderLevel
                        clsShare = Nothing

                        ' A just-added item holds only its main subitem, so the Insert branch
                        ' places the include-subfolders value at index 1 and the level at index 2.
                        If itmSelectFolder.SubItems.Count > 1 Then
                            itmSelectFolder.SubItems(0).Text = blnIncludeSubFolders
                        Else
                            itmSelectFolder.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, blnIncludeSubFolders))
                        End If
                        ' Level 0 shows as "All"; any other level shows as its number, so a level
                        ' of 3 shows "3".
                        If intSubLevel = 0 Then
                            If itmSelectFolder.SubItems.Count > 2 Then
                                itmSelectFolder.SubItems(1).Text = "All"
                            Else
                                itmSelectFolder.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "All"))
                            End If
                        Else
                            If itmSelectFolder.SubItems.Count > 2 Then
                                itmSelectFolder.SubItems(1).Text = intSubLevel
                            Else
                                itmSelectFolder.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, intSubLevel))
                            End If
                        End If
                        itmSelectFolder.Checked = True
                    Else
                        ' The cap counts rows already in the list: with four rows a fifth is
                        ' added, and with five the sixth is refused.
                        If plvwSelectedFolder.Items.Count < 5 Then
                            itmSelectFolder = plvwSelectedFolder.Items.Add(LCase(mstrFolderPath), mstrFolderPath, mstrServerName)
                            Err.Clear()

                            Dim clsShare As ReportScheduling.SharedFolderOptions
                            clsShare = New ReportScheduling.SharedFolderOptions
                            clsShare.SharedFolderName = mstrFolderPath
                            blnIncludeSubFolders = clsShare.IncludeSubFolders
                            intSubLevel = clsShare.SubFolderLevel
                            clsShare = Nothing

                            If itmSelectFolder.SubItems.Count > 1 Then
                                itmSelectFolder.SubItems(0).Text = blnIncludeSubFolders
                            Else
                                itmSelectFolder.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, blnIncludeSubFolders))
                            End If
                            If intSubLevel = 0 Then
                                If itmSelectFolder.SubItems.Count > 2 Then
                                    itmSelectFolder.SubItems(1).Text = "All"
                                Else
                                    itmSelectFolder.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "All"))
                                End If
                            Else
                                If itmSelectFolder.SubItems.Count > 2 Then
                                    itmSelectFolder.SubItems(1).Text = intSubLevel
                                Else
                                    itmSelectFolder.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, intSubLevel))
                                End If
                            End If
                            itmSelectFolder.Checked = True
                        Else
                            ' The message appears only for the first refused folder;
                            ' _evaluationLimitShown is not reset here, so later refusals are
                            ' silent.
                            If _evaluationLimitShown = False Then
                                _evaluationLimitShown = True
                                MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.Information, "NTFS Security Manager")
                                Exit Sub
                            End If
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Collects from the roots of an account tree. A checked root whose Tag carries the marker is
    ''' added as a folder row, with the server column taken from its grandparent's text; the root is
    ''' then handed to SearchSharesSubNodesUsers.
    ''' </summary>
    Public Sub CollectSelectedUsers1(ByRef trvShareFolder As System.Windows.Forms.TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)

        Dim ATrvNode As System.Windows.Forms.TreeNode
        Dim mstrFullPath As String = String.Empty
        Dim mstrMachineName As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubLevel As Integer = 0
        Try
            For Each ATrvNode In trvShareFolder.Nodes
                If (ATrvNode IsNot Nothing) And ATrvNode.ImageKey = "checked1" Then
                    mstrMachineName = ATrvNode.Tag
                End If
                ' As in the share collector, the root test goes by Checked while deeper nodes go
                ' by the "checked1" image.
                If ATrvNode.Checked = True Then
                    mstrFullPath = ATrvNode.Tag
                    If blnIsCanelled = False _
                        AndAlso Not String.IsNullOrEmpty(mstrFullPath) _
                        AndAlso mstrFullPath.StartsWith("*$^&@") Then

                        Call AddSharedFolderItem2(lvwFolders, ATrvNode.Text, ATrvNode.Parent.Parent.Text)
                    End If
                End If
                SearchSharesSubNodesUsers(ATrvNode, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "CollectSelectedUsers")
        End Try
    End Sub

    ''' <summary>
    ''' Handles one node and its direct children, adding each node that shows "checked1" and has a
    ''' marker-prefixed Tag through AddAccountIfAbsent. The grandparent's text is passed as the
    ''' third argument and an empty string as the fourth; each child is then passed to
    ''' SearchSharesSubNodesUsers.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers1(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim ANode As TreeNode
        Dim mstrFullPath As String = String.Empty
        Dim mstrMachineName As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubLevel As Integer = 0
        Try
            If (PresentNode IsNot Nothing) And PresentNode.ImageKey = "checked1" Then
                mstrMachineName = PresentNode.Tag
            End If
            Dim mstrCheckedNodes As String = String.Empty
            If PresentNode.ImageKey = "checked1" Then
                mstrFullPath = PresentNode.Tag
                If blnIsCancelled = False _
                    AndAlso Not String.IsNullOrEmpty(mstrFullPath) _
                    AndAlso mstrFullPath.StartsWith("*$^&@") Then

                    ' Needs a grandparent; the Catch logs the failure and stops this node's search
                    ' when the Parent chain is too short.
                    Call AddAccountIfAbsent(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text, "")
                End If
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each ANode In PresentNode.Nodes
                    If ANode IsNot Nothing Then
                        mstrMachineName = String.Empty
                        mstrMachineName = ANode.Tag
                        mstrFullPath = String.Empty
                        If ANode.ImageKey = "checked1" Then
                            mstrFullPath = ANode.Tag
                            If blnIsCancelled = False _
                                AndAlso Not String.IsNullOrEmpty(mstrFullPath) _
                                AndAlso mstrFullPath.StartsWith("*$^&@") Then

                                ' Children use the same test as the node itself: the "checked1"
                                ' image, not cancelled, and the marker prefix on the Tag.
                                Call AddAccountIfAbsent(lvwFolders, ANode.Text, ANode.Parent.Parent.Text, "")
                            End If
                        End If
                    End If
                    SearchSharesSubNodesUsers(ANode, blnIsCancelled, blnCollect)
                Next

            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Same row layout as AddSharedFolderItem2: lower-cased key, include-subfolders column, level
    ''' column with 0 shown as "All", and the row checked. There is no evaluation check and no
    ''' five-row cap, and an existing key is still skipped.
    ''' </summary>
    Private Sub AddSharedFolderItemNoLimit(ByRef plvwSelectedFolder As System.Windows.Forms.ListView, ByRef mstrFolderPath As String, ByVal mstrServerName As String)
        Dim blnIncludeSubFolders As Boolean
        Dim intSubLevel As Short
        Dim itmSelectFolder As System.Windows.Forms.ListViewItem
        Try
            If Not plvwSelectedFolder Is Nothing Then
                Err.Clear()
                itmSelectFolder = plvwSelectedFolder.Items.Item(LCase(mstrFolderPath))
                If itmSelectFolder Is Nothing Then
                    ' The key lookup just above returned Nothing, so this is the first row for
                    ' this lower-cased path.
                    itmSelectFolder = plvwSelectedFolder.Items.Add(LCase(mstrFolderPath), mstrFolderPath, mstrServerName)
                    Err.Clear()

                    Dim clsShare As ReportScheduling.SharedFolderOptions
                    clsShare = New ReportScheduling.SharedFolderOptions
                    clsShare.SharedFolderName = mstrFolderPath
                    blnIncludeSubFolders = clsShare.IncludeSubFolders
                    intSubLevel = clsShare.SubFolderLevel
                    clsShare = Nothing

                    If itmSelectFolder.SubItems.Count > 1 Then
                        itmSelectFolder.SubItems(0).Text = blnIncludeSubFolders
                    Else
                        itmSelectFolder.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, blnIncludeSubFolders))
                    End If
                    If intSubLevel = 0 Then
                        If itmSelectFolder.SubItems.Count > 2 Then
                            itmSelectFolder.SubItems(1).Text = "All"
                        Else
                            itmSelectFolder.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If itmSelectFolder.SubItems.Count > 2 Then
                            itmSelectFolder.SubItems(1).Text = intSubLevel
                        Else
                            itmSelectFolder.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, intSubLevel))
                        End If
                    End If
                    itmSelectFolder.Checked = True

                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Adds the account to lvwSelectedAccounts only when ListItemPresent reports it absent, passing
    ''' the name as both of the first two text arguments, and then selects the last row.
    ''' </summary>
    Private Sub AddSelectedAccount(ByRef plvwUsersGroups As System.Windows.Forms.ListView, ByRef mstrAccountName As String, ByVal mstrServerName As String)
        Try
            If ReportScheduling.DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, mstrAccountName) = False Then
                Call AddAccountItem(lvwSelectedAccounts, mstrAccountName, mstrAccountName, "")
                ' Index Count - 1 is the last row: with four rows, index 3 is selected.
                lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Collects from the roots of an account tree. The marker is stripped from a checked root's Tag
    ''' and the trimmed rest is passed to AddAccountIfAbsent with the node text and an empty fourth
    ''' argument; every root is then passed to SearchSharesSubNodesUsers.
    ''' </summary>
    Public Sub CollectSelectedUsers23(ByRef trvShareFolder As System.Windows.Forms.TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)

        Dim ATrvNode As System.Windows.Forms.TreeNode
        Dim mstrFullPath As String = String.Empty
        Dim mstrMachineName As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubLevel As Integer = 0
        Dim mstrFullUNCpath As String
        Try
            For Each ATrvNode In trvShareFolder.Nodes
                If (ATrvNode IsNot Nothing) And ATrvNode.ImageKey = "checked1" Then
                    mstrMachineName = ATrvNode.Tag
                End If
                If ATrvNode.ImageKey = "checked1" Then
                    mstrFullPath = ATrvNode.Tag
                    ' If(..., String.Empty) stops a Nothing Tag from making Replace throw; a Tag
                    ' of "*$^&@ \\srv\share" becomes "\\srv\share".
                    mstrFullUNCpath = If(mstrFullPath, String.Empty).Replace("*$^&@", "").Trim
                    If blnIsCanelled = False _
                        AndAlso Not String.IsNullOrEmpty(mstrFullPath) _
                        AndAlso mstrFullPath.StartsWith("*$^&@") Then
                        AddAccountIfAbsent(lvwFolders, ATrvNode.Text, mstrFullUNCpath, "")
                    End If
                End If
                ' Unchecked roots are searched too, so checked nodes below them are still found.
                SearchSharesSubNodesUsers(ATrvNode, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "CollectSelectedUsers")
        End Try
    End Sub

    ''' <summary>
    ''' Handles one node and its children for the account tree, stripping the marker from each
    ''' qualifying Tag and passing the node's grandparent text as the fourth argument to
    ''' AddAccountIfAbsent.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers23(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim ANode As TreeNode
        Dim mstrFullPath As String = String.Empty
        Dim mstrMachineName As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubLevel As Integer = 0
        Dim mstrFullUNCpath As String
        Try
            If (PresentNode IsNot Nothing) And PresentNode.ImageKey = "checked1" Then
                mstrMachineName = PresentNode.Tag
            End If
            If PresentNode.ImageKey = "checked1" Then
                mstrFullPath = PresentNode.Tag
            End If
            ' mstrFullPath starts as String.Empty, so an unchecked node strips to an empty string
            ' and fails the test below. A checked node whose Tag is Nothing makes Replace throw,
            ' and the Catch then skips its children.
            mstrFullUNCpath = mstrFullPath.Replace("*$^&@", "").Trim
            If blnIsCancelled = False _
                AndAlso Not String.IsNullOrEmpty(mstrFullPath) _
                AndAlso mstrFullPath.StartsWith("*$^&@") Then
                ' Unlike the root collector, this call passes the grandparent's text, so the node
                ' must sit at least two levels deep.
                AddAccountIfAbsent(lvwFolders, PresentNode.Text, mstrFullUNCpath, PresentNode.Parent.Parent.Text)
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each ANode In PresentNode.Nodes
                    If ANode IsNot Nothing Then
                        mstrMachineName = String.Empty
                        mstrMachineName = ANode.Tag
                        mstrFullPath = String.Empty
                        If ANode.ImageKey = "checked1" Then
                            mstrFullPath = ANode.Tag
                            ' A child's Tag is stripped only when it shows "checked1"; otherwise
                            ' mstrFullPath stays empty and no add is made.
                            mstrFullUNCpath = mstrFullPath.Replace("*$^&@", "").Trim
                            If blnIsCancelled = False _
                                AndAlso Not String.IsNullOrEmpty(mstrFullPath) _
                                AndAlso mstrFullPath.StartsWith("*$^&@") Then
                                AddAccountIfAbsent(lvwFolders, ANode.Text, mstrFullUNCpath, ANode.Parent.Parent.Text)
                            End If
                        End If
                    End If
                    ' Each child is passed to SearchSharesSubNodesUsers for its own subtree,
                    ' whatever its state.
                    SearchSharesSubNodesUsers(ANode, blnIsCancelled, blnCollect)
                Next

            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SearchSharesSubNodes")
        End Try
    End Sub

End Class
End Namespace
