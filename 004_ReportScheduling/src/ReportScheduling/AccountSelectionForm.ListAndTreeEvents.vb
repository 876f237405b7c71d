' Handles the list, tree and option events of the account-selection wizard form and keeps the
' shared counters and button states in step with what the user picks. The server and share trees
' use the image keys "unchecked" and "checked" as a tick state, and the toggle handlers adjust
' _checkedCount, _domainCheckedCount and _columnWidth, then enable cmdCancel once something is
' selected. Navigation keys set _isValid, which makes the next toggle call on that tree return
' without changing anything, while Enter or Space call the toggle directly. LoadBRReports fills
' tvwInput with report categories and titles, and HandleInputNodeClick works out the wizard's step
' count from the chosen report's key. Closing the form deletes its working database files.
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSManagerAnalyser
Imports NTFSManagerCommon
Imports NTFSMANAGER

Namespace ReportScheduling
Partial Friend Class AccountSelectionForm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Hides the form and locks its redraw with LockWindowUpdate on the form handle before deleting
	''' files, then unlocks with 0 and restores the cursor on both the normal and the error path.
	''' </summary>
	Private Sub HandleFormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		On Error GoTo ErrHandler

		Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

		Me.Hide()
		Me.Refresh()
		System.Windows.Forms.Application.DoEvents()
		mGlob.LockWindowUpdate(Me.Handle.ToInt32())

		' Kill raises an error when the file is absent, which jumps to ErrHandler and skips the
		' Enumerator deletion and the clearing of _folderOptions.
		Kill(StartupHelpers.GObj_DataHandler.DbName("Reports"))
		' The attribute mask lets Dir find the file even when it is marked read-only, hidden or
		' system; Dir returns an empty name when nothing matches, so Kill runs only if the file
		' exists.
		If Len(Dir(StartupHelpers.GObj_DataHandler.DbName("Enumerator"), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) Then Kill(StartupHelpers.GObj_DataHandler.DbName("Enumerator"))
		ClearCollection(_folderOptions)
		System.Windows.Forms.Application.DoEvents()
		Cursor.Current = System.Windows.Forms.Cursors.Default
		mGlob.LockWindowUpdate(0) 'enable updates
		Exit Sub
ErrHandler:
		' Any error jumps here and skips the remaining steps; the cursor and redraw are still
		' restored below.
		mGlob.WriteToLog(Err.Number, Err.Description, "frmARKBuiltinReport", "FormUnload")
		Cursor.Current = System.Windows.Forms.Cursors.Default
		mGlob.LockWindowUpdate(0) 'enable updates
	End Sub

	Private Sub HandleFormLoad(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		On Error Resume Next
	End Sub

	Private Sub HandleNoOp(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		On Error Resume Next
	End Sub

	''' <summary>
	''' Builds one root node per report category in tvwInput, added with an empty key, and one child
	''' per report under it, keyed by the report key and shown with the "Report" image.
	''' </summary>
	Sub LoadBRReports()
		Dim obReps As Object
		Dim sReps() As String
		Dim sTitles() As String
		Dim sTitle As String
		Dim sKey As String
		Dim nCategoryNode As TreeNode
		Dim nNode As TreeNode
		Dim i As Short
		Dim j As Short
		obReps = New Reports()
		obReps.GObj_DataHandler = StartupHelpers.GObj_DataHandler
		sReps = VB6.CopyArray(obReps.GetReportCategories)
		For i = 0 To UBound(sReps)
			nCategoryNode = tvwInput.Nodes.Add("", sReps(i), sReps(i), sReps(i))
			' GStr_Tab must be set before GetReportTitles, because the titles are read through the
			' shared data handler for whichever category this names.
			StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & sReps(i)
			sTitles = VB6.CopyArray(obReps.GetReportTitles)
			For j = 0 To UBound(sTitles)
				' Each title entry has the form "title;key", split at the first semicolon; for
				' example "Disk usage;Report105" gives the text "Disk usage" and the key
				' "Report105". An entry with no semicolon makes the length passed to Mid -1, and
				' the call raises an error.
				sTitle = Mid(sTitles(j), 1, InStr(sTitles(j), ";") - 1)
				sKey = Mid(sTitles(j), InStr(sTitles(j), ";") + 1)
				nNode = nCategoryNode.Nodes.Add(sKey, sTitle, "Report", "Report")
				' The description stored in Tag is what HandleInputNodeClick shows when this
				' report is clicked.
				nNode.Tag = obReps.GetReportDescription(sKey)
			Next
		Next

		obReps = Nothing
		sTitles = Nothing
		sReps = Nothing
	End Sub

	''' <summary>
	''' Each header click flips the direction and installs a comparer for the clicked column. While
	''' Sorting is None, neither branch runs and Sort uses whatever sorter is already set.
	''' </summary>
	Private Sub SortAccountsList(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lvwAccountsList.ColumnClick
		Dim ColumnHead As System.Windows.Forms.ColumnHeader
		ColumnHead = lvwAccountsList.Columns.Item(eventArgs.Column)

		If lvwAccountsList.Sorting = System.Windows.Forms.SortOrder.Ascending Then
			lvwAccountsList.Sorting = System.Windows.Forms.SortOrder.Descending
			lvwAccountsList.ListViewItemSorter = CType(New ListViewItemComparer(eventArgs.Column, System.Windows.Forms.SortOrder.Descending), System.Collections.IComparer)
		ElseIf lvwAccountsList.Sorting = System.Windows.Forms.SortOrder.Descending Then
			lvwAccountsList.Sorting = System.Windows.Forms.SortOrder.Ascending
			lvwAccountsList.ListViewItemSorter = CType(New ListViewItemComparer(eventArgs.Column, System.Windows.Forms.SortOrder.Ascending), System.Collections.IComparer)
		End If
		lvwAccountsList.Sort()
	End Sub

	''' <summary>
	''' A double-click reuses the Add button's handler, with the button passed as sender.
	''' </summary>
	Private Sub AddAccountToList(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvwAccountsList.DoubleClick
		AddSelectedAccount(cmdAddAccntToList, New System.EventArgs())
	End Sub

	''' <summary>
	''' Uses the same direction toggle as the accounts list; no explicit Sort call follows here.
	''' </summary>
	Private Sub SortFoldersList(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lvwFolders.ColumnClick
		Dim ColumnHead As System.Windows.Forms.ColumnHeader
		ColumnHead = lvwFolders.Columns.Item(eventArgs.Column)

		If lvwFolders.Sorting = System.Windows.Forms.SortOrder.Ascending Then
			lvwFolders.Sorting = System.Windows.Forms.SortOrder.Descending
			lvwFolders.ListViewItemSorter = CType(New ListViewItemComparer(eventArgs.Column, System.Windows.Forms.SortOrder.Descending), System.Collections.IComparer)
		ElseIf lvwFolders.Sorting = System.Windows.Forms.SortOrder.Descending Then
			lvwFolders.Sorting = System.Windows.Forms.SortOrder.Ascending
			lvwFolders.ListViewItemSorter = CType(New ListViewItemComparer(eventArgs.Column, System.Windows.Forms.SortOrder.Ascending), System.Collections.IComparer)
		End If
	End Sub

	''' <summary>
	''' Runs the Edit button's handler only when the list has items, so double-clicking an empty
	''' list does nothing.
	''' </summary>
	Private Sub EditFolderSettingsClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvwFolders.DoubleClick
		If lvwFolders.Items.Count > 0 Then
			EditFolderOptions(cmdEditFolderSettings, New System.EventArgs())
		End If
	End Sub

	Private Sub UpdateFolderCancelState(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ItemCheckedEventArgs) Handles lvwFolders.ItemChecked
		Dim Item As System.Windows.Forms.ListViewItem
		Item = eventArgs.Item
		' cmdCancel stays enabled only while the helper finds at least one selected shared folder.
		cmdCancel.Enabled = DomainTreeHelpers.IsAnySharedFolderSelectedInListview(lvwFolders)
	End Sub

	Private Sub SortSelectedAccounts(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lvwSelectedAccounts.ColumnClick
		Dim ColumnHead As System.Windows.Forms.ColumnHeader
		ColumnHead = lvwSelectedAccounts.Columns.Item(eventArgs.Column)

		If lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Ascending Then
			lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Descending
			lvwSelectedAccounts.ListViewItemSorter = CType(New ListViewItemComparer(eventArgs.Column, System.Windows.Forms.SortOrder.Descending), System.Collections.IComparer)
		ElseIf lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Descending Then
			lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Ascending
			lvwSelectedAccounts.ListViewItemSorter = CType(New ListViewItemComparer(eventArgs.Column, System.Windows.Forms.SortOrder.Ascending), System.Collections.IComparer)
		End If
	End Sub

	''' <summary>
	''' Reacts only to the option becoming checked, because CheckedChanged also fires for the option
	''' being cleared. While optDom0 is checked, it remembers the account type in optDom0.Tag: 0 for
	''' optAcctType0, 1 for optAcctType1, -1 for neither.
	''' </summary>
	Private Sub HandleDomainOptionChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optAcctType2.CheckedChanged, optAcctType1.CheckedChanged, optAcctType0.CheckedChanged
		Dim Index As Short
		If CBool(eventSender.Checked) Then
			Index = CShort(eventSender.TabIndex)
			If optDom0.Checked Then
				optDom0.Tag = IIf(optAcctType0.Checked, 0, IIf(optAcctType1.Checked, 1, -1))
			End If
		End If
	End Sub

	''' <summary>
	''' Index is the sender's TabIndex. optAcctType0 is enabled only when that is 58, and TabIndex 0
	''' restores the account type saved in optDom0.Tag; any other TabIndex forces optAcctType1.
	''' </summary>
	Private Sub UpdateAccountTypeOptions(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDom0.CheckedChanged, optDom1.CheckedChanged
		Dim Index As Short
		If CBool(eventSender.Checked) Then
			Index = CShort(eventSender.TabIndex)
			optAcctType0.Enabled = Index = 58
			optAcctType1.Enabled = True
			If Index = 0 Then
				' An empty or "-1" Tag means no type was saved, so both account-type options are
				' cleared.
				If CStr(optDom0.Tag) = "" Or CStr(optDom0.Tag) = "-1" Then
					optAcctType0.Checked = False
					optAcctType1.Checked = False
				Else
					If optDom0.Tag = 0 Then optAcctType0.Checked = True
					If optDom0.Tag = 1 Then optAcctType1.Checked = True
				End If
			Else
				optAcctType1.Checked = True
			End If
		End If
	End Sub

	''' <summary>
	''' Options are told apart by TabIndex. With 17 the server tree is enabled, and the domain and
	''' server counts are restored from the copies saved by the toggle handlers. With 18 the name
	''' box is enabled and cmdCancel needs non-blank text. Any other TabIndex leaves cmdCancel
	''' enabled.
	''' </summary>
	Private Sub UpdateServerOptions(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDomServers0.CheckedChanged, optDomServers2.CheckedChanged, optDomServers1.CheckedChanged
		Const GETDOMSERVERS As Short = 17
		Const GETENTONLYSEVERS As Short = 18
		Dim Index As Short
		If CBool(eventSender.Checked) Then
			Index = CShort(eventSender.TabIndex)
			tvwDomServers.Enabled = Index = GETDOMSERVERS
			txtServerName.Enabled = Index = GETENTONLYSEVERS
			cmdCancel.Enabled = True
			If Index = GETDOMSERVERS Then
				_domainCheckedCount = _minSelection
				_columnWidth = _savedSharedCount
				cmdCancel.Enabled = _checkedCount > 0
			ElseIf Index = GETENTONLYSEVERS Then
				cmdCancel.Enabled = Len(Trim(txtServerName.Text)) > 0
			End If
		End If
	End Sub

	''' <summary>
	''' Keeps a running count of ticked account nodes. AfterCheck also fires for ticks changed in
	''' code, so those are counted too.
	''' </summary>
	Private Sub CountCheckedNodes(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwAccounts.AfterCheck
		Dim n As TreeNode
		n = eventArgs.Node
		If n.Checked Then
			_checkedAccountCount += 1
		Else
			_checkedAccountCount -= 1
		End If
		cmdCancel.Enabled = _checkedAccountCount > 0
	End Sub

	Private Sub UpdateRemoveButton(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwAccounts.NodeMouseClick
		Dim n As TreeNode
		n = eventArgs.Node
		' CStr of an empty Tag gives "", so Remove is enabled only for nodes that carry a
		' non-blank Tag.
		cmdRemove.Enabled = n IsNot Nothing AndAlso Len(Trim(CStr(n.Tag))) > 0
	End Sub

	Private Sub CountCheckedInput(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwCriteria1.AfterCheck
		Dim n As TreeNode
		n = eventArgs.Node
		If n.Checked Then
			_checkedCriteria1Count += 1
		Else
			_checkedCriteria1Count -= 1
		End If
		UpdateCancelButton()
	End Sub

	''' <summary>
	''' Counts into the same _checkedAccountCount as tvwAccounts, so ticks in both trees add to one
	''' total.
	''' </summary>
	Private Sub TrackCheckedFolderNode(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwCriteria2.AfterCheck
		Dim n As TreeNode
		n = eventArgs.Node
		If n.Checked Then
			_checkedAccountCount += 1
		Else
			_checkedAccountCount -= 1
		End If
		UpdateCancelButton()
	End Sub

	''' <summary>
	''' A first child with the "torch" image marks a domain whose servers are not loaded yet; the
	''' helper fills it with "unchecked" server nodes. Every expanded node needs at least one child,
	''' because FirstNode is read without a check. DoEvents lets the status label repaint before it
	''' is cleared.
	''' </summary>
	Private Sub LoadDomainServers(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwDomServers.AfterExpand
		Dim n As TreeNode
		n = e.Node
		If n.FirstNode.ImageKey = "torch" Then
			My.Forms.MainForm.MessageLabel.Text = "Searching servers in '" & n.Text & "' domain..."
			DomainTreeHelpers.FillTreeWithComputersEX(tvwDomServers, n, False, "unchecked", "", True)
			System.Windows.Forms.Application.DoEvents()
			My.Forms.MainForm.MessageLabel.Text = ""
		End If
	End Sub

	''' <summary>
	''' Navigation keys set _isValid so that the next toggle call on this tree is ignored once; any
	''' other key clears it so clicks toggle normally.
	''' </summary>
	Private Sub HandleDomainServersKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwDomServers.KeyDown
		Dim KeyCode As Short = e.KeyCode
		Dim Shift As Short = e.KeyData \ &H10000
		Select Case KeyCode
			Case System.Windows.Forms.Keys.Home, System.Windows.Forms.Keys.End, System.Windows.Forms.Keys.Left, System.Windows.Forms.Keys.Up, System.Windows.Forms.Keys.Right, System.Windows.Forms.Keys.Down
				_isValid = True
			Case Else
				_isValid = False
		End Select
	End Sub

	''' <summary>
	''' Enter (13) or Space (32) toggles the selected node as a click would, and the key is then
	''' swallowed by turning it into Chr(0) with Handled set.
	''' </summary>
	Private Sub HandleDomainServersKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tvwDomServers.KeyPress
		Dim KeyAscii As Short = Asc(e.KeyChar)
		If (KeyAscii = 13 Or KeyAscii = 32) Then
			KeyAscii = 0
			_isValid = False
			Call ToggleDomainServerNode(tvwDomServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwDomServers.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
		End If
		e.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then
			e.Handled = True
		End If
	End Sub

	''' <summary>
	''' Collapsing a category selects it and runs the click handler, so the description, title and
	''' step count follow the collapsed node.
	''' </summary>
	Private Sub HandleInputNodeSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwInput.AfterCollapse
		Dim Node As TreeNode
		Node = e.Node
		tvwInput.SelectedNode = Node
		'call evMouse click event.
		HandleInputNodeClick(tvwInput, New System.Windows.Forms.TreeNodeMouseClickEventArgs(Node, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
	End Sub

	Private Sub LoadUserListServers(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwUserListServers.AfterExpand
		Dim n As System.Windows.Forms.TreeNode
		n = e.Node
		If n.FirstNode.ImageKey = "torch" Then
			My.Forms.MainForm.MessageLabel.Text = "Searching servers in '" & n.Text & "' domain..."
			DomainTreeHelpers.FillTreeWithComputersEX(tvwUserListServers, n, False, "greencomputer", "", True)
			System.Windows.Forms.Application.DoEvents()
			My.Forms.MainForm.MessageLabel.Text = ""
		End If
	End Sub

	Private Sub HandleUserListKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwUserListServers.KeyDown
		Dim KeyCode As Short = e.KeyCode
		Dim Shift As Short = e.KeyData \ &H10000
		' Any key clears _isValid here, so the click handler for this tree is never skipped after
		' a keystroke.
		_isValid = False
	End Sub

	Private Sub HandleUserListKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tvwUserListServers.KeyPress
		Dim KeyAscii As Short = Asc(e.KeyChar)
		If (KeyAscii = 13 Or KeyAscii = 32) Then
			KeyAscii = 0
			_isValid = False
			Call HandleUserListNodeClick(tvwUserListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwUserListServers.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
		End If
		e.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then
			e.Handled = True
		End If
	End Sub

	''' <summary>
	''' Keeps at most one chosen computer. It clears the "dc" branch of tvwSelected, then adds the
	''' clicked node under key "DC" &amp; name only if it has the "greencomputer" image. Errors are
	''' ignored, so a missing "dc" node does not stop the handler.
	''' </summary>
	Private Sub HandleUserListNodeClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwUserListServers.NodeMouseClick
		Dim Node As TreeNode
		Node = eventArgs.Node
		On Error Resume Next
		If _isValid Then
			_isValid = False
			Exit Sub
		End If
		Err.Clear()
		DomainTreeHelpers.ClearChildNodes(tvwSelected, tvwSelected.Nodes("dc"))
		Err.Clear()
		If Node.ImageKey = "greencomputer" Then
			tvwSelected.Nodes("dc").Nodes.Add("DC" & Node.Name, Node.Name)
		End If
		cmdCancel.Enabled = tvwSelected.Nodes("dc").GetNodeCount(False) > 0
	End Sub

	Private Sub LoadSharedFolderServers(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwSharedFolderListServers.AfterExpand
		Dim n As System.Windows.Forms.TreeNode
		n = e.Node
		If n.FirstNode.ImageKey = "torch" Then
			My.Forms.MainForm.MessageLabel.Text = "Searching servers in '" & n.Text & "' domain..."
			DomainTreeHelpers.FillTreeWithComputersEX(tvwSharedFolderListServers, n, False, "unchecked", "", True)
			System.Windows.Forms.Application.DoEvents()
			My.Forms.MainForm.MessageLabel.Text = ""
		End If
	End Sub

	Private Sub HandleSharedFoldersKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwSharedFolderListServers.KeyDown
		Dim KeyCode As Short = e.KeyCode
		Dim Shift As Short = e.KeyData \ &H10000
		Select Case KeyCode
			Case System.Windows.Forms.Keys.Home, System.Windows.Forms.Keys.End, System.Windows.Forms.Keys.Left, System.Windows.Forms.Keys.Up, System.Windows.Forms.Keys.Right, System.Windows.Forms.Keys.Down
				_isValid = True
			Case Else
				_isValid = False
		End Select
	End Sub

	Private Sub HandleSharedFoldersKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tvwSharedFolderListServers.KeyPress
		Dim KeyAscii As Short = Asc(e.KeyChar)
		If (KeyAscii = 13 Or KeyAscii = 32) Then
			KeyAscii = 0
			_isValid = False
			Call ToggleSharedFolderNode(tvwSharedFolderListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwSharedFolderListServers.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
		End If
		e.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then
			e.Handled = True
		End If
	End Sub

	''' <summary>
	''' Flips a tickable node and mirrors it in tvwSelected's "shares" branch, keyed by the node
	''' name. Nodes with any other image, such as "torch", are ignored. cmdCancel follows whether
	''' any share remains.
	''' </summary>
	Private Sub ToggleSharedFolderNode(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwSharedFolderListServers.NodeMouseClick
		Dim Node As TreeNode
		Node = eventArgs.Node
		On Error Resume Next
		If _isValid Then
			_isValid = False
			Exit Sub
		End If
		If Not (Node.ImageKey = "unchecked") And Not (Node.ImageKey = "checked") Then Exit Sub
		Node.ImageKey = IIf(Node.ImageKey = "unchecked", "checked", "unchecked")
		Node.SelectedImageKey = Node.ImageKey

		If Node.ImageKey = "unchecked" Then
			tvwSelected.Nodes("shares").Nodes.RemoveByKey(Node.Name)
		ElseIf Node.ImageKey = "checked" Then
			tvwSelected.Nodes("shares").Nodes.Add(Node.Name, Node.Name)
		End If
		cmdCancel.Enabled = tvwSelected.Nodes("shares").GetNodeCount(False) > 0
	End Sub

	''' <summary>
	''' For a leaf with a parent, _columnWidth moves by ±1, and _domainCheckedCount moves by ±1 only
	''' if SetParentNode changed the parent's image. Otherwise the domain count moves by ±1 and
	''' _columnWidth moves by the count SetChildNodes returns. For example, ticking a domain whose
	''' SetChildNodes returns 3 gives domain +1, _columnWidth +3 and _checkedCount +4. The totals
	''' are copied to _minSelection and _savedSharedCount for UpdateServerOptions.
	''' </summary>
	Private Sub ToggleDomainServerNode(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwDomServers.NodeMouseClick
		Dim Multiplier As Short
		Dim Node As TreeNode
		Node = eventArgs.Node
		Dim Parent As String
		If _isValid Then
			_isValid = False
		Else
			If Not (Node.ImageKey = "unchecked") And Not (Node.ImageKey = "checked") Then Exit Sub
			Node.ImageKey = IIf(Node.ImageKey = "unchecked", "checked", "unchecked")
			Node.SelectedImageKey = Node.ImageKey
			If Node.GetNodeCount(False) = 0 And Not Node.Parent Is Nothing Then
				Parent = Node.Parent.ImageKey
				_columnWidth = _columnWidth + IIf(Node.ImageKey = "checked", 1, -1)
				Call DomainTreeHelpers.SetParentNode(Node)
				' Multiplier stays 0 when the parent's image is unchanged, so _checkedCount then
				' moves by just ±1.
				If Parent <> Node.Parent.ImageKey Then
					Multiplier = IIf(Node.Parent.ImageKey = "unchecked", -1, 1)
					_domainCheckedCount = _domainCheckedCount + Multiplier
				End If
			Else
				_domainCheckedCount = _domainCheckedCount + IIf(Node.ImageKey = "checked", 1, -1)
				Multiplier = IIf(Node.ImageKey = "checked", 1, -1) * DomainTreeHelpers.SetChildNodes(Node, Node.ImageKey = "checked")
				_columnWidth = _columnWidth + Multiplier
			End If
			_checkedCount = _checkedCount + IIf(Node.ImageKey = "checked", 1, -1) + Multiplier
			_minSelection = _domainCheckedCount
			_savedSharedCount = _columnWidth
			cmdCancel.Enabled = _checkedCount > 0
		End If
	End Sub

	''' <summary>
	''' Toggles a node much as ToggleDomainServerNode does, but leaves SelectedImageKey alone and
	''' adjusts the domain and server counts only while optDomServers1 is checked. A set _isValid
	''' makes it do nothing, and the flag is left set.
	''' </summary>
	Private Sub ToggleNodeCheck(ByVal Node As TreeNode)
		Dim mNewTick As Boolean
		Dim I As Short
		Dim Multiplier As Short
		If _isValid Then
		Else
			If Not (Node.ImageKey = "unchecked") And Not (Node.ImageKey = "checked") Then Exit Sub
			If Node.ImageKey = "unchecked" Then
				I = 1
				Node.ImageKey = "checked"
			Else
				I = -1
				Node.ImageKey = "unchecked"
			End If
			If Node.GetNodeCount(False) = 0 And Not Node.Parent Is Nothing Then
				mNewTick = Node.Parent.ImageKey = "checked"
				DomainTreeHelpers.SetParentNode(Node)
			Else
				Multiplier = DomainTreeHelpers.SetChildNodes(Node, Node.ImageKey = "checked")
			End If
			If optDomServers1.Checked Then
				If Node.Parent Is Nothing Then
					_domainCheckedCount = _domainCheckedCount + I
					If Node.ImageKey = "checked" Then
						_columnWidth = _columnWidth + Multiplier
					Else
						_columnWidth = _columnWidth - Multiplier
					End If
				Else
					_columnWidth = _columnWidth + I
					_domainCheckedCount = _domainCheckedCount + IIf(Node.ImageKey = "unchecked", I, IIf(Node.Parent.ImageKey = "checked", 1, 0))
					Multiplier = 1
				End If
			End If

			_minSelection = _domainCheckedCount
			_savedSharedCount = _columnWidth
			' Multiplier counts affected children or one leaf. For example, unticking a root under
			' optDomServers1 with SetChildNodes returning 2 gives I = -1 and _checkedCount -3.
			If Node.ImageKey = "checked" Then
				_checkedCount = _checkedCount + I + Multiplier
			Else
				_checkedCount = _checkedCount + I - Multiplier
			End If
			cmdCancel.Enabled = _checkedCount > 0
		End If
	End Sub

	Private Sub UpdateDescriptionLabel(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvwInput.DoubleClick
		' Double-clicking a report moves straight to the next step through GoNextStep, with
		' cmdCancel as sender. A category shows the prompt and disables the button.
		If tvwInput.SelectedNode.ImageKey = "Report" Then
			lblDescription.Text = Space(13) & tvwInput.SelectedNode.Text
			cmdCancel.Enabled = True
			GoNextStep(cmdCancel, New System.EventArgs())
		Else
			lblDescription.Text = Space(13) & tvwInput.SelectedNode.Text & vbCrLf & "        ......Select any of the child reports to proceed"
			cmdCancel.Enabled = False
		End If
	End Sub

	''' <summary>
	''' _isLoaded is True only when the clicked node differs from the previous one. The step total
	''' comes from the number left after "Report" is removed from the key. Category nodes have an
	''' empty key, so ReportId stays 0 and gives 3. For example, Report150 gives 4, Report210 gives
	''' 3, Report225 gives 5, and Report100, Report200 or Report300 gives 2.
	''' </summary>
	Private Sub HandleInputNodeClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwInput.NodeMouseClick
		Dim ReportId As Short
		Dim Node As TreeNode
		Node = e.Node
		tvwInput.SelectedNode = Node
		txtTitle.Text = Node.Text
		If _lastSelectedName <> tvwInput.SelectedNode.Name Then
			_isLoaded = True
			_lastSelectedName = tvwInput.SelectedNode.Name
		Else
			_isLoaded = False
		End If
		' CShort raises an error if the key, with "Report" removed, is not numeric, and nothing
		' here catches it.
		If Node.Name <> "" Then ReportId = CShort(Replace(Node.Name, "Report", ""))
		If ReportId < 100 Then
			_currentStep = 3
		ElseIf ReportId > 100 And ReportId < 200 Then
			_currentStep = 4
		ElseIf ReportId > 200 And ReportId < 300 Then
			If ReportId > 220 Then
				_currentStep = 5
			Else
				_currentStep = 3
			End If
		Else
			_currentStep = 2
		End If
		' _currentStep2 is the current step and _currentStep the total, as in "Step 1 of 4".
		lblInfo.Text = "Step " & CStr(_currentStep2) & " of " & CStr(_currentStep)
		If Node.ImageKey = "Report" Then
			lblDescription.Text = Space(13) & Node.Tag
			Text = "Built-in Reports - " & Node.Text
			cmdCancel.Enabled = True
		Else
			lblDescription.Text = Space(13) & Node.Text & vbCrLf & "        ......Select any of the child reports to proceed"
			cmdCancel.Enabled = False
			Text = "Built-in Reports"
		End If
	End Sub
End Class
End Namespace
