' Drives the export form's domain tree and share selection. Expanding a domain whose first child
' has the "torch" image scans it for servers, then re-ticks servers already stored as keys of
' SelectedDC and SelectedWk and refreshes the Next button. Enter and Space reuse the node-click
' handler. The _isShareSelected flag lets a single click be skipped. The share tree is walked
' depth first by CollectSelectedShares and SearchSharesSubNodes. Ticked share nodes are registered
' in _addedShares under their lower-case text, and folder rows are added to lvwFolders. OpenButton
' loads domains only in Active Directory enumeration mode.
Imports NTFSManagerCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

#Region "Normal DC Tree self expanded, not direct expand to achieve maximum expention skipping scan implementation"

    ''' <summary>
    ''' Runs on AfterExpand, not on selection. Each expansion ends by re-applying the stored
    ''' selections and re-evaluating Next, so ticks survive newly loaded children.
    ''' </summary>
    Private Sub HandleTreeAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles DetailTreeView.AfterExpand

        Dim objBaseNode As TreeNode = e.Node

        ' A first child with the "torch" image marks a domain whose computers are not yet loaded.
        ' Once FillTreeWithComputersEX has replaced it, later expansions skip the scan.
        If objBaseNode.FirstNode.ImageKey = "torch" Then
            My.Forms.MainForm.MessageLabel.Text = "Searching servers in " & Chr(39) & objBaseNode.Text & Chr(39) & _
                                " domain..."

            DomainTreeHelpers.FillTreeWithComputersEX(DetailTreeView, objBaseNode, False, "greencomputer", "", True)
            ' DoEvents lets the status label repaint while the fill runs, before the label is
            ' cleared.
            Application.DoEvents()
            My.Forms.MainForm.MessageLabel.Text = ""

        End If
        ' Newly added server nodes start unticked, so names already held in SelectedDC and
        ' SelectedWk are ticked again here.
        Call SelectExistingInputs()
        ' With the filter option on, Next follows HasCheckedNode2 over the whole tree. With it
        ' off, Next is left as it was.
        If OptFilterActive.Checked = True Then cmdNext.Enabled = HasCheckedNode2(DetailTreeView)
    End Sub

    Private Sub HandleKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DetailTreeView.KeyDown

        Dim keyCode As Short, shiftState As Short
        ' KeyData holds the modifier flags in its high bits (Shift 65536, Control 131072, Alt
        ' 262144). Integer division by 65536 therefore yields 1 for Shift, 2 for Control and 4 for
        ' Alt.
        keyCode = e.KeyCode : shiftState = e.KeyData \ 65536
        ' Any key press clears the share flag, so the next node click is processed rather than
        ' skipped.
        _isShareSelected = False

    End Sub

    Private Sub HandleKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DetailTreeView.KeyPress

        Dim keyAscii As Short
        keyAscii = Asc(e.KeyChar)
        ' ASCII 13 is Enter and 32 is Space. Only these two keys act as a click.
        Dim isEnterOrSpace As Boolean : isEnterOrSpace = (keyAscii = 13 Or keyAscii = 32)
        If isEnterOrSpace = True Then
            keyAscii = 0 : _isShareSelected = False
            ' Builds a click on the currently selected node with no button and zero position.
            ' Keyboard activation then takes the same path as a mouse click and refreshes Next.
            HandleNodeMouseClick(DetailTreeView, New System.Windows.Forms.TreeNodeMouseClickEventArgs(DetailTreeView.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
        End If
        ' A zero character marks the key as handled, so Enter and Space go no further after the
        ' synthetic click.
        e.KeyChar = Chr(keyAscii) : If keyAscii = 0 Then e.Handled = True

    End Sub

    Private Sub HandleMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DetailTreeView.MouseDown

        Dim mouseButton As Short, shiftState As Short, xTwips As Single, yTwips As Single
        ' MouseButtons.Left is 1048576, so the division gives 1 for left, 2 for right and 4 for
        ' middle. The same shift by 65536 as in the key handler turns ModifierKeys into 1, 2 or 4.
        mouseButton = e.Button \ 1048576 : shiftState = Control.ModifierKeys \ 65536
        xTwips = VB6.PixelsToTwipsX(e.X) : yTwips = VB6.PixelsToTwipsY(e.Y)
        ' A right-button press sets _ignoreNextSelection, and any other button clears it.
        _ignoreNextSelection = (mouseButton = 2)

    End Sub

    Private Sub HandleNodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles DetailTreeView.NodeMouseClick

        Dim objTreeNode As TreeNode : objTreeNode = e.Node

        On Error Resume Next
        ' When _isShareSelected is set, this click only consumes the flag and returns, so exactly
        ' one click is skipped. Next is not re-evaluated for it.
        If _isShareSelected = True Then
            _isShareSelected = False : Return
        End If

        Err.Clear()

        ' Same rule as after expansion: with the filter option on, Next is enabled only while
        ' HasCheckedNode2 finds a checked node.
        If OptFilterActive.Checked = True Then cmdNext.Enabled = HasCheckedNode2(DetailTreeView)

    End Sub
#End Region

    Private Sub HandleDomainTreeLoad(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OpenButton.Click
        ' In any other enumeration mode the button leaves the tree untouched.
        If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
            Dim strDomain As String = "", blnRootNeedsConnect As Boolean = False
            ' strDomain and blnRootNeedsConnect are passed by reference and filled by
            ' GetBindingOptions.
            ADConnectionManager.GetBindingOptions(strDomain, blnRootNeedsConnect, Nothing)
            ' Loads the domain nodes. Their computers are filled later, one domain at a time, by
            ' the AfterExpand handler.
            DomainTreeHelpers.FillTreeWithDomainsEX(DetailTreeView, False, False, "computers", True)
        End If
    End Sub


#Region "Catch selected DCs and Workstations to append into Tree"
    ''' <summary>
    ''' Appends the values, not the keys, of SelectedDC and then SelectedWk to DomainsList. A value
    ''' already in the list is not added again, so a value shared by both dictionaries appears once.
    ''' On an exception the entries added so far stay, and the error is logged.
    ''' </summary>
    Public Sub SelectExistingDomains(ByRef DomainsList As List(Of String))
        Try
            For Each dom As String In SelectedDC.Keys
                Dim dc As String = String.Empty
                ' The key comes from the same Keys enumeration, so TryGetValue finds it and dc
                ' always receives the stored value.
                SelectedDC.TryGetValue(dom, dc)
                If (Not DomainsList.Contains(dc)) Then
                    DomainsList.Add(dc)
                End If
            Next

            For Each dom As String In SelectedWk.Keys
                Dim wk As String = String.Empty
                SelectedWk.TryGetValue(dom, wk)
                If (Not DomainsList.Contains(wk)) Then
                    DomainsList.Add(wk)
                End If
            Next
        Catch ex As Exception
            ' Inside the Catch block VB fills the Err object from the caught exception, so its
            ' number and description are what gets logged.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "SelectExistingDomains")
        End Try
    End Sub

    ''' <summary>
    ''' Ticks the first node tagged "server" whose text equals strServer and returns True when one
    ''' is found. A matching node's children are not searched.
    ''' </summary>
    Private Function CheckServerInTree(ByVal strServer As String, ByRef trv As TreeView) As Boolean

        ' blnFound is passed by reference into CheckServerInNode. Once any level sets it, both
        ' this loop and the recursion stop, so only one node is ticked per name.
        Dim blnFound As Boolean = False
        For Each rootnode As TreeNode In trv.Nodes
            Dim blnserver As Boolean = (rootnode.Tag = "server" And rootnode.Text = strServer)
            If blnserver = True Then
                rootnode.Checked = True : blnFound = True : Exit For
            Else
                ' A root node that is not the wanted server is searched depth first through its
                ' descendants before the next root is tried.
                CheckServerInNode(strServer, rootnode, blnFound) : If blnFound = True Then Exit For
            End If
        Next
        Return blnFound

    End Function

    ''' <summary>
    ''' Depth-first search of one subtree. The node is ticked when its text equals strServer and its
    ''' Tag is "server"; otherwise each child is searched until blnFound turns True. Nodes are only
    ''' ever ticked here, never unticked.
    ''' </summary>
    Private Sub CheckServerInNode(ByVal strServer As String, ByVal rootnode As TreeNode, ByRef blnFound As Boolean)

        Dim blnserver As Boolean = (rootnode.Text = strServer And rootnode.Tag = "server")
        If blnserver = True Then
            rootnode.Checked = True : blnFound = True
        Else
            For Each NewNode As TreeNode In rootnode.Nodes
                CheckServerInNode(strServer, NewNode, blnFound) : If blnFound = True Then Exit For
            Next
        End If

    End Sub
    ''' <summary>
    ''' Ticks the DC names first and then the workstation names. A name whose domain has not been
    ''' expanded yet has no node and is simply not found. That is why the AfterExpand handler calls
    ''' this again after each fill.
    ''' </summary>
    Public Sub SelectExistingInputs()

        Try
            For Each DCName As String In SelectedDC.Keys
                CheckServerInTree(DCName, DetailTreeView)
            Next


            For Each wkName As String In SelectedWk.Keys
                CheckServerInTree(wkName, DetailTreeView)
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "SelectExistingInputs")
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Scans only the top-level nodes, from Nodes(0) along NextNode, and acts on the first whose
    ''' text equals strDomainToClear. By default that node is expanded, which may trigger the server
    ''' scan. With blnFromSelection True it is unticked instead, and the click handler runs so Next
    ''' is re-evaluated.
    ''' </summary>
    Private Sub SelectSiblingByText(ByRef strDomainToClear As String, Optional ByRef blnFromSelection As Boolean = False)

        Dim rootnode As TreeNode, blnLoop As Boolean
        rootnode = DetailTreeView.Nodes(0) : blnLoop = True

        Do While blnLoop = True And Not rootnode Is Nothing
            If rootnode.Text = strDomainToClear Then
                If blnFromSelection = False Then
                    rootnode.Expand()
                Else
                    rootnode.Checked = False : HandleNodeMouseClick(DetailTreeView, New System.Windows.Forms.TreeNodeMouseClickEventArgs(rootnode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                End If
                ' Stops after the first match, so duplicate top-level texts affect only the
                ' earliest node.
                blnLoop = False
            End If
            rootnode = rootnode.NextNode
        Loop

    End Sub
#Region "Collect Selected Share Folders"

    ''' <summary>
    ''' Handles top-level share nodes with the "checked1" image and Tag exactly "#SHARE#". When
    ''' blnCollect is set, each one is registered as a SharedFolderOptions in _addedShares. Checked
    ''' nodes whose Tag starts with "*$^&amp;@" also get a row named after their grandparent, unless
    ''' the collection is cancelled. Descent goes through SearchSharesSubNodes.
    ''' </summary>
    Public Sub CollectSelectedShares_org(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)

        Dim objShareOptions As SharedFolderOptions = Nothing
        Dim mainnode As TreeNode
        Dim tagValue As String = String.Empty
        Dim ImageValue As String = String.Empty
        Dim Includesubfolders As Boolean = False
        Dim Subfolderlevel As Integer = 0

        Try
            ' we should display all the shared folders on right pane
            For Each mainnode In trvShareFolder.Nodes

                If Not mainnode Is Nothing And mainnode.ImageKey = "checked1" Then

                    tagValue = mainnode.Tag
                    If blnCollect AndAlso Not String.IsNullOrEmpty(tagValue) AndAlso tagValue = "#SHARE#" Then
                        objShareOptions = New SharedFolderOptions
                        objShareOptions.SharedFolderName = mainnode.Text
                        Includesubfolders = objShareOptions.IncludeSubFolders
                        Subfolderlevel = objShareOptions.SubFolderLevel
                        ' Keys are lower-cased, so "Data" and "data" map to one entry. The
                        ' Contains check keeps a repeated share from being added twice.
                        If (_addedShares.Contains(LCase(mainnode.Text)) = False) Then
                            _addedShares.Add(objShareOptions, LCase(mainnode.Text))
                        End If
                        objShareOptions = Nothing
                    End If
                End If

                If mainnode.Checked Then

                    ImageValue = mainnode.Tag
                    If blnIsCanelled = False AndAlso Not String.IsNullOrEmpty(ImageValue) AndAlso ImageValue.StartsWith("*$^&@") Then

                        ' The row takes the grandparent's text, so the share node is expected two
                        ' levels below the node naming its server.
                        AddCollectedFolderItem(lvwFolders, mainnode.Text, mainnode.Parent.Parent.Text)

                    End If

                End If

                Call SearchSharesSubNodes(mainnode, blnIsCanelled, blnCollect)

            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "CollectSelectedShares")
        End Try

    End Sub
    ''' <summary>
    ''' For the given node and then each direct child, a node with the "checked1" image and a Tag
    ''' starting with "*$^&amp;@" is registered when blnCollect is set. It also gets a row unless
    ''' cancelled. Each child is then passed to SearchSharesSubNodes, so it is evaluated again as
    ''' that call's PresentNode; the Contains check keeps its registration single.
    ''' </summary>
    Public Sub SearchSharesSubNodes_org(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)


        Dim neededNode As TreeNode
        Dim tagValue As String = String.Empty
        Dim imageValue As String = String.Empty
        Dim objShareOptions As SharedFolderOptions = Nothing
        Dim Includesubfolders As Boolean = False
        Dim Subfolderlevel As Integer = 0

        Try
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" Then

                tagValue = PresentNode.Tag
                If blnCollect AndAlso Not String.IsNullOrEmpty(tagValue) AndAlso tagValue.StartsWith("*$^&@") Then
                    objShareOptions = New SharedFolderOptions
                    objShareOptions.SharedFolderName = PresentNode.Text
                    Includesubfolders = objShareOptions.IncludeSubFolders
                    Subfolderlevel = objShareOptions.SubFolderLevel
                    If (_addedShares.Contains(LCase(PresentNode.Text)) = False) Then
                        _addedShares.Add(objShareOptions, LCase(PresentNode.Text))
                    End If
                    objShareOptions = Nothing
                End If
            End If

            ' imageValue stays empty unless the node has the "checked1" image, so an unticked node
            ' never adds a row.
            If PresentNode.ImageKey = "checked1" Then
                imageValue = PresentNode.Tag
            End If


            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(imageValue) AndAlso imageValue.StartsWith("*$^&@") Then

                AddCollectedFolderItem(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)

            End If

            If PresentNode.Nodes.Count > 0 Then

                For Each neededNode In PresentNode.Nodes
                    If Not neededNode Is Nothing Then
                        tagValue = String.Empty

                        tagValue = neededNode.Tag
                        If blnCollect AndAlso neededNode.ImageKey = "checked1" AndAlso Not String.IsNullOrEmpty(tagValue) AndAlso tagValue.StartsWith("*$^&@") Then
                            objShareOptions = New SharedFolderOptions
                            objShareOptions.SharedFolderName = neededNode.Text
                            Includesubfolders = objShareOptions.IncludeSubFolders
                            Subfolderlevel = objShareOptions.SubFolderLevel
                            If (_addedShares.Contains(LCase(neededNode.Text)) = False) Then
                                _addedShares.Add(objShareOptions, LCase(neededNode.Text))
                            End If
                            objShareOptions = Nothing
                        End If

                        imageValue = String.Empty

                        If neededNode.ImageKey = "checked1" Then

                            imageValue = neededNode.Tag

                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(imageValue) AndAlso imageValue.StartsWith("*$^&@") Then
                                AddCollectedFolderItem(lvwFolders, neededNode.Text, neededNode.Parent.Parent.Text)
                            End If
                        End If
                    End If
                    Call SearchSharesSubNodes(neededNode, blnIsCancelled, blnCollect)
                Next

            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "SearchSharesSubNodes")
        End Try

    End Sub


    ''' <summary>
    ''' Walks top-level nodes like CollectSelectedShares_org, but nodes tagged "server" or
    ''' "scanserver" are never registered or listed. Rows depend on the "checked1" image rather than
    ''' the Checked property, and the server name is chosen by the grandparent's Tag.
    ''' </summary>
    Public Sub CollectSelectedShares(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)

        Dim objShareOptions As SharedFolderOptions = Nothing
        Dim mainnode As TreeNode
        Dim tagValue As String = String.Empty
        Dim ImageValue As String = String.Empty
        Dim Includesubfolders As Boolean = False
        Dim Subfolderlevel As Integer = 0

        Try
            ' we should display all the shared folders on right pane
            For Each mainnode In trvShareFolder.Nodes

                ' Only a Tag of exactly "#SHARE#" is registered at this level. Tags starting with
                ' "*$^&@" are handled in the row step below and in the subtree walk.
                If Not mainnode Is Nothing And mainnode.ImageKey = "checked1" And Not (mainnode.Tag = "server" Or mainnode.Tag = "scanserver") Then

                    tagValue = mainnode.Tag
                    If blnCollect AndAlso Not String.IsNullOrEmpty(tagValue) AndAlso tagValue = "#SHARE#" Then
                        objShareOptions = New SharedFolderOptions
                        objShareOptions.SharedFolderName = mainnode.Text
                        Includesubfolders = objShareOptions.IncludeSubFolders
                        Subfolderlevel = objShareOptions.SubFolderLevel
                        If (_addedShares.Contains(LCase(mainnode.Text)) = False) Then
                            _addedShares.Add(objShareOptions, LCase(mainnode.Text))
                        End If
                        objShareOptions = Nothing
                    End If
                End If

                If mainnode.ImageKey = "checked1" And Not (mainnode.Tag = "server" Or mainnode.Tag = "scanserver") Then

                    ImageValue = mainnode.Tag
                    If blnIsCanelled = False AndAlso Not String.IsNullOrEmpty(ImageValue) AndAlso ImageValue.StartsWith("*$^&@") Then
                        Dim newSharedfolder As String = ImageValue.Replace(("*$^&@"), "").Trim
                        ' When the grandparent is a group node tagged "WKC" or "DC", the server is
                        ' one level higher. For example, with the chain share, parent, group node
                        ' "DC", node "SRV1", the row's server is "SRV1". Otherwise it is the
                        ' grandparent's text.
                        If mainnode.Parent.Parent.Tag = "WKC" Or mainnode.Parent.Parent.Tag = "DC" Then
                            AddCollectedFolderItem(lvwFolders, mainnode.Text, mainnode.Parent.Parent.Parent.Text)
                        Else
                            AddCollectedFolderItem(lvwFolders, mainnode.Text, mainnode.Parent.Parent.Text)
                        End If
                    End If
                End If

                ' Every top-level node is searched further, ticked or not, because ticked shares
                ' may sit deeper.
                Call SearchSharesSubNodes(mainnode, blnIsCanelled, blnCollect)

            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Recursive partner of CollectSelectedShares with the same rules. Server nodes are skipped, a
    ''' "*$^&amp;@" Tag prefix plus the "checked1" image selects a share, and "WKC" or "DC"
    ''' grandparents move the server name up one level. Each node is examined as PresentNode, and
    ''' again as a child of its parent.
    ''' </summary>
    Public Sub SearchSharesSubNodes(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

        Dim neededNode As TreeNode
        Dim tagValue As String = String.Empty
        Dim imageValue As String = String.Empty
        Dim objShareOptions As SharedFolderOptions = Nothing

        Dim Includesubfolders As Boolean = False
        Dim Subfolderlevel As Integer = 0

        Try
            ' Server and scanserver nodes are left out, so a server whose Tag would otherwise
            ' match is never taken as a share.
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                tagValue = PresentNode.Tag
                If blnCollect AndAlso Not String.IsNullOrEmpty(tagValue) AndAlso tagValue.StartsWith("*$^&@") Then
                    objShareOptions = New SharedFolderOptions
                    objShareOptions.SharedFolderName = PresentNode.Text
                    Includesubfolders = objShareOptions.IncludeSubFolders
                    Subfolderlevel = objShareOptions.SubFolderLevel
                    If (_addedShares.Contains(LCase(PresentNode.Text)) = False) Then
                        _addedShares.Add(objShareOptions, LCase(PresentNode.Text))
                    End If
                    objShareOptions = Nothing
                End If
            End If

            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                imageValue = PresentNode.Tag
            End If


            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(imageValue) AndAlso imageValue.StartsWith("*$^&@") Then
                ' Same server-name choice as in CollectSelectedShares: the great-grandparent's
                ' text under a "WKC" or "DC" group, otherwise the grandparent's.
                If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Then
                    AddCollectedFolderItem(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                Else
                    AddCollectedFolderItem(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
                End If
            End If


            If PresentNode.Nodes.Count > 0 Then
                For Each neededNode In PresentNode.Nodes
                    If Not neededNode Is Nothing Then
                        ' tagValue is reset for each child, so a Nothing Tag leaves it empty
                        ' instead of keeping the previous child's value.
                        tagValue = String.Empty : tagValue = neededNode.Tag
                        ' Unlike the PresentNode step, this check does not exclude server tags.
                        ' Such a node still needs the "*$^&@" prefix to be registered.
                        If blnCollect AndAlso neededNode.ImageKey = "checked1" AndAlso Not String.IsNullOrEmpty(tagValue) AndAlso tagValue.StartsWith("*$^&@") Then
                            objShareOptions = New SharedFolderOptions
                            objShareOptions.SharedFolderName = neededNode.Text
                            Includesubfolders = objShareOptions.IncludeSubFolders
                            Subfolderlevel = objShareOptions.SubFolderLevel
                            If (_addedShares.Contains(LCase(neededNode.Text)) = False) Then
                                _addedShares.Add(objShareOptions, LCase(neededNode.Text))
                            End If
                            objShareOptions = Nothing
                        End If

                        ' Cleared per child, so a child without the "checked1" image cannot reuse
                        ' the previous child's tag and add a row.
                        imageValue = String.Empty

                        If neededNode.ImageKey = "checked1" And Not (neededNode.Tag = "server" Or neededNode.Tag = "scanserver") Then
                            imageValue = neededNode.Tag
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(imageValue) AndAlso imageValue.StartsWith("*$^&@") Then

                                If (neededNode.Parent.Parent.Tag = "WKC" Or neededNode.Parent.Parent.Tag = "DC") Then
                                    AddCollectedFolderItem(lvwFolders, neededNode.Text, neededNode.Parent.Parent.Parent.Text)
                                Else
                                    AddCollectedFolderItem(lvwFolders, neededNode.Text, neededNode.Parent.Parent.Text)
                                End If
                            End If
                        End If
                    End If
                    ' Recurses into every child, ticked or not, so shares at any depth below an
                    ' unticked folder are still found.
                    Call SearchSharesSubNodes(neededNode, blnIsCancelled, blnCollect)
                Next

            End If
        Catch ex As Exception
            ' Any exception ends the walk of this subtree only. The caller's loop continues with
            ' its next node.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "SearchSharesSubNodes")
        End Try
    End Sub

#End Region


End Class
End Namespace
