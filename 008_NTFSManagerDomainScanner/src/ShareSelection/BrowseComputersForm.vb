' Lets the user pick computers, grouped by domain, and appends the picks to the caller's list box
' as DOMAIN\COMPUTER entries. The caller sets the profile, paths and target list box before the
' form loads. Load builds a DomainDataManager from them and deletes stored server records, and the
' first Activated event fills tvwEnterprise with domains, from Active Directory or from the
' profile. Each domain starts with a single "torch" placeholder child, which is replaced by
' computers only when the domain is expanded, already holds earlier picks on open, or is checked
' when OK is pressed. Check boxes are kept in step by hand: checking a domain checks its
' computers, and a domain stays checked only while all of them are.
Option Strict Off
Option Explicit On
#Region "Imports"
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
#End Region
Namespace ShareSelection
Partial Friend Class BrowseComputersForm
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Supplies the domain list in browser mode and is handed to the DomainDataManager at Load, so
	''' it must be set before the form loads.
	''' </summary>
	Dim mProfileObject As NTFSManagerDomainScanner.ScanProfile
	Private mAppPath As String
	Private mErrorLogFileName As String
	Private mProfileName As String
	''' <summary>
	''' The caller's list box: read on first activation to rebuild earlier picks and appended to on
	''' OK. It is used without a Nothing check.
	''' </summary>
	Private mSourceComputerListBox As ListBox
	''' <summary>
	''' False until the first Activated event, then True, so the trees are built only once even
	''' though Activated fires each time the form regains focus.
	''' </summary>
	Private NewlyLoaded As Boolean
	''' <summary>
	''' When True, the next NodeMouseClick only resets it and leaves the check boxes alone; KeyDown
	''' sets it from the keyboard filter.
	''' </summary>
	Private MousePressedOnCheckBox As Boolean
	Private Const ModuleName As String = "frmBrowseComputers"
	''' <summary>
	''' Created in Load and released in FormClosed; the computer loaders in browser mode read
	''' through it.
	''' </summary>
	Private UserFinderObject As DomainDataManager

	''' <summary>
	''' Read only at Load and in browser-mode domain loading, so setting it after the form has
	''' loaded has no effect on the DomainDataManager.
	''' </summary>
	Public WriteOnly Property ProfileObject() As NTFSManagerDomainScanner.ScanProfile
		Set(ByVal Value As NTFSManagerDomainScanner.ScanProfile)
			mProfileObject = Value
		End Set
	End Property
	Public Property ProfileName() As String
		Get
			ProfileName = mProfileName
		End Get
		Set(ByVal Value As String)
			mProfileName = Value
		End Set
	End Property
	Public Property AppPath() As String
		Get
			AppPath = mAppPath
		End Get
		Set(ByVal Value As String)
			mAppPath = Value
		End Set
	End Property
	Public WriteOnly Property SourceComputerListBox() As ListBox
		Set(ByVal Value As ListBox)
			mSourceComputerListBox = Value
		End Set
	End Property
	''' <summary>
	''' Copied into the DomainDataManager at Load; while it is empty, errors in this form are not
	''' logged.
	''' </summary>
	Public Property ErrorLogFileName() As String
		Get
			ErrorLogFileName = mErrorLogFileName
		End Get
		Set(ByVal Value As String)
			mErrorLogFileName = Value
		End Set
	End Property
	Private Sub cmdCancel_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.Close()
	End Sub
	''' <summary>
	''' Walks each domain under the root, loads and checks every computer of a checked domain whose
	''' computers were never fetched, then appends all checked computers to the list box and closes.
	''' </summary>
	Private Sub cmdOK_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

		Dim pIterator As TreeNode

		If tvwEnterprise.Nodes.Count > 0 Then

			pIterator = tvwEnterprise.Nodes(0).FirstNode

			While pIterator IsNot Nothing
				If pIterator.Checked Then
					' A first child with the "torch" image is the placeholder, meaning the domain
					' was checked without ever being expanded, so its computers must be fetched
					' before they can be checked and transferred.
					If (pIterator.GetNodeCount(False) > 0) AndAlso (pIterator.FirstNode.ImageKey = "torch") Then

                        If (NTFSManagerCommon.ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.BrowserService) Then
                            LoadComputersToTree(CStr(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, NTFSManagerCommon.mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityManager-" & System.Environment.MachineName)), pIterator, UserFinderObject, tvwEnterprise, mErrorLogFileName, "SCPRCOMP")
                        ElseIf (NTFSManagerCommon.ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory) Then
                            LoadComputersToTreeForAD(pIterator, tvwEnterprise, mErrorLogFileName, "SCPRCOMP")
                        End If

						' Runs after loading so the freshly added computer nodes, not the
						' placeholder, receive the check; in a mode that is neither BrowserService
						' nor ActiveDirectory nothing is loaded and only the placeholder is
						' checked.
						SelectChildNodes(pIterator)
					End If
				End If
				' Called for every domain, checked or not, so computers checked one by one under a
				' partly checked domain are still transferred.
				TransferCheckedComputersToScanSourceNamesListControl(pIterator)
				pIterator = pIterator.NextNode
			End While

			If mSourceComputerListBox.Items.Count > 0 Then
				mSourceComputerListBox.SelectedIndex = 0
			End If
		End If
		' The form closes even when the tree is empty, leaving the list box untouched.
		Close()
	End Sub
	''' <summary>
	''' Appends each checked direct child as upper case "DOMAIN\COMPUTER"; a domain "Corp" with
	''' checked child "Srv01" adds "CORP\SRV01". Existing list entries are not checked for
	''' duplicates.
	''' </summary>
	Private Sub TransferCheckedComputersToScanSourceNamesListControl(ByRef pParentNode As TreeNode)
		Dim pIterator As TreeNode

		pIterator = pParentNode.FirstNode
		While pIterator IsNot Nothing
			If pIterator.Checked Then
                mSourceComputerListBox.Items.Add(UCase(pParentNode.Text & "\" & pIterator.Text))
			End If
			pIterator = pIterator.NextNode
		End While

	End Sub
	''' <summary>
	''' Counts only direct children, not deeper nodes, and returns 0 for Nothing or a node with no
	''' children.
	''' </summary>
	Private Function GetChildCheckedNodeCount(ByRef pParentNode As TreeNode) As Short

		Dim pChildNodeCount As Integer

		pChildNodeCount = 0
        If Not (pParentNode Is Nothing) Then

            Dim pIterator As TreeNode

            pIterator = pParentNode.FirstNode

            While pIterator IsNot Nothing
                If pIterator.Checked Then
                    pChildNodeCount = pChildNodeCount + 1
                End If
                pIterator = pIterator.NextNode
            End While
        End If

        GetChildCheckedNodeCount = pChildNodeCount
	End Function
	''' <summary>
	''' Checks the parent only when every direct child is checked: with 3 computers and 2 checked
	''' the domain is unchecked, and checking the third checks it.
	''' </summary>
	Private Sub SelectParentNode(ByRef pChildnode As TreeNode)

		Dim pCheckedChildCount As Integer
		Dim AllChildCount As Integer
		Dim pParentNode As TreeNode

		pParentNode = pChildnode.Parent

		If pParentNode IsNot Nothing Then

			pCheckedChildCount = GetChildCheckedNodeCount(pParentNode)
			AllChildCount = pParentNode.GetNodeCount(False)

			If pCheckedChildCount = AllChildCount Then
				pParentNode.Checked = True
			Else
				pParentNode.Checked = False
			End If

		End If

	End Sub
	''' <summary>
	''' Sets every direct child's Checked to pCheck. The first child is read unconditionally, so
	''' callers pass only nodes that have at least one child.
	''' </summary>
	Private Sub SelectChildNodes(ByRef pParentNode As TreeNode, Optional ByVal pCheck As Boolean = True)
		If pParentNode IsNot Nothing Then
			Dim pChildnode As TreeNode
            Dim p_IsCheckedBeforeExpand As Boolean
			pChildnode = pParentNode.FirstNode
            ' The expression is True whether the first child is checked or not, so the loop below
            ' runs for every non-empty node.
            p_IsCheckedBeforeExpand = pChildnode.Checked Or (pChildnode.Checked = False)

            If p_IsCheckedBeforeExpand Then
                While pChildnode IsNot Nothing
                    If pCheck Then
                        pChildnode.Checked = True
                    Else
                        pChildnode.Checked = False
                    End If
                    pChildnode = pChildnode.NextNode
                End While
            End If
		End If
    End Sub
	''' <summary>
	''' Domains must be loaded before the hidden tree is matched against them, because
	''' ShowAlreadySelectedComputersOnOpen looks each hidden domain key up in tvwEnterprise.
	''' </summary>
	Private Sub frmBrowseComputers_Activated(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated

		If NewlyLoaded = False Then
			NewlyLoaded = True

            If (NTFSManagerCommon.ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory) Then
                LoadDomainsToTreeForAD(tvwEnterprise)
            Else
                LoadDomainsToTree(tvwEnterprise)
            End If

            TransferSelectedServers(mSourceComputerListBox, tvwHiddenSource)
            ShowAlreadySelectedComputersOnOpen()
		End If

	End Sub
	''' <summary>
	''' Resets the flags, builds the DomainDataManager from the properties the caller set, shows
	''' AddDomainsButton only in Active Directory mode and deletes stored server records.
	''' </summary>
	Private Sub frmBrowseComputers_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Load

		Dim pKey As String
		Dim NullValue As Object
		pKey = String.Empty
		NullValue = Nothing

		MousePressedOnCheckBox = False
		NewlyLoaded = False

		tvwHiddenSource.ImageList = img16by16

		UserFinderObject = New DomainDataManager
        UserFinderObject.AppPath = AppPath
        UserFinderObject.ErrorLogFileName = ErrorLogFileName
        UserFinderObject.ProfileObject = mProfileObject

        If (NTFSManagerCommon.ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory) Then
            Me.AddDomainsButton.Visible = True
        Else
            Me.AddDomainsButton.Visible = False
        End If

        If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
			' The table key depends on the back end: the MDB back end uses the plain table, the
			' other back end a table with the SCPRCOMP prefix.
			pKey = "[tblServers]"
		Else
			pKey = "[SCPRCOMPtblServers]"
		End If

        ' The source is the Hosts.lst path for the MDB back end, otherwise a name built from the
        ' local machine name; the same choice is made wherever computers are loaded in browser
        ' mode.
        UserFinderObject.DeleteRecords(pKey, CStr(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, NTFSManagerCommon.mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityManager-" & System.Environment.MachineName)), "")

	End Sub
	Private Sub frmBrowseComputers_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		' To Fix access violation problem while closing the form using control box.
		'Access violation when calling close function of App.exe is avoided.
		'Reference to sscp object is used by this form object.
		'So avoiding reference of the object is necessary before unloading this form.
		UserFinderObject = Nothing
	End Sub

	''' <summary>
	''' Selects the expanded node and, if its only pending child is the torch placeholder, loads
	''' that domain's computers using the current enumeration mode.
	''' </summary>
	Public Sub tvwEnterprise_AfterExpand(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterExpand

		Dim pNode As TreeNode
		pNode = eventArgs.Node
		tvwEnterprise.SelectedNode = pNode


		If (pNode.GetNodeCount(False) > 0) AndAlso (pNode.FirstNode.ImageKey = "torch") Then
            'Load the Computers
            System.Windows.Forms.Application.DoEvents()
            ' Window redraw is locked while nodes are added and released by passing 0 afterwards.
            NTFSManagerCommon.mGlob.LockWindowUpdate(Me.Handle.ToInt32)

            If (NTFSManagerCommon.ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.BrowserService) Then
                LoadComputersToTree(CStr(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, NTFSManagerCommon.mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityManager-" & System.Environment.MachineName)), pNode, UserFinderObject, tvwEnterprise, mErrorLogFileName, "SCPRCOMP")
            Else
                LoadComputersToTreeForAD(pNode, tvwEnterprise, mErrorLogFileName, "SCPRCOMP")
            End If
            NTFSManagerCommon.mGlob.LockWindowUpdate(0)
        End If

	End Sub
	''' <summary>
	''' Routes keyboard input on the tree into the same check logic as a mouse click on the selected
	''' node, unless the shared filter reports the key should be ignored.
	''' </summary>
	Private Sub frmBrowseComputers_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwEnterprise.KeyDown

		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000

        MousePressedOnCheckBox = False
        If tvwEnterprise.SelectedNode IsNot Nothing Then
            MousePressedOnCheckBox = NTFSManagerCommon.mGlob.IgnoreKeyboardInputForNodeSelection(KeyCode)
            If MousePressedOnCheckBox = False Then
                KeyCode = 0
                ' A synthetic click with MouseButtons.None; MousePressedOnCheckBox is False at
                ' this point, so the click handler applies the check propagation.
                tvwEnterprise_NodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
            End If
        End If

	End Sub
	''' <summary>
	''' For a leaf node the parent's check state is recomputed from its children; for a node with
	''' children its current check state is pushed down to every child.
	''' </summary>
	Private Sub tvwEnterprise_NodeMouseClick(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick
        Dim pParentNode As TreeNode = eventArgs.Node

        If MousePressedOnCheckBox Then
            MousePressedOnCheckBox = False
        Else
            If pParentNode.GetNodeCount(False) = 0 Then
                SelectParentNode(pParentNode)
            ElseIf pParentNode.Checked Then
                SelectChildNodes(pParentNode)
            Else
                SelectChildNodes(pParentNode, False)
            End If
        End If

	End Sub
	''' <summary>
	''' Looks up the hidden tree node with the same key as ObjectTree and replays a synthetic click
	''' on each matching node in tvwEnterprise, so their checks propagate as if clicked.
	''' </summary>
	Private Sub LoadNodeIfNotAdded(ByRef ObjectTree As TreeNode)

		Dim ChildIterator As TreeNode
		Dim ObjectTreeIterator As TreeNode
		Dim ParentHiddenTree As TreeNode

		ChildIterator = Nothing
		ObjectTreeIterator = Nothing
		ParentHiddenTree = Nothing

        GetTreeNode(ObjectTree.Name, tvwHiddenSource, ParentHiddenTree)

		If (Not ParentHiddenTree Is Nothing) AndAlso (ParentHiddenTree.GetNodeCount(False) > 0) Then

			ObjectTreeIterator = ParentHiddenTree.FirstNode

			While ObjectTreeIterator IsNot Nothing
                GetTreeNode(ObjectTreeIterator.Name, tvwEnterprise, ChildIterator)

				If Not ChildIterator Is Nothing Then
					tvwEnterprise_NodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(ChildIterator, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
				End If
				ObjectTreeIterator = ObjectTreeIterator.NextNode

			End While

		End If


	End Sub
	''' <summary>
	''' Rebuilds list entries as Enterprise &gt; domain &gt; computer under tvwComputers. Domain
	''' keys are lower case and match those in tvwEnterprise; computer keys are the lower-cased full
	''' entry.
	''' </summary>
	Private Sub TransferSelectedServers(ByRef mSourceComputerListBox As ListBox, ByRef tvwComputers As TreeView)
		On Error GoTo ErrOut
		Dim iCounter As Integer
		Dim ServerFullPath As String
		Dim slashPos As Short
		Dim Domain As String
		Dim Computer As String
		Dim iterator, LastTreeItem As TreeNode


		iterator = Nothing
		LastTreeItem = Nothing

		If mSourceComputerListBox.Items.Count > 0 Then
			iterator = tvwComputers.Nodes.Add("Enterprise")
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
			For iCounter = 0 To mSourceComputerListBox.Items.Count - 1
				ServerFullPath = VB6.GetItemString(mSourceComputerListBox, iCounter)
				' The split is at the first backslash: "CORP\SRV01" gives slashPos 5, Domain
				' "CORP" and Computer the last 10 - 5 = 5 characters, "SRV01".
				slashPos = CShort(VB.InStr(ServerFullPath, "\"))
				Domain = VB.Left(ServerFullPath, slashPos - 1)
				Computer = VB.Right(ServerFullPath, Len(ServerFullPath) - slashPos)
                ' The node found for the key is received in LastTreeItem, and a new domain node is
                ' added only when none is found, so several computers of one domain share a node.
                GetTreeNode(LCase(Domain), tvwComputers, LastTreeItem)
				If LastTreeItem Is Nothing Then
                    LastTreeItem = iterator.Nodes.Add(LCase(Domain), UCase(Domain))
				End If

				If Not LastTreeItem Is Nothing Then
                    ' Find searches the whole tree by key and the first match receives the
                    ' computer node, keyed "corp\srv01" with text "SRV01" in the example above.
                    tvwComputers.Nodes.Find(LastTreeItem.Name, True)(0).Nodes.Add(LCase(ServerFullPath), UCase(Computer))
				End If
			Next iCounter

		End If
Done:

		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		Exit Sub
' An entry without a backslash gives slashPos 0 and a negative length for Left, which raises an
' error; it is logged here and Resume Done skips the remaining entries while still restoring the
' cursor.
ErrOut:
		If Not NTFSManagerCommon.mGlob.ISEmpty(mErrorLogFileName) Then
			WriteToLogFile(mErrorLogFileName, Err.Number, Err.Description, ModuleName, "TransferSelectedServers", Nothing)
		End If
		Resume Done

	End Sub
	''' <summary>
	''' Clears the tree and rebuilds it from the profile's domain list: an "Enterprise" root, one
	''' node per domain keyed in lower case and shown in upper case, each holding a placeholder
	''' child.
	''' </summary>
	Private Sub LoadDomainsToTree(ByRef ObjectTree As TreeView)
		On Error GoTo ErrOut

		Dim pCounter As Integer
		Dim pItemCount As Integer
		Dim varDomainList As Object
		Dim varDomainCount As Object
		Dim DomainName As String
		Dim DomainNode As TreeNode
		Dim iterator As TreeNode

		varDomainList = Nothing
		varDomainCount = Nothing
		DomainNode = Nothing
		iterator = Nothing

		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        NTFSManagerCommon.mGlob.LockWindowUpdate(Me.Handle.ToInt32)
        ObjectTree.Nodes.Clear()
        ObjectTree.ImageList = Me.img16by16
        DomainNode = ObjectTree.Nodes.Add("", "Enterprise", "net", "net")

		' GetDomains returns the names in varDomainList and their count in varDomainCount; a count
		' of 3 reads indices 0 to 2.
		If mProfileObject.GetDomains(varDomainList, varDomainCount) Then

			If Not IsNothing(varDomainList) Then
				pItemCount = varDomainCount - 1
				For pCounter = 0 To pItemCount
					DomainName = varDomainList(pCounter)
                    iterator = DomainNode.Nodes.Add(LCase(DomainName), UCase(DomainName), "aunchecked", "aunchecked")
                    ' The "torch" image key is the marker AfterExpand and OK test to decide that a
                    ' domain's computers are still to be fetched.
                    iterator.Nodes.Add("", "Searching for Computers...", "torch", "torch")
				Next pCounter
				ObjectTree.Nodes(0).Expand()
                ObjectTree.Nodes(0).ForeColor = System.Drawing.SystemColors.Highlight
			End If

		End If
Done:
        ' Cleanup continues past any error so the redraw lock and wait cursor are always released.
        On Error Resume Next
        NTFSManagerCommon.mGlob.LockWindowUpdate(0)
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

		If Not IsNothing(varDomainList) Then
			varDomainList = Nothing
		End If

		Exit Sub
ErrOut:
		If Not NTFSManagerCommon.mGlob.ISEmpty(mErrorLogFileName) Then
			WriteToLogFile(mErrorLogFileName, Err.Number, Err.Description, ModuleName, "LoadDomainsToTree", Nothing)
		End If
		Resume Done
	End Sub
	''' <summary>
	''' For each domain in the hidden tree, finds the domain of the same key in tvwEnterprise and
	''' loads its computers at once, so earlier picks can be shown without the user expanding
	''' anything.
	''' </summary>
	Private Sub ShowAlreadySelectedComputersOnOpen()

        Dim pChildIterator As TreeNode = Nothing
        Dim pObjectTree As TreeNode = Nothing

        If tvwHiddenSource.Nodes.Count > 0 Then
            pChildIterator = tvwHiddenSource.Nodes.Item(0).FirstNode
            While pChildIterator IsNot Nothing
                GetTreeNode(pChildIterator.Name, tvwEnterprise, pObjectTree)
                If pObjectTree IsNot Nothing Then
                    If (NTFSManagerCommon.ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.BrowserService) Then
                        LoadComputersToTree(CStr(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, NTFSManagerCommon.mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityManager-" & System.Environment.MachineName)), pObjectTree, UserFinderObject, tvwEnterprise, mErrorLogFileName, "SCPRCOMP")
                    Else
                        LoadComputersToTreeForAD(pObjectTree, tvwEnterprise, mErrorLogFileName, "SCPRCOMP")
                    End If
                End If
                pChildIterator = pChildIterator.NextNode
            End While
        End If

	End Sub

    ''' <summary>
    ''' Only in Active Directory mode: fetches binding options and then rebuilds the domain tree,
    ''' which clears every node and check already in tvwEnterprise. Failures are caught and logged
    ''' rather than raised.
    ''' </summary>
    Private Sub AddDomainsButton_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles AddDomainsButton.Click
        Dim mErrorMessage As System.Exception
        Try
            If (NTFSManagerCommon.ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory) Then
                Dim pUserName As String
                Dim pIsAlternateCredentials As Boolean
                pUserName = ""
                pIsAlternateCredentials = False
                NTFSManagerCommon.ADConnectionManager.GetBindingOptions(pUserName, pIsAlternateCredentials, Nothing)
                LoadDomainsToTreeForAD(tvwEnterprise)
            End If
        Catch mErrorMessage
            If (NTFSManagerCommon.mGlob.ISEmpty(mErrorLogFileName) = False) Then
                WriteToLogFile(mErrorLogFileName, Err.Number, Err.Description, ModuleName, "cmdNewDirectoryContext_Click", Nothing)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Same tree shape as LoadDomainsToTree, but the domain names come from ADConnectionManager;
    ''' when that call returns False only the empty "Enterprise" root is left.
    ''' </summary>
    Private Sub LoadDomainsToTreeForAD(ByRef ObjectTree As TreeView)
        On Error GoTo ErrorOcurred

        Dim pDomainList As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String)
        Dim DomainName As String
        Dim DomainNode As TreeNode
        Dim mIterator As TreeNode
        Dim sVar As Object

        sVar = Nothing
        DomainNode = Nothing
        mIterator = Nothing

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        NTFSManagerCommon.mGlob.LockWindowUpdate(Me.Handle.ToInt32)
        ObjectTree.Nodes.Clear()
        ObjectTree.ImageList = Me.img16by16
        DomainNode = ObjectTree.Nodes.Add("", "Enterprise", "net", "net")

        If (NTFSManagerCommon.ADConnectionManager.GetDomainsADForScanProfile(pDomainList, True)) Then
            For Each DomainName In pDomainList
                mIterator = DomainNode.Nodes.Add(LCase(DomainName), UCase(DomainName), "aunchecked", "aunchecked")
                mIterator.Nodes.Add("", "Searching for Computers...", "torch", "torch")
            Next
            ObjectTree.Nodes(0).Expand()
            ObjectTree.Nodes(0).ForeColor = System.Drawing.SystemColors.Highlight
        End If
Done:
        ' As in LoadDomainsToTree, errors during cleanup are ignored so the redraw lock and cursor
        ' are always restored.
        On Error Resume Next
        NTFSManagerCommon.mGlob.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
ErrorOcurred:
        If (NTFSManagerCommon.mGlob.ISEmpty(mErrorLogFileName) = False) Then
            WriteToLogFile(mErrorLogFileName, Err.Number, Err.Description, ModuleName, "LoadDomainsToTreeForAD", Nothing)
        End If
        Resume Done
    End Sub
End Class
End Namespace
