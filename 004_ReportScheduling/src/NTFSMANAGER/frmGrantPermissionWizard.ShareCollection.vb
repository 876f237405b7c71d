' Walks a TreeView of computers and shares, finds share nodes whose ImageKey is "checked1", and
' acts on them according to two independent flags. When blnCollect is True, each share is stored
' as a ReportScheduling.SharedFolderOptions in the keyed collection _sharedFolders. When
' blnIsCancelled is False, the share is listed with its computer's name in lvwFolders through
' AddSharedFolderToListviewWithLimit. CollectSelectedShares and CollectSelectedShares_t go through
' the root nodes and pass each one to SearchSharesSubNodes, which recurses depth-first. Every
' method catches all exceptions and logs them through mGlob.WriteToLog, so a failure ends only the
' current call.
Option Strict Off
Option Explicit On

Imports NTFSManagerCommon

Namespace NTFSMANAGER
Partial Public Class frmGrantPermissionWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles PresentNode itself, then each of its direct children, and then recurses into each
    ''' child through SearchSharesSubNodes, not through this method. The WKC/DC computer-name rule
    ''' therefore applies only to this node and its direct children.
    ''' </summary>
    Public Sub SearchSharesSubNodes34(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim m_strTagname As String = String.Empty
        Dim m_strTagvalue As String = String.Empty
        Dim m_blnIncludeSubFolders As Boolean = False
        Dim m_intSubFolderLevel As Integer = 0
        Try
            ' Because And evaluates every operand, a Nothing node still has ImageKey read, so the
            ' exception goes to the Catch. Nodes tagged "server" or "scanserver" are skipped even
            ' when checked, because they are not shares.
            If (Not PresentNode Is Nothing) And PresentNode.ImageKey = "checked1" And Not ((PresentNode.Tag = "server") Or (PresentNode.Tag = "scanserver")) Then
                m_strTagvalue = PresentNode.Tag
                ' Collecting and listing are controlled separately, so a caller can fill
                ' _sharedFolders without touching lvwFolders, or do the reverse.
                If blnCollect Then
                    If Not String.IsNullOrEmpty(m_strTagvalue) Then
                        ' Below the root level, a share is recognised by a Tag that begins with
                        ' the "*$^&@" marker. A Tag of Nothing becomes an empty string under
                        ' Option Strict Off and is skipped by the IsNullOrEmpty test.
                        If m_strTagvalue.StartsWith("*$^&@") Then
                            Dim objgrpPermission As New ReportScheduling.SharedFolderOptions
                            objgrpPermission.SharedFolderName = PresentNode.Text
                            m_blnIncludeSubFolders = objgrpPermission.IncludeSubFolders
                            m_intSubFolderLevel = objgrpPermission.SubFolderLevel
                            ' The key is the lowercased node text, so "Docs" and "DOCS" share one
                            ' entry. The Contains check matters because Collection.Add throws when
                            ' a key already exists, and the same node is examined twice: once as a
                            ' child here and again as PresentNode in the recursive call.
                            If Not (_sharedFolders.Contains(LCase((PresentNode.Text)))) Then
                                _sharedFolders.Add(objgrpPermission, LCase((PresentNode.Text)))
                            End If
                            ' This clears only the local reference; the collection still holds the
                            ' object.
                            objgrpPermission = Nothing
                        End If
                    End If
                End If
            End If

            ' The tag is read again apart from blnCollect, so listing works even when collecting
            ' is turned off.
            If PresentNode.ImageKey = "checked1" And Not ((PresentNode.Tag = "server") Or (PresentNode.Tag = "scanserver")) Then
                m_strTagname = PresentNode.Tag
            End If
            If Not blnIsCancelled Then
                If Not String.IsNullOrEmpty(m_strTagname) Then
                    If m_strTagname.StartsWith("*$^&@") Then
                        ' The computer name depends on the grandparent. For share "Docs" under
                        ' parent "A", under grandparent "B" tagged "WKC", under "C", the name
                        ' passed is "C". Without a WKC or DC grandparent it would be "B". The node
                        ' must have at least two ancestors, or the Parent chain throws into the
                        ' Catch.
                        If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Then
                            AddSharedFolderToListviewWithLimit(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                        Else
                            AddSharedFolderToListviewWithLimit(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
                        End If
                    End If
                End If
            End If
            ' Each direct child goes through the same collect and list steps as PresentNode before
            ' the method recurses into it.
            If PresentNode.Nodes.Count > 0 Then
                Dim objChildNode As TreeNode
                For Each objChildNode In PresentNode.Nodes
                    If Not objChildNode Is Nothing Then
                        ' The value is reset for each child so that an empty or Nothing Tag cannot
                        ' reuse the previous sibling's value.
                        m_strTagvalue = String.Empty
                        m_strTagvalue = objChildNode.Tag
                        If blnCollect Then
                            If Not String.IsNullOrEmpty(m_strTagvalue) Then
                                If m_strTagvalue.StartsWith("*$^&@") Then
                                    Dim objgrpPermission As New ReportScheduling.SharedFolderOptions
                                    objgrpPermission.SharedFolderName = objChildNode.Text
                                    m_blnIncludeSubFolders = objgrpPermission.IncludeSubFolders
                                    m_intSubFolderLevel = objgrpPermission.SubFolderLevel
                                    ' This uses the same lowercase key and duplicate guard as the
                                    ' PresentNode branch, so a child added here is not added again
                                    ' when the recursion treats it as PresentNode.
                                    If Not (_sharedFolders.Contains(LCase((objChildNode.Text)))) Then
                                        _sharedFolders.Add(objgrpPermission, LCase((objChildNode.Text)))
                                    End If
                                    objgrpPermission = Nothing
                                End If
                            End If

                        End If
                        ' The tag name is cleared for each child so an unchecked child cannot be
                        ' listed using a checked sibling's tag.
                        m_strTagname = String.Empty
                        ' Only the ImageKey "checked1" marks a node as selected here; the
                        ' TreeNode.Checked property is not consulted.
                        If objChildNode.ImageKey = "checked1" And Not ((objChildNode.Tag = "server") Or (objChildNode.Tag = "scanserver")) Then
                            m_strTagname = objChildNode.Tag
                        End If
                        If Not blnIsCancelled Then
                            If Not String.IsNullOrEmpty(m_strTagname) Then
                                If m_strTagname.StartsWith("*$^&@") Then
                                    ' This applies the same computer-name rule as for PresentNode:
                                    ' a WKC or DC grandparent means the name comes from three
                                    ' levels up.
                                    If objChildNode.Parent.Parent.Tag = "WKC" Or objChildNode.Parent.Parent.Tag = "DC" Then
                                        AddSharedFolderToListviewWithLimit(lvwFolders, objChildNode.Text, objChildNode.Parent.Parent.Parent.Text)
                                    Else

                                        AddSharedFolderToListviewWithLimit(lvwFolders, objChildNode.Text, objChildNode.Parent.Parent.Text)
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' The recursion runs for every child, including ones that were not checked, so
                    ' checked shares deeper in the tree are still found.
                    SearchSharesSubNodes(objChildNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch m_exception As Exception
            ' An exception stops this node's remaining siblings and subtrees, but the caller's
            ' loop goes on with its own next node.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' This is the entry point for one pass over the tree. Root nodes count as shares only when
    ''' their Tag is exactly "#SHARE#", whereas the prefix test is used below the root. Every root,
    ''' checked or not, is then passed to SearchSharesSubNodes for the deeper levels.
    ''' </summary>
    Public Sub CollectSelectedShares(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim m_strTagvalue As String = String.Empty
        Dim m_strTagname As String = String.Empty
        Dim m_blnIncludeSubFolders As Boolean = False
        Dim m_intSubFolderLevel As Integer = 0
        Try
            Dim objMasterNode As TreeNode
            ' Root nodes are visited in display order, so lvwFolders receives shares in tree
            ' order, depth-first within each root.
            For Each objMasterNode In trvShareFolder.Nodes
                ' A checked root tagged "server" or "scanserver" is skipped here, but its children
                ' are still searched below.
                If (Not objMasterNode Is Nothing) And objMasterNode.ImageKey = "checked1" And Not ((objMasterNode.Tag = "server") Or (objMasterNode.Tag = "scanserver")) Then
                    m_strTagvalue = objMasterNode.Tag
                    If blnCollect Then
                        If Not String.IsNullOrEmpty(m_strTagvalue) Then
                            ' The exact "#SHARE#" match is different from the "*$^&@" prefix test
                            ' that the recursive methods use for deeper nodes.
                            If m_strTagvalue = "#SHARE#" Then
                                Dim objgrpPermission As New ReportScheduling.SharedFolderOptions
                                objgrpPermission.SharedFolderName = objMasterNode.Text
                                m_blnIncludeSubFolders = objgrpPermission.IncludeSubFolders
                                m_intSubFolderLevel = objgrpPermission.SubFolderLevel
                                If Not (_sharedFolders.Contains(LCase((objMasterNode.Text)))) Then
                                    _sharedFolders.Add(objgrpPermission, LCase((objMasterNode.Text)))
                                End If
                                objgrpPermission = Nothing
                            End If
                        End If
                    End If
                End If
                ' The listing check is separate from the collecting block above, so it runs
                ' whatever blnCollect is.
                If objMasterNode.ImageKey = "checked1" And Not ((objMasterNode.Tag = "server") Or (objMasterNode.Tag = "scanserver")) Then
                    m_strTagname = objMasterNode.Tag
                    If Not blnIsCanelled Then
                        If Not String.IsNullOrEmpty(m_strTagname) Then
                            If m_strTagname.StartsWith("*$^&@") AndAlso objMasterNode.Parent IsNot Nothing Then
                                ' Top-level shares take the computer name from two levels up and
                                ' are listed only when they have a parent; there is no WKC or DC
                                ' case here.
                                AddSharedFolderToListviewWithLimit(lvwFolders, objMasterNode.Text, objMasterNode.Parent.Parent.Text)
                            End If
                        End If
                    End If
                End If

                ' The root is passed on whether or not it was checked, and SearchSharesSubNodes
                ' looks at the root itself again as PresentNode.
                SearchSharesSubNodes(objMasterNode, blnIsCanelled, blnCollect)
            Next
            ' The first row is selected once the whole tree is walked, so the list always starts
            ' with a selection when any share was added.
            If lvwFolders.Items.Count > 0 Then
                lvwFolders.Items(0).Selected = True
            End If

        Catch m_exception As Exception
            ' Logging ends the walk, so roots after the failing one are neither collected nor
            ' listed.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' This is the recursive worker used by every entry point. Unlike the other variants, it always
    ''' takes the computer name from exactly two levels up, with no WKC or DC case.
    ''' </summary>
    Public Sub SearchSharesSubNodes(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim m_strTagname As String = String.Empty
        Dim m_strTagvalue As String = String.Empty
        Dim m_blnIncludeSubFolders As Boolean = False
        Dim m_intSubFolderLevel As Integer = 0
        Try
            ' Checked "server" and "scanserver" nodes are excluded from collecting, just as at the
            ' root level.
            If (Not PresentNode Is Nothing) And PresentNode.ImageKey = "checked1" And Not ((PresentNode.Tag = "server") Or (PresentNode.Tag = "scanserver")) Then
                m_strTagvalue = PresentNode.Tag
                If blnCollect Then
                    If Not String.IsNullOrEmpty(m_strTagvalue) Then
                        If m_strTagvalue.StartsWith("*$^&@") Then
                            Dim objgrpPermission As New ReportScheduling.SharedFolderOptions
                            objgrpPermission.SharedFolderName = PresentNode.Text
                            m_blnIncludeSubFolders = objgrpPermission.IncludeSubFolders
                            m_intSubFolderLevel = objgrpPermission.SubFolderLevel
                            ' Unlike the child branch below, this branch does not create
                            ' _sharedFolders when it is Nothing.
                            If Not (_sharedFolders.Contains(LCase((PresentNode.Text)))) Then
                                _sharedFolders.Add(objgrpPermission, LCase((PresentNode.Text)))
                            End If
                            objgrpPermission = Nothing
                        End If
                    End If
                End If
            End If
            ' The node's own tag is reset by declaration for each call, so listing depends only on
            ' this node's ImageKey and Tag.
            If PresentNode.ImageKey = "checked1" And Not ((PresentNode.Tag = "server") Or (PresentNode.Tag = "scanserver")) Then
                m_strTagname = PresentNode.Tag
            End If
            If Not blnIsCancelled Then
                If Not String.IsNullOrEmpty(m_strTagname) Then
                    If m_strTagname.StartsWith("*$^&@") Then
                        ' This passes the grandparent's text as the computer name. A node fewer
                        ' than two levels deep makes the Parent chain throw into the Catch.
                        AddSharedFolderToListviewWithLimit(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
                    End If
                End If
            End If
            If PresentNode.Nodes.Count > 0 Then
                Dim objChildNode As TreeNode
                ' Children are handled here and then again as PresentNode in the recursive call.
                ' The keyed duplicate check keeps _sharedFolders to one entry per name.
                For Each objChildNode In PresentNode.Nodes
                    If Not objChildNode Is Nothing Then
                        m_strTagvalue = String.Empty
                        m_strTagvalue = objChildNode.Tag
                        If blnCollect Then
                            If Not String.IsNullOrEmpty(m_strTagvalue) Then
                                If m_strTagvalue.StartsWith("*$^&@") Then
                                    Dim objgrpPermission As New ReportScheduling.SharedFolderOptions
                                    objgrpPermission.SharedFolderName = objChildNode.Text
                                    m_blnIncludeSubFolders = objgrpPermission.IncludeSubFolders
                                    m_intSubFolderLevel = objgrpPermission.SubFolderLevel
                                    ' The collection is created on first use, so collecting
                                    ' children works even before _sharedFolders has been set up
                                    ' elsewhere.
                                    If _sharedFolders Is Nothing Then
                                        _sharedFolders = New Collection
                                    End If
                                    ' Only in this method does a child need ImageKey "checked1" to
                                    ' be collected, so unchecked shares with the marker are
                                    ' skipped.
                                    If objChildNode.ImageKey = "checked1" AndAlso Not (_sharedFolders.Contains(LCase((objChildNode.Text)))) Then
                                        _sharedFolders.Add(objgrpPermission, LCase((objChildNode.Text)))
                                    End If
                                    objgrpPermission = Nothing
                                End If
                            End If

                        End If
                        ' The tag name is cleared for each child so that listing depends only on
                        ' the current child.
                        m_strTagname = String.Empty
                        If objChildNode.ImageKey = "checked1" And Not ((objChildNode.Tag = "server") Or (objChildNode.Tag = "scanserver")) Then
                            m_strTagname = objChildNode.Tag
                        End If
                        If Not blnIsCancelled Then
                            If Not String.IsNullOrEmpty(m_strTagname) Then
                                If m_strTagname.StartsWith("*$^&@") Then
                                    ' This uses the same two-levels-up computer name as for
                                    ' PresentNode, with no WKC or DC case.
                                    AddSharedFolderToListviewWithLimit(lvwFolders, objChildNode.Text, objChildNode.Parent.Parent.Text)

                                End If
                            End If
                        End If
                    End If

                    ' The recursion goes on for every child, checked or not, so the whole subtree
                    ' is searched.
                    SearchSharesSubNodes(objChildNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch m_exception As Exception
            ' Errors are logged and end this subtree only; the caller goes on with its next child.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SearchSharesSubNodes")
        End Try
    End Sub
    ''' <summary>
    ''' This is a variant pass over the roots. Listing depends on the TreeNode.Checked checkbox
    ''' state instead of ImageKey, there is no server-tag exclusion, and the WKC/DC computer-name
    ''' rule is applied. Roots are still collected by ImageKey "checked1" and an exact "#SHARE#"
    ''' tag.
    ''' </summary>
    Public Sub CollectSelectedShares_t(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim m_strTagvalue As String = String.Empty
        Dim m_strTagname As String = String.Empty
        Dim m_blnIncludeSubFolders As Boolean = False
        Dim m_intSubFolderLevel As Integer = 0
        Dim m_strFolderName As String = String.Empty
        Try
            Dim objMasterNode As TreeNode
            For Each objMasterNode In trvShareFolder.Nodes
                ' Without the server or scanserver test, any checked root tagged "#SHARE#" is
                ' collected.
                If (Not objMasterNode Is Nothing) And objMasterNode.ImageKey = "checked1" Then
                    m_strTagvalue = objMasterNode.Tag
                    If blnCollect Then
                        If Not String.IsNullOrEmpty(m_strTagvalue) Then
                            ' For example, a root with Tag "#SHARE#" and text "Public" is stored
                            ' under the key "public".
                            If m_strTagvalue = "#SHARE#" Then
                                Dim objgrpPermission As New ReportScheduling.SharedFolderOptions
                                objgrpPermission.SharedFolderName = objMasterNode.Text
                                m_blnIncludeSubFolders = objgrpPermission.IncludeSubFolders
                                m_intSubFolderLevel = objgrpPermission.SubFolderLevel
                                If Not (_sharedFolders.Contains(LCase((objMasterNode.Text)))) Then
                                    _sharedFolders.Add(objgrpPermission, LCase((objMasterNode.Text)))
                                End If
                                objgrpPermission = Nothing
                            End If
                        End If
                    End If
                End If
                ' Checked reflects the TreeView checkbox, which can differ from the "checked1"
                ' ImageKey used everywhere else.
                If objMasterNode.Checked Then
                    m_strTagname = objMasterNode.Tag
                    If Not blnIsCanelled Then
                        If Not String.IsNullOrEmpty(m_strTagname) Then
                            If m_strTagname.StartsWith("*$^&@") AndAlso objMasterNode.Parent IsNot Nothing Then
                                ' The marker is removed and the rest trimmed, so a tag of "*$^&@
                                ' Docs" gives "Docs".
                                m_strFolderName = m_strTagname.Replace("*$^&@", "").Trim
                                ' When the grandparent is tagged WKC or DC the computer name comes
                                ' from three levels up; otherwise it comes from two levels up.
                                If objMasterNode.Parent.Parent.Tag = "WKC" Or objMasterNode.Parent.Parent.Tag = "DC" Then
                                    AddSharedFolderToListviewWithLimit(lvwFolders, objMasterNode.Text, objMasterNode.Parent.Parent.Parent.Text)
                                Else
                                    AddSharedFolderToListviewWithLimit(lvwFolders, objMasterNode.Text, objMasterNode.Parent.Parent.Text)
                                End If
                            End If
                        End If
                    End If
                End If

                ' Deeper levels go through SearchSharesSubNodes, so they follow its rules rather
                ' than this method's.
                SearchSharesSubNodes(objMasterNode, blnIsCanelled, blnCollect)
            Next
        Catch m_exception As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "CollectSelectedShares")
        End Try
    End Sub
    ''' <summary>
    ''' This is the same as SearchSharesSubNodes34 except that it has no server or scanserver
    ''' exclusion. Checked nodes tagged that way do not start with the marker, so they still fail
    ''' the prefix test.
    ''' </summary>
    Public Sub SearchSharesSubNodes_t(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim m_strTagname As String = String.Empty
        Dim m_strTagvalue As String = String.Empty
        Dim m_blnIncludeSubFolders As Boolean = False
        Dim m_intSubFolderLevel As Integer = 0
        Try
            ' Because And evaluates every operand, a Nothing node reaches the Catch here as well.
            If (Not PresentNode Is Nothing) And PresentNode.ImageKey = "checked1" Then
                m_strTagvalue = PresentNode.Tag
                If blnCollect Then
                    If Not String.IsNullOrEmpty(m_strTagvalue) Then
                        If m_strTagvalue.StartsWith("*$^&@") Then
                            Dim objgrpPermission As New ReportScheduling.SharedFolderOptions
                            objgrpPermission.SharedFolderName = PresentNode.Text
                            m_blnIncludeSubFolders = objgrpPermission.IncludeSubFolders
                            m_intSubFolderLevel = objgrpPermission.SubFolderLevel
                            If Not (_sharedFolders.Contains(LCase((PresentNode.Text)))) Then
                                _sharedFolders.Add(objgrpPermission, LCase((PresentNode.Text)))
                            End If
                            objgrpPermission = Nothing
                        End If
                    End If
                End If
            End If
            ' Only ImageKey decides selection here; the Tag is read whatever it contains.
            If PresentNode.ImageKey = "checked1" Then
                m_strTagname = PresentNode.Tag
            End If

            If Not blnIsCancelled Then
                If Not String.IsNullOrEmpty(m_strTagname) Then
                    If m_strTagname.StartsWith("*$^&@") Then
                        ' For share "Docs" under parent "A", under grandparent "B" tagged "DC",
                        ' under "C", the computer name passed is "C".
                        If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Then
                            AddSharedFolderToListviewWithLimit(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                        Else
                            AddSharedFolderToListviewWithLimit(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
                        End If
                    End If
                End If
            End If
            ' Each child is collected and listed here before the recursion looks at it again as
            ' PresentNode.
            If PresentNode.Nodes.Count > 0 Then
                Dim objChildNode As TreeNode
                For Each objChildNode In PresentNode.Nodes
                    If Not objChildNode Is Nothing Then
                        m_strTagvalue = String.Empty
                        m_strTagvalue = objChildNode.Tag
                        If blnCollect Then
                            If Not String.IsNullOrEmpty(m_strTagvalue) Then
                                If m_strTagvalue.StartsWith("*$^&@") Then
                                    Dim objgrpPermission As New ReportScheduling.SharedFolderOptions
                                    objgrpPermission.SharedFolderName = objChildNode.Text
                                    m_blnIncludeSubFolders = objgrpPermission.IncludeSubFolders
                                    m_intSubFolderLevel = objgrpPermission.SubFolderLevel
                                    ' The lowercase key and the Contains test stop Collection.Add
                                    ' from throwing when the recursion sees this child again.
                                    If Not (_sharedFolders.Contains(LCase((objChildNode.Text)))) Then
                                        _sharedFolders.Add(objgrpPermission, LCase((objChildNode.Text)))
                                    End If
                                    objgrpPermission = Nothing
                                End If
                            End If

                        End If
                        m_strTagname = String.Empty
                        ' The tag name was cleared just before this test, so a child that is not
                        ' "checked1" leaves it empty and is not listed.
                        If objChildNode.ImageKey = "checked1" Then
                            m_strTagname = objChildNode.Tag
                        End If
                        If Not blnIsCancelled Then
                            If Not String.IsNullOrEmpty(m_strTagname) Then
                                If m_strTagname.StartsWith("*$^&@") Then
                                    If objChildNode.Parent.Parent.Tag = "WKC" Or objChildNode.Parent.Parent.Tag = "DC" Then
                                        AddSharedFolderToListviewWithLimit(lvwFolders, objChildNode.Text, objChildNode.Parent.Parent.Parent.Text)
                                    Else
                                        AddSharedFolderToListviewWithLimit(lvwFolders, objChildNode.Text, objChildNode.Parent.Parent.Text)
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' The recursion continues through SearchSharesSubNodes, so deeper levels use
                    ' its two-levels-up computer name.
                    SearchSharesSubNodes(objChildNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch m_exception As Exception
            ' An exception logs and ends this call; siblings after the failing child are not
            ' visited.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SearchSharesSubNodes")
        End Try
    End Sub

End Class
End Namespace
