' Wizard page where the user picks either single domain computers in a checkable tree or a saved
' scan profile, and the choice is written into the shared UserProfileInfo. Activate fills the tree
' with domain nodes that carry a "torch" placeholder child, LoadContents prepares the
' DomainDataManager and the profile list, and expanding a domain swaps the placeholder for
' computers read from the database. The click, key and expand handlers keep parent and child check
' states and several counters in step through SetChildNodes and SetParentNode. Validate,
' Deactivate and the option handlers call Save, which gathers checked "server" nodes into a
' dictionary keyed domain\host.
Option Strict Off
Option Explicit On
Imports Pelvera.Windows.Application.UI
Imports NTFSManagerCommon
Imports NTFSManagerAnalyser
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports ShareSelection


Namespace NTFSManagerDomainScanner
Public Class ServerSelection
    Inherits FormView
    Implements IWizardViewTransition
    ''' <summary>
    ''' Passed as the view name to WriteToLogFile and WriteToLog in this class, except
    ''' GetComputersInDomainEx, which logs under its own literal name.
    ''' </summary>
    Const ViewName As String = "ServerSelectionView"

    ''' <summary>
    ''' False until the first Activate; that call builds the domain tree and runs LoadContents once,
    ''' so later activations keep the user's checks. CheckProfile does nothing while it is False.
    ''' </summary>
    Private isActivated As Boolean

    ''' <summary>
    ''' Backs ProfileName; nothing else in this class reads or writes it.
    ''' </summary>
    Private mProfileName As String

    ''' <summary>
    ''' One-shot flag read by tvwEnterprise_NodeMouseClick: when it is True the handler clears it
    ''' and returns without touching any check state. KeyDown sets it from
    ''' IgnoreKeyboardInputForNodeSelection, while AfterExpand, LoadContents and Scrvo clear it
    ''' before they call the handler themselves, so their calls are not swallowed.
    ''' </summary>
    Private mSelectTreeNode As Boolean
    Private mlistBox As System.Windows.Forms.ListBox
    ''' <summary>
    ''' Created in LoadContents and used by GetComputersInDomainEx and AddComputersToDomains, so
    ''' computer loading from the host cache has to run after LoadContents.
    ''' </summary>
    Private mComputerView As DomainDataManager

    ''' <summary>
    ''' Running counters kept by the click handler: mCheckedNodesCount follows nodes with children
    ''' and parents whose state flips, mAddChildnodesCount follows changed leaf and descendant
    ''' nodes, and mNewCheckedNodesCount sums both. The handler clamps each at zero after every
    ''' update; as Short values they hold at most 32767.
    ''' </summary>
    Private mNewCheckedNodesCount As Short
    Private mCheckedNodesCount As Short
    ''' <summary>
    ''' Take the two counters' values just before clamping; this class only writes them.
    ''' </summary>
    Private mOldChildCount As Short
    Private mAddChildnodesCount As Short
    Private mOldAddChildnodesCount As Short

    Private mUserProfileObject As UserProfileInfo
    ''' <summary>
    ''' Set True at the start of each tree fill method and back to False at its end; this class only
    ''' writes it.
    ''' </summary>
    Private mTreeViewVisited As Boolean

#Region "Supported Window Operations"

    ''' <summary>
    ''' The wizard may move forward or cancel from this page, but it does not go back or finish
    ''' here.
    ''' </summary>
    Public ReadOnly Property SupportsBack() As Boolean Implements IWizardViewTransition.SupportsBack
        Get
            SupportsBack = False
        End Get
    End Property

    Public ReadOnly Property SupportsCancel() As Boolean Implements IWizardViewTransition.SupportsCancel
        Get
            SupportsCancel = True
        End Get
    End Property

    Public ReadOnly Property SupportsFinish() As Boolean Implements IWizardViewTransition.SupportsFinish
        Get
            SupportsFinish = False
        End Get
    End Property


    Public ReadOnly Property SupportsNext() As Boolean Implements IWizardViewTransition.SupportsNext
        Get
            SupportsNext = True
        End Get
    End Property

    ''' <summary>
    ''' An empty Get returns the Boolean default, so going back is reported as needing no
    ''' validation.
    ''' </summary>
    Public ReadOnly Property ValidateOnBack() As Boolean Implements IWizardViewTransition.ValidateOnBack
        Get
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The profile object is stored before InitializeComponent, so it is already set for any
    ''' handler that runs while the controls are being set up.
    ''' </summary>
    Public Sub New(ByVal viewName As String, ByVal objUserInfo As UserProfileInfo)
        MyBase.New(viewName)
        UserProfInfoObject = objUserInfo
        InitializeComponent()
    End Sub

