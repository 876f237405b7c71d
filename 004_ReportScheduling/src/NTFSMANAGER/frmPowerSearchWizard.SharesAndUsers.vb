' Walks the share and account trees of the power search wizard and copies qualifying nodes into
' the lvwFolders list view and, when blnCollect is set, into _collectedFolders, keyed by the
' lowercased folder name. The Collect entry points loop over the root nodes and hand each root to
' a recursive SearchShares method. That method handles the node, then each child, then recurses
' into that child. A node qualifies when its tag starts with the "*$^&@" marker and it is checked,
' and the server column is taken from the node's grandparent or, in the _t path, from one level
' higher under a WKC or DC grandparent. Duplicates are dropped by key checks in both targets, and
' every method logs and swallows its own exceptions.
Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmPowerSearchWizard
    Inherits Form

    ''' <summary>
    ''' Depth-first walk over one subtree. blnCollect gates only the _collectedFolders step and
    ''' blnIsCancelled gates only the list view step, so either can run without the other. Nodes
    ''' tagged "server" or "scanserver" are never treated as shares here.
    ''' </summary>
    Public Sub SearchSharesSubNodes(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim strTag As String, myObjNTFSShare As SharedFolderOptions
        Dim strNodeTag As String = String.Empty
        Dim IncludeSubFolders As Boolean = False
        Dim SubFolderLevel As Integer = 0
        Try
            strTag = String.Empty
            ' Server-level nodes tagged "server" or "scanserver" are excluded so that a server is
            ' never recorded as a share.
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strTag = PresentNode.Tag
                ' And binds tighter than AndAlso, so StartsWith runs only after IsNullOrEmpty has
                ' passed, and an empty or Nothing tag simply fails the test.
                If blnCollect = True And Not String.IsNullOrEmpty(strTag) AndAlso strTag.StartsWith("*$^&@") = True Then
                    myObjNTFSShare = New SharedFolderOptions()
                    ' Only the name is set on the options object; IncludeSubFolders and
                    ' SubFolderLevel are read back from it once the name is in place.
                    myObjNTFSShare.SharedFolderName = PresentNode.Text
                    IncludeSubFolders = myObjNTFSShare.IncludeSubFolders
                    SubFolderLevel = myObjNTFSShare.SubFolderLevel
                    ' The key is lowercased, so "Data" and "DATA" land on one entry. The Contains
                    ' test is needed because Collection.Add raises an error when a key is already
                    ' present.
                    If Me._collectedFolders.Contains(LCase(PresentNode.Text)) = False Then
                        Me._collectedFolders.Add(myObjNTFSShare, LCase(PresentNode.Text))
                    End If
                    myObjNTFSShare = Nothing
                End If
            End If
            ' The listing test repeats the tag filter independently of blnCollect, so a node can
            ' be listed on a run that collects nothing.
            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strNodeTag = PresentNode.Tag
            End If
            If blnIsCancelled = False And Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@") = True Then
                ' The server name is the text of the node two levels up; Parent.Parent is read
                ' without a guard in this method.
                Me.AddFolderToListView(Me.lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
            End If
            If PresentNode.Nodes.Count > 0 Then
                ' Each child is handled in this loop and again as PresentNode in the recursive
                ' call below, so it reaches both targets twice. The key checks make the second
                ' pass add nothing.
                For Each ChildNode As TreeNode In PresentNode.Nodes
                    If Not ChildNode Is Nothing Then
                        strTag = String.Empty
                        strTag = ChildNode.Tag
                        ' Child collection has no server-tag exclusion, but a "server" or
                        ' "scanserver" tag does not start with the marker prefix, so such nodes
                        ' still fail here.
                        If blnCollect = True And ChildNode.ImageKey = "checked1" And Not String.IsNullOrEmpty(strTag) AndAlso strTag.StartsWith("*$^&@") = True Then
                            myObjNTFSShare = New SharedFolderOptions()
                            myObjNTFSShare.SharedFolderName = ChildNode.Text
                            IncludeSubFolders = myObjNTFSShare.IncludeSubFolders
                            SubFolderLevel = myObjNTFSShare.SubFolderLevel
                            ' The collection is created on demand at this point only; the other
                            ' Add sites use it as they find it.
                            If Me._collectedFolders Is Nothing Then
                                Me._collectedFolders = New Microsoft.VisualBasic.Collection()
                            End If
                            If Me._collectedFolders.Contains(LCase(ChildNode.Text)) = False Then
                                Me._collectedFolders.Add(myObjNTFSShare, LCase(ChildNode.Text))
                            End If
                            myObjNTFSShare = Nothing
                        End If
                        ' The reset keeps the previous child's tag from satisfying this child's
                        ' listing test.
                        strNodeTag = String.Empty
                        If ChildNode.ImageKey = "checked1" And Not (ChildNode.Tag = "server" Or ChildNode.Tag = "scanserver") Then
                            strNodeTag = ChildNode.Tag
                            If blnIsCancelled = False And Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@") = True Then
                                Me.AddFolderToListView(Me.lvwFolders, ChildNode.Text, ChildNode.Parent.Parent.Text)
                            End If
                        End If

                    End If
                    ' The recursion depth equals the depth of the tree below the node; the call
                    ' runs for each child whether or not it qualified.
                    Call Me.SearchSharesSubNodes(ChildNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            ' An exception stops the rest of this node's children. Because it is swallowed, the
            ' caller's loop carries on with the next sibling.
            mGlob.WriteToLog(Err().Number, Err().Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Root-level entry for share collection. A root is collected only when its image key is
    ''' "checked1" and its tag is exactly "#SHARE#". It is listed when its checkbox is ticked and
    ''' its tag carries the marker prefix. Each root then goes to SearchSharesSubNodes rather than
    ''' the _t walker, so deeper levels use the plain grandparent rule.
    ''' </summary>
    Public Sub CollectSelectedShares_t(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)

        Dim strTag As String, myObjNTFSShare As SharedFolderOptions
        Dim strNodeTag As String = String.Empty
        Dim IncludeSubFolders As Boolean = False
        Dim SubFolderLevel As Integer = 0
        Try

            strTag = String.Empty
            For Each chNode As TreeNode In trvShareFolder.Nodes
                If Not chNode Is Nothing And chNode.ImageKey = "checked1" Then
                    strTag = chNode.Tag
                    ' The exact "#SHARE#" match differs from the prefix test used for listing, so
                    ' one root can be collected without being listed, or listed without being
                    ' collected.
                    If blnCollect = True And Not String.IsNullOrEmpty(strTag) AndAlso strTag = "#SHARE#" Then

                        myObjNTFSShare = New SharedFolderOptions()
                        myObjNTFSShare.SharedFolderName = chNode.Text
                        IncludeSubFolders = myObjNTFSShare.IncludeSubFolders
                        SubFolderLevel = myObjNTFSShare.SubFolderLevel
                        If Me._collectedFolders.Contains(LCase(chNode.Text)) = False Then
                            Me._collectedFolders.Add(myObjNTFSShare, LCase(chNode.Text))
                        End If
                        myObjNTFSShare = Nothing
                    End If
                End If
                If chNode.Checked = True Then
                    strNodeTag = chNode.Tag
                    If blnIsCanelled = False And Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@") = True Then
                        Dim strServerName As String = strNodeTag.Replace("*$^&@", "").Trim

                        If chNode.Parent Is Nothing OrElse chNode.Parent.Parent Is Nothing Then
                            ' A root has no ancestor to supply the server name, so it is not listed.
                        ElseIf chNode.Parent.Parent.Tag = "WKC" Or chNode.Parent.Parent.Tag = "DC" Then
                            Me.AddFolderToListView(Me.lvwFolders, chNode.Text, chNode.Parent.Parent.Parent.Text)
                        Else
                            Me.AddFolderToListView(Me.lvwFolders, chNode.Text, chNode.Parent.Parent.Text)
                        End If

                    End If
                End If
                ' The root is passed in again as PresentNode and is tested once more under the
                ' recursive method's own rules, including the server-tag exclusion.
                Call Me.SearchSharesSubNodes(chNode, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "CollectSelectedShares")
        End Try

    End Sub
    ''' <summary>
    ''' Walks a subtree like SearchSharesSubNodes, with two differences: there is no
    ''' "server"/"scanserver" exclusion, and the server column follows the WKC/DC rule at every
    ''' level, since the recursion stays in this method.
    ''' </summary>
    Public Sub SearchSharesSubNodes_t(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim strTag As String, myObjNTFSShare As SharedFolderOptions
        Dim strNodeTag As String = String.Empty
        Dim IncludeSubFolders As Boolean = False
        Dim SubFolderLevel As Integer = 0
        Try
            strTag = String.Empty
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" Then
                strTag = PresentNode.Tag
                ' The present node is collected only when its image key is "checked1" and its tag
                ' has the marker prefix; blnIsCancelled plays no part here.
                If blnCollect = True And Not String.IsNullOrEmpty(strTag) AndAlso strTag.StartsWith("*$^&@") = True Then
                    myObjNTFSShare = New SharedFolderOptions()
                    myObjNTFSShare.SharedFolderName = PresentNode.Text
                    IncludeSubFolders = myObjNTFSShare.IncludeSubFolders
                    SubFolderLevel = myObjNTFSShare.SubFolderLevel
                    If Me._collectedFolders.Contains(LCase(PresentNode.Text)) = False Then
                        Me._collectedFolders.Add(myObjNTFSShare, LCase(PresentNode.Text))
                    End If
                    myObjNTFSShare = Nothing
                End If
            End If
            If PresentNode.ImageKey = "checked1" Then
                strNodeTag = PresentNode.Tag
            End If
            If blnIsCancelled = False And Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@") = True Then
                ' The same WKC/DC choice as in CollectSelectedShares_t. Any other grandparent tag,
                ' including an empty one, falls through to the grandparent's own text.
                If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Then
                    Me.AddFolderToListView(Me.lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)

                Else
                    Me.AddFolderToListView(Me.lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)

                End If

            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each ChildNode As TreeNode In PresentNode.Nodes
                    If Not ChildNode Is Nothing Then
                        strTag = String.Empty
                        strTag = ChildNode.Tag
                        ' Child collection checks the image key together with the prefix, so a
                        ' tagged child without the "checked1" image is never collected.
                        If blnCollect = True And ChildNode.ImageKey = "checked1" And Not String.IsNullOrEmpty(strTag) AndAlso strTag.StartsWith("*$^&@") = True Then
                            myObjNTFSShare = New SharedFolderOptions()
                            myObjNTFSShare.SharedFolderName = ChildNode.Text
                            IncludeSubFolders = myObjNTFSShare.IncludeSubFolders
                            SubFolderLevel = myObjNTFSShare.SubFolderLevel

                            If Me._collectedFolders.Contains(LCase(ChildNode.Text)) = False Then
                                Me._collectedFolders.Add(myObjNTFSShare, LCase(ChildNode.Text))
                            End If
                            myObjNTFSShare = Nothing
                        End If
                        ' The reset ensures a child that lacks the "checked1" image cannot be
                        ' listed on a previous child's tag.
                        strNodeTag = String.Empty
                        If ChildNode.ImageKey = "checked1" Then
                            strNodeTag = ChildNode.Tag
                            If blnIsCancelled = False And Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@") = True Then
                                If ChildNode.Parent.Parent.Tag = "WKC" Or ChildNode.Parent.Parent.Tag = "DC" Then
                                    Me.AddFolderToListView(Me.lvwFolders, ChildNode.Text, ChildNode.Parent.Parent.Parent.Text)
                                Else
                                    Me.AddFolderToListView(Me.lvwFolders, ChildNode.Text, ChildNode.Parent.Parent.Text)
                                End If
                            End If
                        End If

                    End If
                    ' Children are walked by this method as well, so the WKC/DC step is taken at
                    ' every level below.
                    Call Me.SearchSharesSubNodes_t(ChildNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            ' The log entry uses the name SearchSharesSubNodes, the same as the non-_t walker, so
            ' log lines from the two walkers read the same.
            mGlob.WriteToLog(Err().Number, Err().Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Adds one row to the list view keyed by the lowercased share name. The row is added only when
    ''' the key lookup returns Nothing, so an existing row keeps its values and check state. A new
    ''' row gets the share name as text, then the include-subfolders flag and the subfolder level as
    ''' sub-items, and is ticked.
    ''' </summary>
    Private Sub AddFolderToListView(ByRef lstViewFolders As ListView, ByRef strShareFolderName As String, ByVal strServerName As String)
        Try
            If Not lstViewFolders Is Nothing Then
                ' The VB Err object is reset so the Err number and description written by the
                ' Catch reflect only a failure in this call.
                Err().Clear()
                ' ListViewItemCollection's string indexer returns Nothing for a missing key rather
                ' than throwing, which is what the check below relies on.
                Dim ItemX As ListViewItem = lstViewFolders.Items.Item(LCase(strShareFolderName))
                If ItemX Is Nothing Then
                    ItemX = lstViewFolders.Items.Add(LCase(strShareFolderName), strShareFolderName, strServerName)
                    Err().Clear()
                    'INCLUDESUBFOLDER
                    Dim mShare As New SharedFolderOptions
                    mShare.SharedFolderName = strShareFolderName
                    Dim blnIncludeSubFolders As Boolean = mShare.IncludeSubFolders
                    Dim intSubFolderLevel As Int16 = mShare.SubFolderLevel
                    mShare = Nothing
                    ' A fresh item holds only its own text as SubItems(0), so Count is 1 and the
                    ' Insert branch runs. The flag then becomes sub-item 1 as the text "True" or
                    ' "False".
                    If ItemX.SubItems.Count > 1 Then
                        ItemX.SubItems(0).Text = blnIncludeSubFolders
                    Else
                        ItemX.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnIncludeSubFolders))
                    End If
                    'SUBFOLDERLEVEL
                    If intSubFolderLevel = 0 Then
                        ' After the flag insert a new row has two sub-items, so Count is not above
                        ' 2 and the level is inserted at index 2.
                        If ItemX.SubItems.Count > 2 Then
                            ItemX.SubItems(1).Text = "All"
                        Else
                            ItemX.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If ItemX.SubItems.Count > 2 Then
                            ItemX.SubItems(1).Text = intSubFolderLevel
                        Else
                            ItemX.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, intSubFolderLevel))
                        End If
                    End If

                    ' Rows added here start ticked; rows that were already present are left as
                    ' they are.
                    ItemX.Checked = True
                End If

            End If
        Catch ex As Exception
            ' Log entries from here carry the name AddCollectedSharedFolderToListview, which the
            ' Copy method and AddSelectedAccount also use.
            mGlob.WriteToLog(Err().Number, Err().Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddCollectedSharedFolderToListview")
        End Try

    End Sub
    ''' <summary>
    ''' Root-level entry for the user tree. It lists a root through AddFolderToListView only when
    ''' its checkbox is ticked, the run is not cancelled, the tag has the marker prefix, and both a
    ''' parent and a grandparent exist. The AndAlso chain keeps Parent.Parent from being read on a
    ''' shallower node. Each root is then passed to SearchSharesSubNodesUsers.
    ''' </summary>
    Public Sub CollectSelectedUsers1(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim strTag As String
        Dim strNodeTag As String = String.Empty
        Dim IncludeSubFolders As Boolean = False
        Dim SubFolderLevel As Integer = 0
        Try
            strTag = String.Empty
            For Each chNode As TreeNode In trvShareFolder.Nodes
                ' The tag read here is not used by any later test in the loop; listing depends on
                ' Checked and strNodeTag alone.
                If Not chNode Is Nothing And chNode.ImageKey = "checked1" Then
                    strTag = chNode.Tag
                End If
                If chNode.Checked = True Then
                    strNodeTag = chNode.Tag
                    If blnIsCanelled = False And Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@") = True AndAlso chNode.Parent IsNot Nothing AndAlso chNode.Parent.Parent IsNot Nothing Then
                        Me.AddFolderToListView(Me.lvwFolders, chNode.Text, chNode.Parent.Parent.Text)
                    End If
                End If
                Call Me.SearchSharesSubNodesUsers(chNode, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "CollectSelectedUsers")
        End Try
    End Sub

    ''' <summary>
    ''' Walks one subtree of the user tree and lists qualifying nodes through
    ''' AddCollectedUsersToListview, passing the grandparent text and an empty fourth argument.
    ''' Nothing is added to _collectedFolders, and recursion continues in SearchSharesSubNodesUsers.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers1(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim strTag As String

        Dim IncludeSubFolders As Boolean = False
        Dim SubFolderLevel As Integer = 0
        Dim strNodeTag As String = String.Empty
        Try
            strTag = String.Empty

            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" Then
                strTag = PresentNode.Tag
            End If
            Dim StrText As String = String.Empty
            If PresentNode.ImageKey = "checked1" Then
                strNodeTag = PresentNode.Tag
            End If
            ' A node is listed when its image key is "checked1", its tag has the marker prefix and
            ' the run is not cancelled; blnCollect is only passed down.
            If blnIsCancelled = False And Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@") = True Then
                Me.AddCollectedUsersToListview(Me.lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text, "")
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each ChildNode As TreeNode In PresentNode.Nodes
                    If Not ChildNode Is Nothing Then
                        strTag = String.Empty
                        strTag = ChildNode.Tag
                        ' The reset ensures a child without the "checked1" image is never listed
                        ' on the previous child's tag.
                        strNodeTag = String.Empty

                        If ChildNode.ImageKey = "checked1" Then
                            strNodeTag = ChildNode.Tag
                            If blnIsCancelled = False And Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@") = True Then
                                Me.AddCollectedUsersToListview(Me.lvwFolders, ChildNode.Text, ChildNode.Parent.Parent.Text, "")
                            End If
                        End If
                    End If
                    ' The child is handled in the loop above and then handed to
                    ' SearchSharesSubNodesUsers as its own subtree root.
                    Call Me.SearchSharesSubNodesUsers(ChildNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
        End Try
    End Sub
    ''' <summary>
    ''' Repeats AddFolderToListView step for step: the same key lookup, sub-item layout, "All" for
    ''' level 0, and tick on new rows.
    ''' </summary>
    Private Sub AddFolderToListViewCopy(ByRef lstViewFolders As ListView, ByRef strShareFolderName As String, ByVal strServerName As String)
        Try
            If Not lstViewFolders Is Nothing Then
                Err().Clear()
                Dim ItemX As ListViewItem = lstViewFolders.Items.Item(LCase(strShareFolderName))
                If ItemX Is Nothing Then
                    ItemX = lstViewFolders.Items.Add(LCase(strShareFolderName), strShareFolderName, strServerName)
                    Err().Clear()
                    'INCLUDESUBFOLDER
                    Dim mShare As New SharedFolderOptions
                    mShare.SharedFolderName = strShareFolderName
                    Dim blnIncludeSubFolders As Boolean = mShare.IncludeSubFolders
                    Dim intSubFolderLevel As Int16 = mShare.SubFolderLevel
                    mShare = Nothing
                    If ItemX.SubItems.Count > 1 Then
                        ItemX.SubItems(0).Text = blnIncludeSubFolders
                    Else
                        ItemX.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnIncludeSubFolders))
                    End If
                    'SUBFOLDERLEVEL
                    If intSubFolderLevel = 0 Then
                        If ItemX.SubItems.Count > 2 Then
                            ItemX.SubItems(1).Text = "All"
                        Else
                            ItemX.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If ItemX.SubItems.Count > 2 Then
                            ItemX.SubItems(1).Text = intSubFolderLevel
                        Else
                            ItemX.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, intSubFolderLevel))
                        End If
                    End If

                    ItemX.Checked = True
                End If

            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddCollectedSharedFolderToListview")
        End Try

    End Sub
    ''' <summary>
    ''' Adds an account to lvwSelectedAccounts unless DomainTreeHelpers.ListItemPresent reports it
    ''' as already there, so repeated calls with one name give a single row.
    ''' </summary>
    Private Sub AddSelectedAccount(ByRef lstViewFolders As ListView, ByRef strShareFolderName As String, ByVal strServerName As String)
        Try
            If DomainTreeHelpers.ListItemPresent(Me.lvwSelectedAccounts, strShareFolderName) = False Then
                ' The account name is passed for both of AddAccountListItem's first two string
                ' arguments, with an empty string as the last.
                Me.AddAccountListItem(Me.lvwSelectedAccounts, strShareFolderName, strShareFolderName, "")

                ' Selects the row at index Count - 1, the position an appended item takes. Other
                ' selected rows are not cleared here.
                Me.lvwSelectedAccounts.Items.Item(Me.lvwSelectedAccounts.Items.Count - 1).Selected = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddCollectedSharedFolderToListview")
        End Try

    End Sub

End Class
End Namespace