#Region "Tree View  Expansion"
    ''' <summary>
    ''' Same object as mUserProfileObject; methods in this class use either name.
    ''' </summary>
    Public Property UserProfInfoObject() As UserProfileInfo
        Get
            Return mUserProfileObject
        End Get
        Set(ByVal Value As UserProfileInfo)
            mUserProfileObject = Value
        End Set
    End Property

    ''' <summary>
    ''' Clears the tree and adds one top-level node per domain returned by GetDomains, each with a
    ''' "torch" placeholder child so the node shows an expand sign and AfterExpand can tell it has
    ''' not been loaded yet. Any error is logged under "LoadDomainsToTree" and control resumes at
    ''' CleanUp, so redraw and the cursor are restored on both paths.
    ''' </summary>
    Private Sub SearchAllDomainsAndAddToTreeEX(ByRef tvwControl As System.Windows.Forms.TreeView)
        On Error GoTo ErrorHandler
        Dim intCurrIndex As Integer
        Dim intDomainsFound As Integer
        Dim tmpNode As System.Windows.Forms.TreeNode
        Dim strDomainName As String
        Dim vdomainlist As Object
        Dim vDomainCount As Object

        vdomainlist = Nothing
        vDomainCount = Nothing
        tmpNode = Nothing

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' Stops redraw of the form while nodes are added; the matching LockWindowUpdate(0) sits at
        ' CleanUp, which the normal path and the error path both reach.
        LockWindowUpdate(Me.Handle.ToInt32())
        tvwControl.Nodes.Clear()

        If mUserProfileObject.mobjUserProfile.GetDomains(vdomainlist, vDomainCount) = True Then

            If IsNothing(vdomainlist) = False Then
                ' GetDomains reports a count, so the loop runs from 0 to count minus 1; a count of
                ' 3 visits indices 0, 1 and 2, and a count of 0 gives an upper bound of -1 and
                ' adds nothing.
                intDomainsFound = vDomainCount - 1

                For intCurrIndex = 0 To intDomainsFound
                    strDomainName = vdomainlist(intCurrIndex)

                    ' The key is the lower-case name and the text the upper-case name, so "Corp"
                    ' becomes a node keyed "corp" showing "CORP".
                    tmpNode = tvwControl.Nodes.Add(LCase(strDomainName), UCase(strDomainName), "unchecked", "unchecked")

                    tmpNode.Nodes.Add("", "Searching for Computers...", "torch", "torch")
                Next

            End If
        End If
CleanUp:
' From here on errors are ignored, so a failure while unlocking cannot jump back into ErrorHandler
' and loop.
On Error Resume Next

        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        If IsNothing(vdomainlist) = False Then
            vdomainlist = Nothing
        End If
        Exit Sub

ErrorHandler:
        ' Logging only happens when the profile names an error log file.
        If ISEmpty(mUserProfileObject.ErrorLogFileName) = False Then
            Call WriteToLogFile(mUserProfileObject.ErrorLogFileName, Err.Number, Err.Description, ViewName, "LoadDomainsToTree")
        End If
        Resume CleanUp
    End Sub
    ''' <summary>
    ''' Walks the children of the first root of HiddenSourceTree and, for each, looks up the
    ''' EnterpriseTree node with the same Name through GetTreeNode. When one is found, its computers
    ''' are loaded from the browser-service host cache or from Active Directory, according to the
    ''' enumeration mode, and AddSubDomainsToDomains then replays the click handler on the loaded
    ''' nodes.
    ''' </summary>
    Private Sub AddComputersToDomains()
        Dim tmpNode As System.Windows.Forms.TreeNode
        Dim tmpNode1 As System.Windows.Forms.TreeNode
        Dim nodDomain As System.Windows.Forms.TreeNode
        tmpNode = Nothing
        tmpNode1 = Nothing
        nodDomain = Nothing
        If HiddenSourceTree.Nodes.Count > 0 Then
            tmpNode = HiddenSourceTree.Nodes(0).FirstNode
            Do Until tmpNode Is Nothing
                GetTreeNode(tmpNode.Name, EnterpriseTree, nodDomain)

                If nodDomain IsNot Nothing Then
                    'Load the computer list according to the enumeration type.
                    If ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.BrowserService Then
                        ' With the MDB back end the source is the Hosts.lst path from CurrentPath,
                        ' otherwise the database name built from the local computer name; IIf
                        ' evaluates both, so CurrentPath runs in either mode.
                        LoadComputersToTree(IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityManager-" + My.Computer.Name), nodDomain, mComputerView, EnterpriseTree, UserProfInfoObject.ErrorLogFileName, "SCPRUSER")
                    Else
                        LoadComputersToTreeForAD(nodDomain, EnterpriseTree, UserProfInfoObject.ErrorLogFileName, "SCPRUSER")
                    End If
                    AddSubDomainsToDomains(nodDomain)
                End If
                tmpNode = tmpNode.NextNode
            Loop
        End If
    End Sub

    ''' <summary>
    ''' For every child under the HiddenSourceTree node that shares this node's Name, finds the
    ''' EnterpriseTree node with the child's Name and runs the click handler on it, so whatever
    ''' Checked value that node already has is pushed to its children and parents and counted.
    ''' </summary>
    Private Sub AddSubDomainsToDomains(ByRef node As System.Windows.Forms.TreeNode)
        Dim tmpNode As System.Windows.Forms.TreeNode
        Dim tmpNode1 As System.Windows.Forms.TreeNode
        Dim nodSourceChild As System.Windows.Forms.TreeNode
        Dim nodDomain As System.Windows.Forms.TreeNode
        Dim nodComputer As System.Windows.Forms.TreeNode
        tmpNode = Nothing
        nodDomain = Nothing
        nodComputer = Nothing
        Dim strNodeName As String
        strNodeName = node.Name

        GetTreeNode(strNodeName, HiddenSourceTree, nodDomain)
        If Not nodDomain Is Nothing Then
            If nodDomain.GetNodeCount(False) > 0 Then
                nodSourceChild = nodDomain.FirstNode
                Do Until nodSourceChild Is Nothing
                    strNodeName = nodSourceChild.Name
                    GetTreeNode(strNodeName, EnterpriseTree, nodComputer)
                    If Not nodComputer Is Nothing Then
                        ' The handler reads only eventArgs.Node, so the button, click count and
                        ' position given here have no effect.
                        tvwEnterprise_NodeMouseClick(EnterpriseTree, New System.Windows.Forms.TreeNodeMouseClickEventArgs(nodComputer, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                    End If
                    nodSourceChild = nodSourceChild.NextNode
                Loop

            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads a domain's computers the first time it is expanded. The first load is recognised by
    ''' the "torch" placeholder as the first child; after loading, that child is a computer, a group
    ''' or an error node, so later expansions skip the load. The "net" root is never loaded this
    ''' way.
    ''' </summary>
    Public Sub tvwEnterprise_AfterExpand(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles EnterpriseTree.AfterExpand
        Dim isAllDomainsphase As Boolean = True
        Dim nodToEX As System.Windows.Forms.TreeNode
        nodToEX = eventArgs.Node
        If nodToEX.ImageKey = "net" Then
            Exit Sub
        End If

        ' AfterExpand only fires for a node that has children, so FirstNode is present here.
        If nodToEX.FirstNode.ImageKey = "torch" Then
            Me.Text = "Searching servers in '" & nodToEX.Text & "' domain..."

            ' The local is set True above, so computers are always added with the "unchecked"
            ' image and without the green selected-image override.
            If isAllDomainsphase = True Then
                FillTreeWithComputersEX(EnterpriseTree, nodToEX, False, "unchecked")
            Else
                FillTreeWithComputersEX(EnterpriseTree, nodToEX, True, "greencomputer")
            End If

            ' Lets queued window messages run before the title is cleared, so the form repaints
            ' after the load.
            System.Windows.Forms.Application.DoEvents()
            Me.Text = ""

            'if the expanded node is checked, the new child nodes have to be selected too, so toggle the node
            'and call the click handler manually
            If nodToEX.Checked = True AndAlso (nodToEX.Checked = True Or nodToEX.Checked = False) Then
                mSelectTreeNode = False
                nodToEX.Checked = IIf(nodToEX.Checked = True, False, True)
                tvwEnterprise_NodeMouseClick(EnterpriseTree, New System.Windows.Forms.TreeNodeMouseClickEventArgs(nodToEX, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
            End If
        End If
    End Sub
    Public Sub ManualExpand(ByVal Node As System.Windows.Forms.TreeNode)
        LockWindowUpdate(Me.Handle.ToInt32())

        LockWindowUpdate(0)

    End Sub

    ''' <summary>
    ''' When IgnoreKeyboardInputForNodeSelection returns False, the selected node is handled as if
    ''' it were clicked; when it returns True, mSelectTreeNode stays True and the next
    ''' NodeMouseClick call is swallowed once.
    ''' </summary>
    Private Sub tvwEnterprise_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles EnterpriseTree.KeyDown
        'Purpose: To not allow certain keys to node selection (i.e.,Home, End, Insert, PgUp, PgDn, Ctrl+0, Right, Left keys)
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        mSelectTreeNode = False
        If EnterpriseTree.SelectedNode IsNot Nothing Then
            mSelectTreeNode = IgnoreKeyboardInputForNodeSelection(KeyCode)
            If mSelectTreeNode = False Then
                KeyCode = 0
                tvwEnterprise_NodeMouseClick(EnterpriseTree, New System.Windows.Forms.TreeNodeMouseClickEventArgs(EnterpriseTree.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps check states and counters in step after a node's Checked value changes. A leaf with a
    ''' parent moves mAddChildnodesCount by one and recomputes its ancestors; other nodes move
    ''' mCheckedNodesCount by one and force their descendants to match. Example: checking domain DOM
    ''' whose "DC" group holds one computer and whose "WKC" group holds two gives SetChildNodes a
    ''' count of 5 (two groups, three computers), so mAddChildnodesCount rises by 5 and
    ''' mNewCheckedNodesCount by 1 + 5 = 6.
    ''' </summary>
    Private Sub tvwEnterprise_NodeMouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles EnterpriseTree.NodeMouseClick
        ' Get the selected node
        Dim SelectedNode As System.Windows.Forms.TreeNode
        Dim NodeCount As Short

        If mSelectTreeNode = True Then 'this is set in keyDown
            mSelectTreeNode = False

            Exit Sub
        Else
            SelectedNode = eventArgs.Node

            ' A leaf is a node with no children; a top-level node without children takes the
            ' second branch instead.
            If SelectedNode.GetNodeCount(False) = 0 And Not (SelectedNode.Parent Is Nothing) Then
                ' The parent's state is captured before SetParentNode, so a flip caused by this
                ' leaf can be seen and counted; checking the last unchecked computer of a group
                ' flips the group to checked and adds 1.
                Dim tmpSelParentCheck As System.Windows.Forms.CheckState = SelectedNode.Parent.Checked
                mAddChildnodesCount = mAddChildnodesCount + IIf(SelectedNode.Checked = True, 1, -1)
                SetParentNode(SelectedNode)
                If tmpSelParentCheck <> SelectedNode.Parent.Checked Then
                    NodeCount = IIf(SelectedNode.Parent.Checked = True, 1, -1)
                    mCheckedNodesCount = mCheckedNodesCount + NodeCount
                End If
            Else
                mCheckedNodesCount = mCheckedNodesCount + IIf(SelectedNode.Checked = True, 1, -1)
                ' The sign is +1 when checking and -1 when unchecking, so unchecking a domain with
                ' 5 checked descendants subtracts 5.
                Dim tmpCheckValue As Object = IIf(SelectedNode.Checked = True, 1, -1)
                NodeCount = tmpCheckValue * SetChildNodes(SelectedNode, SelectedNode.Checked)
                mAddChildnodesCount = mAddChildnodesCount + NodeCount
            End If

            'Store safe copy of these counts in temp variable so we can calm them down by checking negative and reseting
            mOldChildCount = mCheckedNodesCount
            mOldAddChildnodesCount = mAddChildnodesCount
            If mCheckedNodesCount < 0 Then mCheckedNodesCount = 0 : mNewCheckedNodesCount = 0
            If mAddChildnodesCount < 0 Then mAddChildnodesCount = 0 : mNewCheckedNodesCount = 0

            ' NodeCount is 0 for a leaf whose parent did not flip, ±1 when it did, and the signed
            ' descendant count otherwise; e.g. checking a leaf that completes its group adds 1 + 1
            ' = 2.
            mNewCheckedNodesCount = mNewCheckedNodesCount + IIf(SelectedNode.Checked = True, 1, -1) + NodeCount

            If mNewCheckedNodesCount < 0 Then mNewCheckedNodesCount = 0


        End If

    End Sub

    ''' <summary>
    ''' Selects the node and updates only mNewCheckedNodesCount. A node whose image is neither
    ''' "unchecked" nor "checked" sets the count to 1 when its image is "greencomputer" and lowers
    ''' it by one otherwise, then returns. Other nodes get the same parent and child propagation as
    ''' a click, and the count moves by one for a leaf or by the number of changed descendants.
    ''' </summary>
    Private Sub tvwEnterprise_NodeMouseDoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs)
        'Purpose: To expand the node 2 level at onetime
        Dim Node As System.Windows.Forms.TreeNode
        Node = eventArgs.Node

        'to calm down system while event is occures when there is no record in collection
        On Error Resume Next
        ' The same one-shot flag as in the click handler; when it is set, nothing is changed here.
        If mSelectTreeNode Then Exit Sub ' alreay handled by tvwEnterprise_NodeMouseClick
        EnterpriseTree.SelectedNode = Node
        If Node.ImageKey <> "unchecked" And Node.ImageKey <> "checked" Then
            If Node.ImageKey = "greencomputer" Then
                mNewCheckedNodesCount = 1
            Else
                mNewCheckedNodesCount = mNewCheckedNodesCount - 1

            End If
            Exit Sub ' not handled by  tvwEnterprise_NodeMouseClick
        End If


        If Node.GetNodeCount(False) = 0 Then
            Call SetParentNode(Node) '' To set its parent node
            If Node.Checked = True Then
                mNewCheckedNodesCount = mNewCheckedNodesCount + 1
            Else
                mNewCheckedNodesCount = mNewCheckedNodesCount - 1
            End If
        Else
            ' Children are forced first and parents recomputed afterwards, so an ancestor sees the
            ' updated state of this whole branch.
            Dim mNodeCount As Short = SetChildNodes(Node, Node.Checked)
            If Node.Parent IsNot Nothing Then
                Call SetParentNode(Node) '' To set its parent node
            End If
            If Node.Checked = True Then
                mNewCheckedNodesCount = mNewCheckedNodesCount + mNodeCount
            Else
                mNewCheckedNodesCount = mNewCheckedNodesCount - mNodeCount
            End If
        End If
    End Sub

    ''' <summary>
    ''' Forces Checked to blnCheck on the nodes up to three levels below ANode and returns how many
    ''' of them actually changed; deeper levels are left as they are. Each visited node is compared
    ''' before it is set, so already matching nodes add nothing: re-checking a fully checked domain
    ''' returns 0. A leaf grandchild is compared twice, but the second test finds it already set, so
    ''' it is counted once.
    ''' </summary>
    Public Function SetChildNodes(ByRef ANode As System.Windows.Forms.TreeNode, ByRef blnCheck As Boolean) As Short
        Dim mvarChildCount As Short
        Dim Node As System.Windows.Forms.TreeNode
        Dim NewNode As System.Windows.Forms.TreeNode
        Dim ChildNode As System.Windows.Forms.TreeNode
        Node = ANode.FirstNode
        Do While Not Node Is Nothing
            If Node.GetNodeCount(False) > 0 Then
                If Node.Checked = True Or Node.Checked = False Then
                    If Node.Checked <> IIf(blnCheck = True, True, False) Then mvarChildCount = mvarChildCount + 1 ' this node needs to be counted to add
                    Node.Checked = IIf(blnCheck = True, True, False)
                End If

                ' Second level under ANode: each child of Node is set and, when it has children,
                ' the third level below it is set as well.
                NewNode = Node.FirstNode
                Do While Not NewNode Is Nothing ' traverse sublevels second onwards
                    If NewNode.Checked = True Or NewNode.Checked = False Then 'to check greencomputer
                        If NewNode.Checked <> IIf(blnCheck = True, True, False) Then mvarChildCount = mvarChildCount + 1
                        NewNode.Checked = IIf(blnCheck = True, True, False)
                    End If
                    If NewNode.GetNodeCount(False) > 0 Then
                        ChildNode = NewNode.FirstNode
                        Do While Not ChildNode Is Nothing ' traverse the third level
                            If ChildNode.Checked = True Or ChildNode.Checked = False Then
                                If ChildNode.Checked <> IIf(blnCheck = True, True, False) Then mvarChildCount = mvarChildCount + 1
                                ChildNode.Checked = IIf(blnCheck = True, True, False)
                            End If
                            ChildNode = ChildNode.NextNode
                        Loop
                    Else
                        If NewNode.Checked = True Or NewNode.Checked = False Then
                            If NewNode.Checked <> IIf(blnCheck = True, True, False) Then mvarChildCount = mvarChildCount + 1
                            NewNode.Checked = IIf(blnCheck = True, True, False)
                        End If
                    End If
                    NewNode = NewNode.NextNode
                Loop
            Else
                If Node.Checked = True Or Node.Checked = False Then
                    If Node.Checked <> IIf(blnCheck = True, True, False) Then mvarChildCount = mvarChildCount + 1 ' this node needs to be counted to add
                    Node.Checked = IIf(blnCheck = True, True, False)
                End If
            End If
            Node = Node.NextNode
        Loop
        SetChildNodes = mvarChildCount

    End Function

    ''' <summary>
    ''' Walks from ANode's parent up to the top, setting each ancestor Checked only when all its
    ''' direct children are checked. Going bottom-up means each level sees the state just written
    ''' below it. Example: a "Workstation(s)" group with three computers, two checked, becomes
    ''' unchecked, and so does its domain.
    ''' </summary>
    Public Sub SetParentNode(ByRef ANode As System.Windows.Forms.TreeNode)
        'set the parent node
        Dim tmpANode As System.Windows.Forms.TreeNode
        If ANode.Parent Is Nothing Then Exit Sub ' parent is null then return
        If ANode.Checked = True And ANode.Checked = False Then Exit Sub

        tmpANode = ANode.Parent
        Do While Not tmpANode Is Nothing ' start seting the parents
            If tmpANode.GetNodeCount(False) = GetChildSelCount(tmpANode) Then
                tmpANode.Checked = True
            Else
                tmpANode.Checked = False
            End If
            tmpANode = tmpANode.Parent
        Loop
    End Sub
    ''' <summary>
    ''' Counts the direct children whose Checked is True. The loop reads FirstNode before any test,
    ''' so ANode needs at least one child; SetParentNode only passes ancestors of an existing node,
    ''' which always have one.
    ''' </summary>
    Public Function GetChildSelCount(ByRef ANode As System.Windows.Forms.TreeNode) As Short
        Dim Node As System.Windows.Forms.TreeNode
        Dim Count As Short
        Node = ANode.FirstNode
        Do
            If Node.Checked = True Then
                Count = Count + 1
            End If
            Node = Node.NextNode
        Loop While Not Node Is Nothing
        GetChildSelCount = Count

    End Function

    ''' <summary>
    ''' Works on images, not on Checked: the direct children of ANode get the "checked" or
    ''' "unchecked" image. It only acts when the first child already shows one of those two images,
    ''' so computer, group or error nodes keep their pictures. ANode must have at least one child.
    ''' </summary>
    Private Sub SetChildNodesImage(ByRef ANode As System.Windows.Forms.TreeNode, ByVal blnCheck As Boolean)
        'Marks the images of all the child nodes as checked or unchecked
        Dim tvwNode As System.Windows.Forms.TreeNode
        If Not ANode Is Nothing Then
            tvwNode = ANode.FirstNode
            If tvwNode.ImageKey = "checked" Or tvwNode.ImageKey = "unchecked" Then
                Do While Not tvwNode Is Nothing
                    If blnCheck = True Then
                        tvwNode.ImageKey = "checked"
                        tvwNode.SelectedImageKey = "checked"
                    Else
                        tvwNode.ImageKey = "unchecked"
                        tvwNode.SelectedImageKey = "unchecked"
                    End If
                    tvwNode = tvwNode.NextNode
                Loop
            End If
        End If
    End Sub

#End Region

#Region "SelectServersNode"
    Public Property ProfileName() As String
        Get
            ProfileName = mProfileName
        End Get
        Set(ByVal Value As String)
            mProfileName = Value
        End Set
    End Property


    ''' <summary>
    ''' Image-based counterpart of SetParentNode for one level: the parent of ANode shows "checked"
    ''' only when every direct child shows "checked", as counted by GetMembershipChckCount; a
    ''' top-level node is left unchanged.
    ''' </summary>
    Private Sub CheckSelectedchilds(ByRef ANode As System.Windows.Forms.TreeNode)
        'TO check total number of chilfs are selected, in order to allow root node to be checked
        Dim Totalchildcount As Integer

        Dim Selectedchildcount As Integer
        Dim tvwRoot As System.Windows.Forms.TreeNode
        tvwRoot = ANode.Parent
        If Not tvwRoot Is Nothing Then
            Selectedchildcount = GetMembershipChckCount(tvwRoot)

            Totalchildcount = tvwRoot.GetNodeCount(False)

            If Selectedchildcount = Totalchildcount Then
                tvwRoot.ImageKey = "checked"   ' Mark the root node checked state
                tvwRoot.SelectedImageKey = "checked"
            Else
                tvwRoot.ImageKey = "unchecked"   ' Mark the root node unchecked state
                tvwRoot.SelectedImageKey = "unchecked"
            End If

        End If


    End Sub

    ''' <summary>
    ''' Counts the direct children whose ImageKey is "checked"; their Checked values are not looked
    ''' at, and a node with no children gives 0.
    ''' </summary>
    Private Function GetMembershipChckCount(ByRef ANode As System.Windows.Forms.TreeNode) As Short
        ''To get the Number of Checked Childs under a specific RootNode
        Dim TW_SelectionChildCount As Integer
        TW_SelectionChildCount = 0

        If Not ANode Is Nothing Then
            Dim tvwNode As System.Windows.Forms.TreeNode
            tvwNode = ANode.FirstNode

            Do While Not tvwNode Is Nothing
                If tvwNode.ImageKey = "checked" Then
                    TW_SelectionChildCount = TW_SelectionChildCount + 1
                End If

                tvwNode = tvwNode.NextNode
            Loop
        End If

        GetMembershipChckCount = TW_SelectionChildCount
    End Function

    ''' <summary>
    ''' The first activation clears the tree and adds the domains at top level with the "unchecked"
    ''' image; FillTreeWithDomainsEX only clears when forced, which is why the clear is done here.
    ''' Domains get the "torch" placeholder, so their computers load on expansion. CheckProfile then
    ''' runs on every activation.
    ''' </summary>
    Public Overrides Sub Activate()
        If isActivated = False Then
            isActivated = True
            EnterpriseTree.Nodes.Clear()
            FillTreeWithDomainsEX(EnterpriseTree, False, False, "unchecked")
            LoadContents()
        End If
        MyBase.Activate()
        CheckProfile()
    End Sub


    ''' <summary>
    ''' Re-selects the stored scan profile name in the combo when this page is active, OperationMode
    ''' is 1, the profile option is chosen and the combo has items; FindStringExact returns -1 for a
    ''' missing name, which brings up a message box and a log entry.
    ''' </summary>
    Public Sub CheckProfile()
        If isActivated = True AndAlso UserProfInfoObject.OperationMode = 1 AndAlso UserProfInfoObject.ScanProfileMode = UserProfileInfo.ProfileType.ScanProfile AndAlso ProfileRadio.Checked = True AndAlso cboScanprofiles.Items.Count > 0 Then
            Dim i As Integer = cboScanprofiles.FindStringExact(UserProfInfoObject.SelectedScanProfileName.ToString)
            If i >= 0 Then
                cboScanprofiles.SelectedIndex = i
            Else
                MessageBox.Show("The Profile" & Space(1) & "'" & UserProfInfoObject.SelectedScanProfileName & "' was not found.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, "The Profile" & Space(1) & "'" & UserProfInfoObject.SelectedScanProfileName & "' was not found.", ViewName, "Load")
            End If
        End If

    End Sub

#End Region

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1303:DoNotPassLiteralsAsLocalizedParameters")> _
    Public Sub LoadContents()
        Dim objValues As Object
        objValues = Nothing
        Dim Loaddefaultrecords As Boolean
        Dim IsConnectionopen As Boolean
        Dim strComputerListTableName As String
        Dim i As Integer

        mSelectTreeNode = False
        Loaddefaultrecords = False
        strComputerListTableName = String.Empty
        mComputerView = New DomainDataManager
        mComputerView.AppPath = UserProfInfoObject.AppPath
        mComputerView.ErrorLogFileName = UserProfInfoObject.ErrorLogFileName
        mComputerView.UserProfileObject = UserProfInfoObject.mobjUserProfile

        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            ' Dir returns the file name when Hosts.lst exists, including read-only, hidden or
            ' system files, so the flag is True only when the file is missing and the delete below
            ' is skipped.
            Loaddefaultrecords = (Len(Dir(mGlob.CurrentPath("Hosts.lst", True), vbReadOnly Or vbHidden Or vbSystem)) = 0)


            strComputerListTableName = "[tblServers]"
        Else
            ' Whatever CheckSQLExistence returns plays the same role here: True skips the delete
            ' of the SQL table.
            Loaddefaultrecords = ShareSelection.ScanUtilities.CheckSQLExistence("NTFSSecurityManager-" + My.Computer.Name, UserProfInfoObject.ErrorLogFileName)


            strComputerListTableName = "[SCPRCOMPtblServers]"
        End If

        ' A False flag clears the computer list table for this back end, so computers are fetched
        ' again when domains are expanded.
        If Loaddefaultrecords = False Then
            mComputerView.DeleteRecords(strComputerListTableName, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityManager-" + My.Computer.Name), "")
        End If


        'Load scan profiles
        LoadSavedProfiles(cboScanprofiles, UserProfInfoObject.ErrorLogFileName, UserProfInfoObject.AppPath)

        ' With OperationMode 1 the saved choice is restored: a server list is re-checked in the
        ' tree by SelectServers, and a named scan profile selects the profile option and its combo
        ' item. A missing profile is logged and shown as a balloon next to the combo, not as a
        ' message box as in CheckProfile.
        If UserProfInfoObject.OperationMode = 1 Then
            If UserProfInfoObject.ScanProfileMode = UserProfileInfo.ProfileType.Server Then
                SelectServers()
            ElseIf UserProfInfoObject.ScanProfileMode = UserProfileInfo.ProfileType.ScanProfile AndAlso String.IsNullOrEmpty(UserProfInfoObject.SelectedScanProfileName) = False Then
                ProfileRadio.Checked = True
                If cboScanprofiles.Items.Count > 0 Then
                    i = cboScanprofiles.FindStringExact(UserProfInfoObject.SelectedScanProfileName.ToString)
                    If i >= 0 Then
                        cboScanprofiles.SelectedIndex = i
                    Else
                        WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, "The Profile" & Space(1) & "'" & UserProfInfoObject.SelectedScanProfileName & "'was not found.", ViewName, "Load")

                        ShowBaloonTooltip(InfoToolTip, "The Profile" & Space(1) & "'" & UserProfInfoObject.SelectedScanProfileName & "'was not found.", cboScanprofiles, "NTFS Security Manager", ToolTipIcon.Warning)
                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' The add button shows only with Active Directory enumeration and the servers option chosen;
    ''' optClick applies the same rule when the option changes.
    ''' </summary>
    Public Overrides Sub Load()
        If (ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory And ServersRadio.Checked = True) Then
            AddToolButton.Visible = True
        Else
            AddToolButton.Visible = False
        End If
        MyBase.Load()
    End Sub

    ''' <summary>
    ''' With the servers option, at least one checked node below the top level is needed, and the
    ''' choice is saved. With the profile option, any item other than "--Select a Profile--" passes.
    ''' Finally sets IsDirty on every path; an exception is logged and the function returns False,
    ''' as it does when neither option is checked.
    ''' </summary>
    Public Overrides Function Validate() As Boolean
        Try
            If ServersRadio.Checked = True Then
                If HasDomainsSelected(EnterpriseTree) = True Then
                    'save the manual list if changed 
                    Save()
                    If InfoToolTip.Active = True Then InfoToolTip.Hide(Me)
                    Return True
                End If
                MessageBox.Show("Select a domain/server", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Return False

            ElseIf ProfileRadio.Checked = True Then
                ' A Nothing SelectedItem raises here, which the Catch logs before returning False.
                If cboScanprofiles.SelectedItem.ToString <> "--Select a Profile--" Then
                    If InfoToolTip.Active = True Then InfoToolTip.Hide(Me)

                    Return True
                Else
                    ShowBaloonTooltip(InfoToolTip, "Select a valid scan profile.", cboScanprofiles, "NTFS Security Manager", ToolTipIcon.Info)

                    Return False

                End If
            End If
        Catch ex As Exception
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, ViewName, "Validate")
        Finally
            IsDirty = True
        End Try
    End Function

    ''' <summary>
    ''' Top-level nodes never count, since the test needs a parent, so a checked domain only passes
    ''' through its checked children. The first checked node with a parent ends the search. The
    ''' argument is late-bound and has to expose a nodes collection.
    ''' </summary>
    Private Function HasDomainsSelected(ByRef chkTVWCollname As Object) As Boolean
        Dim Server As System.Windows.Forms.TreeNode
        HasDomainsSelected = False


        For Each Server In chkTVWCollname.nodes ' check for abouve checking
            If Server.Checked = True And Not Server.Parent Is Nothing Then
                HasDomainsSelected = True
                Exit Function
            End If

            ValidateTreeVwRecursively(Server, HasDomainsSelected)
            If HasDomainsSelected = True Then Exit Function

        Next Server

    End Function
    ''' <summary>
    ''' Depth-first search that stops at the first checked node with a parent; the ByRef flag
    ''' carries the result out and cuts the remaining loops short.
    ''' </summary>
    Private Sub ValidateTreeVwRecursively(ByVal Anode As System.Windows.Forms.TreeNode, ByRef HasDomainsSelected As Boolean)
        Dim objchildnode As System.Windows.Forms.TreeNode


        If Anode.Checked = True And Not Anode.Parent Is Nothing Then
            HasDomainsSelected = True

        Else
            For Each objchildnode In Anode.Nodes
                ValidateTreeVwRecursively(objchildnode, HasDomainsSelected)
                If HasDomainsSelected = True Then Exit Sub
            Next
        End If
    End Sub


#Region "Events"


#Region "Scanprofile"
    ''' <summary>
    ''' Opens the scan profile dialog to create a new profile based on the selected combo item;
    ''' nothing happens when the combo is empty or has no selection, and errors are only logged.
    ''' </summary>
    Private Sub cmdNewProfile_Click_1(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles NewProfileButton.Click
        Dim tmpProfileString As String
        Dim tmpProfileName As String
        Dim tmpNewProfileName As String
        tmpProfileName = String.Empty
        tmpNewProfileName = String.Empty

        Try

            If cboScanprofiles.Items.Count > 0 AndAlso cboScanprofiles.SelectedIndex >= 0 Then
                tmpProfileString = GetItemString(cboScanprofiles, cboScanprofiles.SelectedIndex)
                InvokeScanProfileDialog(cboScanprofiles, tmpProfileString, ScanProfile.ScanProfileCreationDispositionEnum.spDispositionCreateNew, tmpNewProfileName, UserProfInfoObject.AppPath, UserProfInfoObject.ErrorLogFileName, 1)
            End If

        Catch ex As Exception

            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, ViewName, "CmdNewprofile_Click_1")
        End Try

    End Sub

    ''' <summary>
    ''' Opens the selected profile for editing; an item whose item data is -1 is not opened.
    ''' </summary>
    Private Sub cmdEditProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EditProfileButton.Click
        Dim tmpProfileString As String
        Dim tmpNewProfileName As String
        tmpProfileString = String.Empty
        tmpNewProfileName = String.Empty
        Try
            If cboScanprofiles.Items.Count > 0 AndAlso cboScanprofiles.SelectedIndex >= 0 AndAlso GetItemData(cboScanprofiles, cboScanprofiles.SelectedIndex) <> -1 Then
                tmpProfileString = GetItemString(cboScanprofiles, cboScanprofiles.SelectedIndex)
                InvokeScanProfileDialog(cboScanprofiles, tmpProfileString, ScanProfile.ScanProfileCreationDispositionEnum.spDispositionEditExisting, tmpNewProfileName, UserProfInfoObject.AppPath, UserProfInfoObject.ErrorLogFileName, 1)
            End If
        Catch ex As Exception
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, ViewName, "cmdEditProfile_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Edit is disabled while the "--Select a Profile--" entry is shown. With OperationMode 0 every
    ''' change is saved at once.
    ''' </summary>
    Private Sub cboScanprofiles_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboScanprofiles.SelectedIndexChanged
        Try
            If cboScanprofiles.Items.Count > 0 Then
                If cboScanprofiles.SelectedItem.ToString = "--Select a Profile--" Then
                    EditProfileButton.Enabled = False
                Else
                    EditProfileButton.Enabled = True
                End If
            End If

            If UserProfInfoObject.OperationMode = 0 Then
                Save()
            End If
        Catch ex As Exception
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, ViewName, "cboScanprofiles_SelectedIndexChanged")
        End Try
    End Sub

#End Region

#Region "Common Handlers"
    ''' <summary>
    ''' Handles both options; switching raises CheckedChanged on the radio being unchecked and on
    ''' the one being checked, so this runs twice per switch. Errors are skipped so a call during
    ''' loading does not stop the form. The chosen option enables its own controls, and with
    ''' OperationMode 0 the choice is saved each time.
    ''' </summary>
    Private Sub optClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ServersRadio.CheckedChanged, ProfileRadio.CheckedChanged
        'to save state of option if cboScanProfiles contains profiles
        'The below condition is to make sure that we raise the event only when cboScanProfiles 
        'contains values  and avoid the error while loading activity.
        On Error Resume Next
        If cboScanprofiles.Items.Count > 0 Then cboScanprofiles_SelectedIndexChanged(eventSender, eventArgs)
        cboScanprofiles.Enabled = ProfileRadio.Checked
        EditProfileButton.Enabled = ProfileRadio.Checked
        NewProfileButton.Enabled = ProfileRadio.Checked
        EnterpriseTree.Enabled = ServersRadio.Checked


        'Handles the + sign for the Computers Tree 
        If (ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory And ServersRadio.Checked = True) Then
            AddToolButton.Visible = True
        Else
            AddToolButton.Visible = False
        End If
        If UserProfInfoObject.OperationMode = 0 Then
            Save()
        End If
    End Sub

#End Region


#End Region

#Region "SaveNode"
    ''' <summary>
    ''' For each top-level node, a checked root is offered to AddSelecetedPermisisonstoDictionary,
    ''' and SearchSubNodes then searches its whole branch. Only nodes tagged "server" end up in
    ''' Serverlist.
    ''' </summary>
    Public Sub GetSelectedServers(ByVal Serverlist As Dictionary(Of String, String))

        Dim ServerNames() As String

        ServerNames = Nothing
        Dim Server As String = String.Empty
        Try

            For Each rootnode As System.Windows.Forms.TreeNode In EnterpriseTree.Nodes
                If rootnode.Checked = True Then
                    AddSelecetedPermisisonstoDictionary(rootnode, Serverlist)
                End If
                SearchSubNodes(rootnode, Serverlist)
            Next

        Catch ex As Exception
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, ViewName, "GetSelectedServers")
        End Try


    End Sub

    ''' <summary>
    ''' Only nodes tagged "server" are collected. The key is "domain\host" and the value is the
    ''' host. The domain is the grandparent's text, which fits the computer, group, domain nesting
    ''' built by AddNodes; e.g. PC1 under DOM's "Workstation(s)" gives "DOM\PC1". A server node
    ''' directly under a top-level domain has no grandparent, so its parent's text is the domain. A
    ''' server node at the top of the tree has no Parent, so the lookup throws and the Catch logs it
    ''' without adding anything.
    ''' </summary>
    Public Sub AddSelecetedPermisisonstoDictionary(ByVal CurrentNode As System.Windows.Forms.TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))

        'if any child node is checked, add to list
        Dim strName As String = String.Empty
        Dim strImageKey As String = String.Empty
        Dim stDomain As String = String.Empty
        Try

            strImageKey = CStr(CurrentNode.Tag)
            If String.Equals("server", strImageKey, StringComparison.InvariantCultureIgnoreCase) Then
                strName = CurrentNode.Text
                If CurrentNode.Parent.Parent IsNot Nothing Then
                    stDomain = CurrentNode.Parent.Parent.Text
                Else
                    stDomain = CurrentNode.Parent.Text
                End If
                ' Each checked node below the top reaches this method twice, once from its
                ' parent's loop and once from its own SearchSubNodes call, so the key check stops
                ' Dictionary.Add from throwing on the second visit.
                If SelectedComputers.ContainsKey(stDomain & "\" & strName) = False Then
                    SelectedComputers.Add(stDomain & "\" & strName, strName)
                End If
            End If


        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, ViewName, "AddSelecetedPermisisonstoList")
        End Try
    End Sub

    ''' <summary>
    ''' Offers PresentNode and each checked direct child to AddSelecetedPermisisonstoDictionary and
    ''' recurses into every child, checked or not, so a checked computer under an unchecked group is
    ''' still found. An error is logged and ends the search of this branch.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef PresentNode As System.Windows.Forms.TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
        'Search the nodes which are checked
        Try
            If PresentNode.Checked = True Then
                AddSelecetedPermisisonstoDictionary(PresentNode, SelectedComputers)
            End If

            If PresentNode.Nodes.Count > 0 Then
                For Each subnode As System.Windows.Forms.TreeNode In PresentNode.Nodes
                    If subnode.Checked = True Then
                        AddSelecetedPermisisonstoDictionary(subnode, SelectedComputers)
                    End If
                    SearchSubNodes(subnode, SelectedComputers)
                Next
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, ViewName, "CollectSelectedPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Runs Validate for its side effects, saving the servers choice and setting IsDirty; its
    ''' result is not used, and errors are logged under "GetSelectedServers".
    ''' </summary>
    Public Overrides Sub Deactivate()
        Try
            Validate()
        Catch ex As Exception
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, ViewName, "GetSelectedServers")
        End Try

    End Sub

    ''' <summary>
    ''' The servers option stores the checked computers from the tree. The profile option stores the
    ''' computer list read through GetComputerListView for the chosen profile, or an empty
    ''' dictionary while the placeholder entry is selected.
    ''' </summary>
    Public Overrides Sub Save()
        If ServersRadio.Checked = True Then
            Dim Serverlist As New Dictionary(Of String, String)
            GetSelectedServers(Serverlist)

            UserProfInfoObject.SelectedServers = Serverlist

            ' If evaluates only the chosen argument, so cboScanprofiles.SelectedItem is not read
            ' here, where the servers option is chosen. The result is always String.Empty and
            ' ProfileType.Server.
            UserProfInfoObject.SelectedScanProfileName = If(ServersRadio.Checked = True, String.Empty, cboScanprofiles.SelectedItem.ToString)
            UserProfInfoObject.ScanProfileMode = IIf(ServersRadio.Checked = True, UserProfileInfo.ProfileType.Server, UserProfileInfo.ProfileType.ScanProfile)

        Else

            Dim objServerList As New Dictionary(Of String, String)
            If cboScanprofiles.SelectedItem.ToString() <> "--Select a Profile--" Then
                GetComputerListView(cboScanprofiles.SelectedItem.ToString(), objServerList, UserProfInfoObject.AppPath, UserProfInfoObject.ErrorLogFileName)
            End If
            UserProfInfoObject.SelectedServers = objServerList
            ' IIf evaluates both arguments here; in this branch the result is always the
            ' selected item's text and ProfileType.ScanProfile.
            UserProfInfoObject.SelectedScanProfileName = IIf(ServersRadio.Checked = True, String.Empty, cboScanprofiles.SelectedItem.ToString)
            UserProfInfoObject.ScanProfileMode = IIf(ServersRadio.Checked = True, UserProfileInfo.ProfileType.Server, UserProfileInfo.ProfileType.ScanProfile)
        End If

    End Sub


#End Region

#Region "SelectServers()"

    ''' <summary>
    ''' Scans only the top-level nodes for one whose Text equals strComputerName exactly and stops
    ''' at the first match. Without blnlast the node is expanded, which fires AfterExpand and loads
    ''' its computers; with blnlast it is unchecked, rechecked and passed to the click handler. The
    ''' tree must have at least one node.
    ''' </summary>
    Private Sub FindNodeAndCheck(ByRef strComputerName As String, Optional ByRef blnlast As Boolean = False)
        'find the node and click on node 
        Dim blnfound As Boolean
        Dim nodcurrent As System.Windows.Forms.TreeNode

        nodcurrent = EnterpriseTree.Nodes(0)
        blnfound = True

        Do While blnfound And Not nodcurrent Is Nothing

            If nodcurrent.Text = strComputerName Then
                If blnlast = False Then
                    nodcurrent.Expand()
                Else
                    ''Making the check to Nothing aftr the selection of all the corrrect Nodes only while at the last name
                    nodcurrent.Checked = False
                    nodcurrent.Checked = True
                    ''While Selcting the server while Visiting the corresponding root Node it is not selecting the Last Node
                    ''So Making the mouseclick event manually
                    tvwEnterprise_NodeMouseClick(EnterpriseTree, New System.Windows.Forms.TreeNodeMouseClickEventArgs(nodcurrent, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                End If

                blnfound = False
            End If

            nodcurrent = nodcurrent.NextNode


        Loop


    End Sub
    ''' <summary>
    ''' Each saved key is a "domain\host" string as built by AddSelecetedPermisisonstoDictionary;
    ''' Scrvo expands the domain and checks the host node for each key. An error stops the loop and
    ''' is logged.
    ''' </summary>
    Public Sub SelectServers()
        'pass the server list  and select the server
        Dim strServerName As String

        Try
            If Not EnterpriseTree Is Nothing Then
                For Each strServerName In UserProfInfoObject.SelectedServers.Keys
                    Call Scrvo(EnterpriseTree, strServerName)
                Next

            End If

        Catch ex As Exception

            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, ViewName, "SelectServers")
        End Try
    End Sub

#End Region

#Region "To Enumerate the Domains in the Forest required for the  Computers "

    ''' <summary>
    ''' Always clears the tree, adds the "net" root when asked and AddRootTreeNode succeeds, and
    ''' then adds the domains through AddDomainsToTree whatever the enumeration mode. The root is
    ''' expanded and selected at the end.
    ''' </summary>
    Public Sub FillTreeWithDomainsEXii(ByRef ATTreeView As System.Windows.Forms.TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)
        Dim blnIsDomain As Boolean
        Dim nodRoot As System.Windows.Forms.TreeNode = Nothing
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Forces the complete repaint of the view and prevents flickering
        ATTreeView.Refresh()
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)
        blnIsDomain = True

        ATTreeView.Nodes.Clear()

        ' Add the root net node
        If ABWithRoot = True Then
            If AddRootTreeNode(ATTreeView, "", nodRoot, "net") = True Then
                ' A form named "frmChooseComputers" shows the root as "Enterprise" instead of the
                ' header from AddRootTreeNode.
                If ATTreeView.FindForm.Name = "frmChooseComputers" Then
                    nodRoot.Text = "Enterprise"
                End If

                nodRoot.ForeColor = System.Drawing.SystemColors.Highlight
                nodRoot.NodeFont = New System.Drawing.Font(System.Windows.Forms.Control.DefaultFont, System.Drawing.FontStyle.Bold)
                nodRoot.Text &= String.Empty
            End If
        End If
        AddDomainsToTree(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)


        If ABWithRoot = True AndAlso Not nodRoot Is Nothing Then
            nodRoot.Expand()
            ATTreeView.SelectedNode = nodRoot
        End If

        blnIsDomain = False

        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub
    ''' <summary>
    ''' Like FillTreeWithDomainsEX, except that the tree is always cleared first; browser-service
    ''' enumeration takes the domains from the user profile and Active Directory enumeration takes
    ''' them from GetADDomainsEX.
    ''' </summary>
    Public Sub FillTreeWithDomainsEX1(ByRef ATTreeView As System.Windows.Forms.TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)
        Dim nodRoot As System.Windows.Forms.TreeNode = Nothing

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Forces the complete repaint of the view and prevents flickering
        ATTreeView.Refresh()
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)

        mTreeViewVisited = True
        ATTreeView.Nodes.Clear()

        ' Add the root net node
        If ABWithRoot = True Then
            If AddRootTreeNode(ATTreeView, "", nodRoot, "net") = True Then
                If ATTreeView.FindForm.Name = "frmChooseComputers" Then
                    nodRoot.Text = "Enterprise"
                End If
                nodRoot.ForeColor = System.Drawing.SystemColors.Highlight
                nodRoot.NodeFont = New System.Drawing.Font(System.Windows.Forms.Control.DefaultFont, System.Drawing.FontStyle.Bold)
                nodRoot.Text &= String.Empty

            End If
        End If
        If ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.BrowserService Then
            AddDomainsToTree(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
        ElseIf ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory Then
            ADConnectionManager.GetADDomainsEX(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
        End If

        If ABWithRoot = True AndAlso Not nodRoot Is Nothing Then
            nodRoot.Expand()
            ATTreeView.SelectedNode = nodRoot
        End If

        mTreeViewVisited = False

        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default


    End Sub

    ' Adds the root node to the tree view
    Public Function AddRootTreeNode(ByRef objTreeview As System.Windows.Forms.TreeView, ByVal strInternalResourceName As String, ByRef RootNodeReference As System.Windows.Forms.TreeNode, Optional ByVal strNodeImage As Object = "net") As Boolean
        On Error GoTo ErrorHandler
        RootNodeReference = Nothing
        Dim blnReturnValue As Boolean = False

        If Not objTreeview Is Nothing And Not ISEmpty(Trim(strInternalResourceName)) = True Then

            ' INFO: To display header in the tree based on the functionality
            If UCase(strInternalResourceName) = UCase("SystemInfos") Then
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase("SystemInfo"), strNodeImage, strNodeImage)
            ElseIf UCase(strInternalResourceName) = UCase("Registrys") Then
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase("Registry"), strNodeImage, strNodeImage)
            ElseIf UCase(strInternalResourceName) = UCase("Users") Then
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase("Users and Groups"), strNodeImage, strNodeImage)
            ElseIf UCase(strInternalResourceName) = UCase("Resources") Then
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase("Shares and Resources"), strNodeImage, strNodeImage)
            Else
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase(strInternalResourceName), strNodeImage, strNodeImage)
            End If

            blnReturnValue = True
        End If
ExitPoint:
        AddRootTreeNode = blnReturnValue
        Exit Function
ErrorHandler:
        Call WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, ViewName, "AddRootTreeNode")
        blnReturnValue = False
        Resume ExitPoint
    End Function

    ''' <summary>
    ''' Adds one node per domain reported by GetDomains, under the first root when blnWithRoot is
    ''' True, otherwise at top level, with strSelPict as image. Unless only domains are wanted, each
    ''' gets the "torch" placeholder that AfterExpand looks for, and on "frmChooseComputers" is
    ''' named "D" plus its text. Domain-only nodes are named after their text so later lookups by
    ''' name find them. Returns True.
    ''' </summary>
    Private Function AddDomainsToTree(ByRef tvw As System.Windows.Forms.TreeView, ByRef blnOnlyDomains As Boolean, ByRef blnWithRoot As Boolean, ByRef strSelPict As String, ByRef blnForced As Boolean) As Boolean


        Dim TemporaryString As String = String.Empty
        Dim intDomainsFound As Integer
        Dim intCurrIndex As Integer
        Dim tmpNode As System.Windows.Forms.TreeNode
        Dim strNodeKey As String = String.Empty
        Dim objValues As Object = Nothing
        Dim objCount As Object = Nothing

        Dim blnReturnValue As Boolean = True

        If mUserProfileObject.mobjUserProfile.GetDomains(objValues, objCount) = True Then

            If Not IsNothing(objValues) Then
                ' The count from GetDomains sets the upper bound at count minus 1; a count of 2
                ' visits indices 0 and 1.
                intDomainsFound = objCount - 1

                For intCurrIndex = 0 To intDomainsFound
                    TemporaryString = objValues(intCurrIndex)
                    If blnWithRoot = True Then
                        ''' If the menu is for entrprise in that case ENterprise should be the root
                        tmpNode = tvw.Nodes(0).Nodes.Add("", TemporaryString, strSelPict, strSelPict)
                    Else
                        tmpNode = tvw.Nodes.Add("", TemporaryString, strSelPict, strSelPict)
                    End If
                    If blnOnlyDomains = False Then

                        tmpNode.Nodes.Add("", "Searching computers...", "torch", "torch")
                        If tvw.FindForm.Name = "frmChooseComputers" Then
                            tmpNode.Name = "D" & tmpNode.Text
                        End If
                    Else
                        'This condition is used in the case. of manual server selection. where we are expanding the 
                        'nodes programmatically (the nodes are not given for user expansion)
                        'So the tmpnode's name  should be same as the text

                        tmpNode.Name = tmpNode.Text

                    End If

                Next intCurrIndex

            End If
        End If


        Return blnReturnValue
    End Function
#End Region

#Region "Find And Select the Computers in Manual selection of servers"
    ''' <summary>
    ''' Loads a domain's computers from the host cache through GetComputersInDomainEx whatever the
    ''' enumeration mode, then re-enables the form and restores redraw and the cursor.
    ''' </summary>
    Public Sub FillTreeWithComputersEXii(ByRef ATTreeView As System.Windows.Forms.TreeView, ByRef ANodeDomain As System.Windows.Forms.TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Forces the complete repaint of the view and prevents flickering
        ATTreeView.Refresh()
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)

        mTreeViewVisited = True

        'this Function will add the selectd computer seperately
        'the same procedure can also be used for adding after the computers are unchecked

        GetComputersInDomainEx(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
        ATTreeView.FindForm.Enabled = True

        mTreeViewVisited = False

        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub
    ''' <summary>
    ''' Loads one domain's computers by enumeration mode: browser service reads the host cache, and
    ''' Active Directory first gets binding credentials and runs the status enumeration before
    ''' AddNodes builds the grouped list. When GetBindingOptions fails, the domain's stored rows are
    ''' removed first. Any other mode goes straight to AddNodes. Redraw, the cursor and the form's
    ''' Enabled state are restored at the end.
    ''' </summary>
    Public Sub FillTreeWithComputersEX(ByRef ATTreeView As System.Windows.Forms.TreeView, ByRef ANodeDomain As System.Windows.Forms.TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Dim strDomainName As String = String.Empty
        Dim strPassword As String = String.Empty
        Dim blnIsLocalBinding As Boolean = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ATTreeView.Refresh()
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)

        'Setting the mTreeViewVisited to indicates the visited the view
        mTreeViewVisited = True

        'this Function will add the selectd computer seperately
        'the same procedure can also be used for adding after the computers are unchecked

        If ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.BrowserService Then
            GetComputersInDomainEx(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
        ElseIf ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory Then
            Dim DomainName As String = String.Empty
            'Retrieve Credentials from CollectionLoginCredentials
            If ABWithRoot = True And Not ANodeDomain Is Nothing Then
                DomainName = ANodeDomain.Text
            Else
                DomainName = AStr_DomainName
            End If
            Dim tmpStr As String = DomainName
            Dim tmpIsLocalBinding As Boolean = False
            If ADConnectionManager.GetBindingOptions(tmpStr, tmpIsLocalBinding) = True Then
                'Retrival of Userid and password is required to fetch the Computer names
                'and associate with the respective domain
                strDomainName = String.Empty
                strPassword = String.Empty
                blnIsLocalBinding = False
                ADConnectionManager.GetBindingCredentials(DomainName, strDomainName, strPassword, blnIsLocalBinding)
                ADConnectionManager.IsLocalBinding = blnIsLocalBinding
                ADConnectionManager.ShowStatusEnumeration("enumerateex", strDomainName, strPassword, ADConnectionManager.IsLocalBinding, ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)

            Else
                'Deleting the Computer records from the respective Domain name.
                Dim strTableName As String = "tblADServers"
                mGlob.Zap(strTableName, mGlob.CurrentPath("NTFSManagerMain.lst", True), "[Domain Name]=" & Quotes(DomainName))
                AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                ' AddNodes marks an empty domain with "domainerror"; this block sets the same text
                ' and images again, and needs ANodeDomain to be present.
                If ANodeDomain.ImageKey = "domainerror" Then
                    ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                    ANodeDomain.ImageKey = "domainerror"
                    ANodeDomain.FirstNode.ImageKey = "computererror"
                    ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                End If
            End If

        Else
            AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            If ANodeDomain.ImageKey = "domainerror" Then
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
            End If
        End If

        ' The form is enabled again once loading has returned, whichever path ran.
        ATTreeView.FindForm.Enabled = True

        'Setting the mTreeViewVisited as false as the current class is not in visiting state
        mTreeViewVisited = False
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Flat variant of AddNodes: computers from tblADServers, or MainDBtblADServers on SQL, go
    ''' straight under the domain without controller or workstation groups and without the "server"
    ''' tag, so GetSelectedServers does not collect them. An exception only drops the object
    ''' references.
    ''' </summary>
    Public Sub AddNodes_temp(ByRef ATree As System.Windows.Forms.TreeView, ByRef ANodeDomain As System.Windows.Forms.TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)

        Dim Domain_Handle As Boolean = False
        Dim blnIsRecordsetOpen As Boolean = False
        Dim i As Short
        Dim ADOCon As Object = Nothing
        Dim rs_Computers As Object = Nothing
        Dim nodComputer As System.Windows.Forms.TreeNode
        Dim rssql As Object = Nothing
        Dim blnIsConnectionOpen As Boolean = False
        Dim DomainName As String = String.Empty
        Try
            If ABWithRoot = True And Not ANodeDomain Is Nothing Then
                DomainName = ANodeDomain.Text
            Else
                DomainName = AStr_DomainName
            End If

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then

                ADOCon = CreateObject("ADODB.Connection")
                rs_Computers = CreateObject("ADODB.Recordset")

                Domain_Handle = mGlob.OpenConnection(ADOCon, mGlob.CurrentPath("NTFSManagerMain.lst", True))
            Else

                Domain_Handle = mGlob.OpenDBConnectionEx(ADOCon, "NTFSSecurityManager-" + My.Computer.Name)
            End If


            If Domain_Handle = True Then

                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    ' Single quotes in the domain name are doubled so the name stays inside the
                    ' SQL literal; "O'Hare" becomes 'O''Hare'.
                    blnIsRecordsetOpen = mGlob.OpenRecordSet(rs_Computers, "Select * from tblADServers where [Domain Name]='" & Replace(DomainName, "'", "''") & "'", ADOCon, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)

                Else

                    blnIsRecordsetOpen = mGlob.OpenRecordsetEx(ADOCon, rs_Computers, "Select * from [MainDBtblADServers] where [Domain Name]='" & Replace(DomainName, "'", "''") & "'")

                End If

                If blnIsRecordsetOpen = True Then
                    i = 0
                    If ABWithRoot = True And Not ANodeDomain Is Nothing Then
                        ' An empty result turns the placeholder into an error entry; otherwise the
                        ' placeholder at index 0 is removed before the computers are added, so the
                        ' domain node needs a first child here.
                        If rs_Computers.EOF Then
                            ANodeDomain.FirstNode.Text = "No Servers/Workstations found"

                            ANodeDomain.ImageKey = "domainerror"
                            ANodeDomain.FirstNode.ImageKey = "computererror"
                            ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                        Else
                            ANodeDomain.Nodes(0).Remove()
                            Do While Not rs_Computers.EOF
                                nodComputer = ANodeDomain.Nodes.Add("D" & ANodeDomain.Text & "\" & rs_Computers("Host Name").value, rs_Computers("Host Name").value, AStr_SelPict, AStr_SelPict)


                                If ABWithSelectedPicture = True Then
                                    nodComputer.SelectedImageKey = "greencomputersel"
                                End If
                                rs_Computers.MoveNext()
                            Loop
                        End If

                    Else
                        ' Without a domain node, the whole tree is replaced by a flat list of the
                        ' domain's computers keyed "D" & domain & "\" & host.
                        ATree.Nodes.Clear()
                        If rs_Computers.EOF Then
                            ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")

                        Else
                            'Loop through for each Computer record in Recordset "rs_Computers"        
                            Do While Not rs_Computers.EOF
                                nodComputer = ATree.Nodes.Add("D" & DomainName & "\" & rs_Computers("Host Name").Value, rs_Computers("Host Name").Value, AStr_SelPict, AStr_SelPict)
                                If ABWithSelectedPicture = True Then
                                    nodComputer.SelectedImageKey = "greencomputersel"
                                End If

                                rs_Computers.MoveNext()

                            Loop
                        End If
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then


                    mGlob.CloseRecordset(rs_Computers)
                Else
                    mGlob.CloseRecordsetEx(rs_Computers)

                End If


            End If
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then


                mGlob.CloseConnection(ADOCon)
            Else
                mGlob.CloseDBConnectionEx(ADOCon)

            End If

            Exit Sub
        Catch ex As Exception
            If ADOCon IsNot Nothing Then
                ADOCon = Nothing
            End If
            If rs_Computers IsNot Nothing Then
                rs_Computers = Nothing
            End If

        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Reads the domain's rows from tblADServers, or MainDBtblADServers on SQL, and groups them:
    ''' "Server Type" "DC" goes under a "DC" group shown as "Domain Controller(s)", any other type
    ''' under "WKC" shown as "Workstation(s)". Computers are keyed "D" &amp; domain &amp; "\" &amp;
    ''' host, tagged "server", and a repeated host in one group is added once. Example: rows PC1/DC,
    ''' PC2/WS, PC2/WS for DOM give DC with "DDOM\PC1" and WKC with one "DDOM\PC2".
    ''' </summary>
    Public Sub AddNodes(ByRef ATree As System.Windows.Forms.TreeView, ByRef ANodeDomain As System.Windows.Forms.TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        'Adds the servers of the domain grouped as domain controllers and workstations

        Dim Domain_Handle As Boolean = False
        Dim blnIsRecordsetOpen As Boolean = False
        Dim i As Short
        Dim ADOCon As Object = Nothing
        Dim rs_Computers As Object = Nothing
        Dim nodComputer As System.Windows.Forms.TreeNode = Nothing
        Dim nodGroup As System.Windows.Forms.TreeNode
        Dim rssql As Object = Nothing
        Dim blnIsConnectionOpen As Boolean = False
        Dim strServerType As String
        Dim DomainName As String = String.Empty
        Try

            If ABWithRoot = True And Not ANodeDomain Is Nothing Then
                DomainName = ANodeDomain.Text
            Else
                DomainName = AStr_DomainName
            End If

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then

                ADOCon = CreateObject("ADODB.Connection")
                rs_Computers = CreateObject("ADODB.Recordset")

                Domain_Handle = mGlob.OpenConnection(ADOCon, mGlob.CurrentPath("NTFSManagerMain.lst", True))
            Else

                Domain_Handle = mGlob.OpenDBConnectionEx(ADOCon, "NTFSSecurityManager-" + My.Computer.Name)
            End If


            If Domain_Handle = True Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    ' Quotes are doubled as in AddNodes_temp so the domain name stays one SQL
                    ' literal.
                    blnIsRecordsetOpen = mGlob.OpenRecordSet(rs_Computers, "Select * from tblADServers where [Domain Name]='" & Replace(DomainName, "'", "''") & "'", ADOCon, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)

                Else

                    blnIsRecordsetOpen = mGlob.OpenRecordsetEx(ADOCon, rs_Computers, "Select * from [MainDBtblADServers] where [Domain Name]='" & Replace(DomainName, "'", "''") & "'")

                End If
                If blnIsRecordsetOpen = True Then
                    i = 0

                    If ABWithRoot = True And Not ANodeDomain Is Nothing Then
                        If rs_Computers.EOF Then
                            ANodeDomain.FirstNode.Text = "No Servers/Workstations found"

                            ANodeDomain.ImageKey = "domainerror"
                            ANodeDomain.FirstNode.ImageKey = "computererror"
                            ANodeDomain.FirstNode.SelectedImageKey = "computererror"

                        Else
                            ' The placeholder is removed first, so the groups become the domain's
                            ' only children and AfterExpand will not load this domain again.
                            ANodeDomain.Nodes(0).Remove()
                            Do While Not rs_Computers.EOF
                                strServerType = rs_Computers("Server Type").value.ToString
                                If strServerType = "DC" Then
                                    If Not ANodeDomain.Nodes.ContainsKey("DC") Then
                                        nodGroup = ANodeDomain.Nodes.Add("DC", "Domain Controller(s)")
                                    End If
                                    ' TreeNodeCollection key lookups ignore case, so UCase("DC")
                                    ' finds the group keyed "DC"; the ContainsKey test keeps a
                                    ' host from being added twice.
                                    If Not ANodeDomain.Nodes.Item(UCase("DC")).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & rs_Computers("Host Name").Value) = True Then
                                        nodComputer = ANodeDomain.Nodes("DC").Nodes.Add("D" & ANodeDomain.Text & "\" & rs_Computers("Host Name").Value, rs_Computers("Host Name").Value, AStr_SelPict, AStr_SelPict)
                                        nodComputer.Tag = "server"
                                        If ABWithSelectedPicture = True Then
                                            nodComputer.SelectedImageKey = "greencomputersel"
                                        End If
                                    End If
                                Else
                                    If Not ANodeDomain.Nodes.ContainsKey("WKC") Then
                                        nodGroup = ANodeDomain.Nodes.Add("WKC", "Workstation(s)")
                                    End If
                                    If Not ANodeDomain.Nodes.Item(UCase("WKC")).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & rs_Computers("Host Name").Value) = True Then
                                        nodComputer = ANodeDomain.Nodes("WKC").Nodes.Add("D" & ANodeDomain.Text & "\" & rs_Computers("Host Name").Value, rs_Computers("Host Name").Value, AStr_SelPict, AStr_SelPict)
                                        nodComputer.Tag = "server"
                                        If ABWithSelectedPicture = True Then
                                            nodComputer.SelectedImageKey = "greencomputersel"
                                        End If
                                    End If
                                End If

                                rs_Computers.MoveNext()
                            Loop
                        End If

                    Else
                        ATree.Nodes.Clear()
                        If rs_Computers.EOF Then
                            ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")

                        Else
                            'Loop through for each Computer record in Recordset "rs_Computers"        
                            Do While Not rs_Computers.EOF
                                strServerType = rs_Computers("Server Type").Value.ToString()

                                If strServerType = "DC" Then
                                    If Not ANodeDomain.Nodes.ContainsKey("DC") Then
                                        nodGroup = ANodeDomain.Nodes.Add("DC", "Domain Controller(s)")
                                    End If
                                    If Not ANodeDomain.Nodes.Item(UCase("DC")).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & rs_Computers("Host Name").Value) = True Then
                                        nodComputer = ANodeDomain.Nodes("DC").Nodes.Add("D" & ANodeDomain.Text & "\" & rs_Computers("Host Name").Value, rs_Computers("Host Name").Value, AStr_SelPict, AStr_SelPict)
                                        nodComputer.Tag = "server"
                                        If ABWithSelectedPicture = True Then
                                            nodComputer.SelectedImageKey = "greencomputersel"
                                        End If
                                    End If
                                Else
                                    If Not ANodeDomain.Nodes.ContainsKey("WKC") Then
                                        nodGroup = ANodeDomain.Nodes.Add("WKC", "Workstation(s)")
                                    End If
                                    If Not ANodeDomain.Nodes.Item(UCase("WKC")).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & rs_Computers("Host Name").Value) = True Then
                                        nodComputer = ANodeDomain.Nodes("WKC").Nodes.Add("D" & ANodeDomain.Text & "\" & rs_Computers("Host Name").Value, rs_Computers("Host Name").Value, AStr_SelPict, AStr_SelPict)
                                        nodComputer.Tag = "server"
                                        If ABWithSelectedPicture = True Then
                                            'to identify the greencomputersel changes the image what ever it is 
                                            nodComputer.SelectedImageKey = "greencomputersel"
                                        End If
                                    End If
                                End If

                                rs_Computers.MoveNext()

                            Loop
                        End If
                    End If
                End If
                ' The recordset is closed only when the connection opened; the connection close
                ' below runs in either case.
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then

                    mGlob.CloseRecordset(rs_Computers)
                Else
                    mGlob.CloseRecordsetEx(rs_Computers)

                End If

            End If
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(ADOCon)
            Else
                mGlob.CloseDBConnectionEx(ADOCon)

            End If

            Exit Sub
        Catch ex As Exception
            ' The error is logged and CloseReportDbObjects is given the connection and recordset
            ' before the references are dropped.
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, ViewName, "AddNodes")
            mGlob.CloseReportDbObjects(ADOCon, rs_Computers)
            If ADOCon IsNot Nothing Then
                ADOCon = Nothing
            End If
            If rs_Computers IsNot Nothing Then
                rs_Computers = Nothing
            End If

        Finally
        End Try
    End Sub

#End Region

#Region "EnumerateComputer(ABDomain As String, Optional Str_SelectedChecked        = """", Optional Str_UnSelectedChecked    = """", Optional Att_Node = Nothing)"
    ''' <summary>
    ''' Asks the DomainDataManager to build the cached computer list for the domain, then reads the
    ''' domain's host names from tblServers, or SCPRCOMPtblServers on SQL, and adds them directly
    ''' under the domain or, without a domain node, as a flat tree. New nodes are tagged "server"
    ''' and are checked only when the image is "checked". Returns False when the connection or
    ''' recordset cannot be opened; errors are logged and keep the current result.
    ''' </summary>
    Private Function GetComputersInDomainEx(ByRef ATree As System.Windows.Forms.TreeView, ByRef ANodeDomain As System.Windows.Forms.TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean
        ''Implementing the Add domains facility in the Enumeration process.Here we have used the Existing scheme which follows for getting the computers in the domain
        'so we are modifying the code to pass the absolute path to fetch the records.
        On Error GoTo HandleError
        Dim intCounter As Short
        Dim AddSubNode As System.Windows.Forms.TreeNode
        Dim rs_Computers As Object = Nothing
        Dim ADOCon As Object = Nothing
        Dim ADOCon1 As Object = Nothing
        Dim Domain_Handle As Boolean
        Dim blnIsComputerhandle As Boolean
        Dim DomainName As String = String.Empty

        If ABWithRoot = True And Not ANodeDomain Is Nothing Then
            DomainName = ANodeDomain.Text
        Else
            DomainName = AStr_DomainName
        End If
        ' The result stays True when GetComputerListForUserProfile returns False, though no
        ' computers are added then.
        GetComputersInDomainEx = True  ' First assume that we have successful in enumerating computers

        Domain_Handle = False
        ADOCon = CreateObject("ADODB.Connection")
        ADOCon1 = CreateObject("ADODB.Recordset")
        blnIsComputerhandle = False

        ' IIf evaluates both arguments, so CurrentPath runs for either back end; only the chosen
        ' value is passed.
        If mComputerView.GetComputerListForUserProfile(IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityManager-" + My.Computer.Name), DomainName) = True Then

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then

                Domain_Handle = mComputerView.OpenConnection(ADOCon, mGlob.CurrentPath("Hosts.lst", True))
            Else

                Domain_Handle = mGlob.OpenDBConnectionEx(ADOCon, "NTFSSecurityManager-" + My.Computer.Name)
            End If
            If Domain_Handle = True Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    blnIsComputerhandle = mComputerView.OpenRecordSet(rs_Computers, "SELECT [Host Name] FROM [tblServers] WHERE [Domain Name]=" & Quotes(DomainName), ADOCon, ScanProfileConstants.CursorType.adOpenForwardOnly, ScanProfileConstants.LockType.adLockReadOnly, ScanProfileConstants.CursorLocation.adUseServer)
                Else
                    blnIsComputerhandle = mGlob.OpenRecordsetEx(ADOCon, rs_Computers, "SELECT [Host Name] FROM [SCPRCOMPtblServers] WHERE [Domain Name]=" & Quotes(DomainName))
                End If

                If blnIsComputerhandle = True Then

                    intCounter = 0

                    If ABWithRoot = True And Not ANodeDomain Is Nothing Then

                        If rs_Computers.EOF Then
                            ANodeDomain.FirstNode.Text = "No Servers/Workstations found"

                            ANodeDomain.ImageKey = "domainerror"
                            ANodeDomain.FirstNode.ImageKey = "computererror"
                            ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                        Else
                            ANodeDomain.Nodes(0).Remove()
                            Do While Not rs_Computers.EOF
                                AddSubNode = ANodeDomain.Nodes.Add("D" & ANodeDomain.Text & "\" & rs_Computers("Host Name").Value, rs_Computers("Host Name").Value, AStr_SelPict, AStr_SelPict)
                                ' Nodes start checked only for the "checked" image; AfterExpand
                                ' passes "unchecked", so newly loaded computers start unchecked.
                                AddSubNode.Checked = (AStr_SelPict = "checked")
                                AddSubNode.Tag = "server"

                                If ABWithSelectedPicture = True Then
                                    AddSubNode.SelectedImageKey = "greencomputersel"
                                End If

                                rs_Computers.MoveNext()

                            Loop
                        End If

                    Else

                        ATree.Nodes.Clear()
                        If rs_Computers.EOF Then
                            ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")

                        Else
                            Do While Not rs_Computers.EOF
                                AddSubNode = ATree.Nodes.Add("D" & DomainName & "\" & rs_Computers("Host Name").Value, rs_Computers("Host Name").Value, AStr_SelPict, AStr_SelPict)
                                AddSubNode.Checked = (AStr_SelPict = "checked")
                                AddSubNode.Tag = "server"
                                If ABWithSelectedPicture = True Then
                                    'to identify the greencomputersel changes the image what ever it is 
                                    AddSubNode.SelectedImageKey = "greencomputersel"
                                End If

                                rs_Computers.MoveNext()
                            Loop
                        End If

                    End If
                Else
                    GetComputersInDomainEx = False

                End If
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(rs_Computers)
                Else
                    mGlob.CloseRecordsetEx(rs_Computers)

                End If

            Else
                GetComputersInDomainEx = False

            End If

        End If
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            mGlob.CloseConnection(ADOCon)
        Else
            mGlob.CloseDBConnectionEx(ADOCon)

        End If
        ' A placeholder still reading exactly "Searching computers..." with the "torch" image is
        ' removed, e.g. when no list was built or a handle failed; after an empty result the first
        ' node already shows the error text and stays.
        If ABWithRoot = True And Not ANodeDomain Is Nothing Then
            If ANodeDomain.Nodes(0).Text = "Searching computers..." And ANodeDomain.Nodes(0).ImageKey = "torch" Then
                ANodeDomain.Nodes(0).Remove()
            End If
        End If

ExitPoint:
        Exit Function
HandleError:
        WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, "Server Selection", "GetComputersInDomainex")
        Resume ExitPoint
    End Function

#End Region

#Region "Scrvo Scroll and Select Node Given Server Path : Private Sub Scrvo(ByRef objTreeView,ByRef strServerKey)"
    'Scrvo Scroll and Select Node Given Server Path
    Private Sub Scrvo(ByRef objTreeView As Object, ByRef strServerKey As String)
        ' Errors are skipped line by line, so a key that cannot be found leaves the tree unchanged
        ' and redraw is still unlocked at the end.
        On Error Resume Next
        Dim selNode As System.Windows.Forms.TreeNode

        selNode = Nothing

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim hWndForm As System.IntPtr
        hWndForm = Me.Handle
        LockWindowUpdate(hWndForm.ToInt32)

        selNode = Nothing
        ' Cleared so the click handler call below is not swallowed by a flag left over from a key
        ' press.
        mSelectTreeNode = False

        If selNode IsNot Nothing Then
            selNode.ImageKey = "unchecked"
            selNode.SelectedImageKey = "unchecked"
        Else

            ' selNode is Nothing here, so this branch runs: the domain part of the key is found
            ' and expanded to load its computers. Example: "DOM\PC1" has "\" at position 4, so Mid
            ' takes 3 characters, "DOM", and the host node is then looked up as "DDOM\PC1". A key
            ' without "\" gives a negative length, which raises and is skipped.
            FindNodeAndCheck(Mid(strServerKey, 1, InStr(strServerKey, "\") - 1), False)
        End If

        ' Computer nodes are keyed "D" & domain & "\" & host by AddNodes and
        ' GetComputersInDomainEx. This sets the found node checked. When no node has the
        ' key, indexing the empty result raises, and On Error Resume Next moves on with nothing
        ' changed.
        EnterpriseTree.Nodes.Find(Trim("D" & strServerKey), True)(0).Checked = True

        'add to the context
        tvwEnterprise_NodeMouseClick(EnterpriseTree, New System.Windows.Forms.TreeNodeMouseClickEventArgs(EnterpriseTree.Nodes.Find(Trim("D" & strServerKey), True)(0), System.Windows.Forms.MouseButtons.None, 0, 0, 0))

        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub
#End Region

#Region " To Enumerate the Domains ,Start-up page of view for Structures ,Registry "

    ''' <summary>
    ''' With Active Directory enumeration and a True result from EnumerateDomainsInForest, the
    ''' domains are added again at top level with the "unchecked" image; the tree is not cleared, so
    ''' new domains appear next to the existing ones.
    ''' </summary>
    Private Sub cmdNewDirectoryContext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddDomainsButton.Click
        ''' To Append the new Domains to the existing Domains in enumerateDirectorories .

        Try
            If ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory AndAlso ADConnectionManager.EnumerateDomainsInForest() = True Then
                FillTreeWithDomainsEX(EnterpriseTree, False, False, "unchecked", False)
            End If

        Catch ex As Exception
            If ISEmpty(UserProfInfoObject.ErrorLogFileName) = False Then
                Call WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, ViewName, "cmdNewDirectoryContext_Click")
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Same steps as AddToolButton_Click: GetBindingOptions is called with an empty domain, then
    ''' the domains are added to the tree without clearing it.
    ''' </summary>
    Private Sub tsbAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try


            If ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory Then
                Call ADConnectionManager.GetBindingOptions("", False)
                FillTreeWithDomainsEX(EnterpriseTree, False, False, "unchecked", False)

            End If
        Catch ex As Exception
            If ISEmpty(UserProfInfoObject.ErrorLogFileName) = False Then
                Call WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, ViewName, "tsbAdd_Click")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The tree is cleared only when AB_Forced is True; otherwise domains are appended to the nodes
    ''' already present, so Activate clears the tree itself before calling this. Browser-service
    ''' enumeration adds domains through AddDomainsToTree and Active Directory enumeration through
    ''' GetADDomainsEX; the optional root is expanded and selected at the end.
    ''' </summary>
    Public Sub FillTreeWithDomainsEX(ByRef ATTreeView As System.Windows.Forms.TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)

        Dim nodRoot As System.Windows.Forms.TreeNode = Nothing

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Forces the complete repaint of the view and prevents flickering
        ATTreeView.Refresh()
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)

        mTreeViewVisited = True
        If AB_Forced = True Then
            ATTreeView.Nodes.Clear() '--this is the cause for the reloading of the root nodes
        End If

        ' Add the root net node
        If ABWithRoot = True Then
            If AddRootTreeNode(ATTreeView, "", nodRoot, "net") = True Then
                If ATTreeView.FindForm.Name = "frmChooseComputers" Then
                    nodRoot.Text = "Enterprise"
                End If

                nodRoot.ForeColor = System.Drawing.SystemColors.Highlight
                nodRoot.NodeFont = New System.Drawing.Font(System.Windows.Forms.Control.DefaultFont, System.Drawing.FontStyle.Bold)
                nodRoot.Text &= String.Empty
            End If
        End If
        If ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.BrowserService Then

            AddDomainsToTree(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
        ElseIf ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory Then
            ADConnectionManager.GetADDomainsEX(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
        End If

        If ABWithRoot = True AndAlso Not nodRoot Is Nothing Then
            nodRoot.Expand()
            ATTreeView.SelectedNode = nodRoot
        End If

        mTreeViewVisited = False
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default


    End Sub

    ''' <summary>
    ''' Works only with Active Directory enumeration: GetBindingOptions is called with an empty
    ''' domain and the domains are then added without clearing the tree. Errors are logged under the
    ''' name "tsbAdd_Click".
    ''' </summary>
    Private Sub AddToolButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddToolButton.Click
        Try
            If ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory Then
                Call ADConnectionManager.GetBindingOptions("", False)
                FillTreeWithDomainsEX(EnterpriseTree, False, False, "unchecked", False)
            End If
        Catch ex As Exception
            If ISEmpty(UserProfInfoObject.ErrorLogFileName) = False Then
                Call WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, ViewName, "tsbAdd_Click")
            End If
        End Try
    End Sub

#End Region


    'Shows the info tooltip of the scan profile combobox
    Private Sub cmdInfo_Click(sender As Object, e As EventArgs) Handles InfoButton.Click
        Call ShowTipForComputerProfile(InfoToolTip, cboScanprofiles)
    End Sub

    ''' <summary>
    ''' Shows a fixed information tip about creating scan profiles, anchored to the given control.
    ''' </summary>
    Public Sub ShowTipForComputerProfile(infotip As System.Windows.Forms.ToolTip, ByRef Control As System.Windows.Forms.IWin32Window)
        mGlob.ShowTip(infotip, "No Profiles found. Click Scan Profile Manager in the toolbar to create new profile", Control, "NTFS Security Manager", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Shows the same tip text as ShowTipForComputerProfile, anchored to the given control.
    ''' </summary>
    Public Sub ShowTipForUserProfile(infotip As System.Windows.Forms.ToolTip, ByRef Control As System.Windows.Forms.IWin32Window)
        mGlob.ShowTip(infotip, "No Profiles found. Click Scan Profile Manager in the toolbar to create new profile", Control, "NTFS Security Manager", ToolTipIcon.Info)
    End Sub
End Class
End Namespace
