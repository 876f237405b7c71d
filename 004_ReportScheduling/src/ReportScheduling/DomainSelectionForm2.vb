Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.PowerPacks
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSManagerCommon

Namespace ReportScheduling
''' <summary>
''' Evaluation dialog. The tree shows domains with their computers, and OK succeeds only when
''' exactly three computer nodes are checked and saved. Cancel ends the whole application.
''' </summary>
Friend Class DomainSelectionForm2
	Inherits System.Windows.Forms.Form
	'   Name          : DomainSelectionForm2
	'   Purpose       : In the evaluation version of NTFSSecurityManager, the form lets
	'                   the user select the computers of the listed domains which are
	'                   later used for evaluating the application.
	'   Creation Date : 14/MARCH/2009
	'------------------------------------------------------------------------
	
	Private DomainSelectionFormObject As DomainSelectionInfo
	
	Private Const ModuleName As String = "NTFSMANAGER-Main-frmAppEvalDomainSelection" 'Module Level String variable
	
	
	'LOCAL CONSTANTS
	Private Const INII_Default As Short = - 1
	Private Const kstrDomainsComboDefault As String = "---Select a domain---" 'Combo box default string variable
	Private Const kstrDomainsfound As String = "---No domain found---" 'Combo box default Not found string variable
	Private Const kstrChooseDomain As String = "This evaluation version of NTFSSecurityManager generates reports for a single domain only. Select a domain from the drop-down list for evaluating the application."
	
	'DEFAULT VALUES FOR ARGUMENTS AND LOCAL VARIABLES
	Private mActivated As Boolean
	Private mRightClick As Boolean
	
	'------------------------------------------------------------------------
	' Method        : DomainSelectionObject
	' Purpose       : Sets the object that receives the result of the dialog.
	'------------------------------------------------------------------------
	
	Public WriteOnly Property DomainSelectionObject() As Object
		Set(ByVal Value As Object)
			' With Option Strict Off this is a late conversion, so a value that is not a
			' clsADOGetDomains fails here at run time, not at compile time.
			DomainSelectionFormObject = Value
		End Set
	End Property
	
	Private Sub chkAllADDomains_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Call SetEnableStatuOptions()
	End Sub
	
	'------------------------------------------------------------------------
	' Method        : cmdCancel_Click
	' Purpose       : Cancel is chosen.  Mark the dialog as cancelled and quit.
	'------------------------------------------------------------------------
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		
		'Canceling the dialog box - Initialize the DialogCancelled to True
		If Not (DomainSelectionFormObject Is Nothing) Then
			DomainSelectionFormObject.IsDialogCanceled = True
		End If
		' Close alone is not enough here, because Application.Exit then ends the whole application
		' on cancel.
		Me.Close()
		System.Windows.Forms.Application.Exit()
	End Sub
	
	'------------------------------------------------------------------------
	' Method        : cmdOK_Click
	' Purpose       : OK is clicked.  Evaluate the selected computers.
	'------------------------------------------------------------------------
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim str_SelectedDomain As String = String.Empty
		
		Call EvalSelection()
		
	End Sub
	
	Public Sub EvalSelection()
		Dim StrGet As String = String.Empty
		
		' The list is cleared first so a second OK click does not add to the names from an earlier
		' attempt.
		NTFSManagerCommon.EvalComputers.Clear()
		Call CollectSelectedEvalServers()
		
		' Exactly three are required. The count is of distinct computer names, because
		' AddSelecetedPermisisonstoDictionary skips a name already present.
		If NTFSManagerCommon.EvalComputers.Count = 3 Then
			' DefaultButton2 makes No the default, so pressing Enter does not confirm the choice.
			If MsgBox("This evaluation version of NTFS Security Manager generates reports for three computers only. The computers you select now will be used by this application for evaluation purposes." & vbCrLf & vbCrLf & "Do you wish to select " & mGlob.Quotes(DomainTreeHelpers.MakeFormattedEvalServerName()) & " computers for evaluating NTFS Security Manager?", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "NTFS Security Manager") = MsgBoxResult.Yes Then
				If Not (NTFSManagerCommon.EvalComputers Is Nothing) Then
					If DomainTreeHelpers.SaveEvaluationComputersName(NTFSManagerCommon.EvalComputers) Then
                        ' The flag is set before Close so whoever reads the object sees the choice
                        ' as confirmed.
                        DomainSelectionFormObject.IsDialogCanceled = False
						Me.Close()
					Else
						' The dialog stays open on a failed save, so the user can press OK again.
						MsgBox("An error occurred saving your settings.", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "NTFS Security Manager")
					End If
				End If
			End If
		Else
			' This is shown for any count other than three, including zero and more than three.
			MsgBox("This evaluation version of NTFS Security Manager generates reports for three computers only.", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Information, "NTFS Security Manager")
		End If
		
	End Sub
	Private Sub cmdRefreshDomains_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRefreshDomains.Click
		
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        mGlob.LockWindowUpdate(Me.Handle.ToInt32)
		' IIf evaluates both branches, so both the list-file path and the connection name are
		' built every time. Access uses the .lst file path. Otherwise the name is
		' "NTFSSecurityManager-" followed by the computer name.
		Call DomainTreeHelpers.GetDomainList(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name), True)
		LoadAllDomains(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name))
		
        ' Passing 0 releases the lock taken above. Drawing stays frozen until this call.
        mGlob.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		
	End Sub
	
	'------------------------------------------------------------------------
	' Method        : Form_Activate
	' Purpose       : Called whenever this form is activated.
	'                 The tree view is filled with the domains the first time.
	'------------------------------------------------------------------------
	Private Sub frmAppEvalDomainSelection_Activated(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
		'Handle Errors.
        On Error GoTo frmAppEvalDomainSelectionForm_Activate_Err
		
        ' The tree is filled only on the first activation. The flag is set before the fill, so an
        ' activation raised while filling does not fill it again.
        If Not mActivated Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            mActivated = True
            ' This paints the form before LockWindowUpdate freezes drawing for the fill.
            Me.Refresh()
            mGlob.LockWindowUpdate(Me.Handle.ToInt32)

            DomainTreeHelpers.FillTreeWithDomainsEX(Me.DomainTree, False, False, "computers", False)
        End If

        ' This runs on every activation, so OK always reflects the check boxes as they are now.
        Call SetEnableStatuOptions()

' Both the normal path and the error path end here, so the window-update lock and the wait cursor
' are always released.
frmAppEvalDomainSelectionForm_Activate_Exit:
        On Error Resume Next
        mGlob.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		
		Exit Sub
		
frmAppEvalDomainSelectionForm_Activate_Err: 
		Call mGlob.WriteToLog(Err.Number, Err.Description, ModuleName, "frmAppEvalDomainSelectionForm_Activate")
		Resume frmAppEvalDomainSelectionForm_Activate_Exit
	End Sub
	
	'------------------------------------------------------------------------
	' Method        : Form_Load
	' Purpose       : Sets the banner text and resets the activation flag.
	'------------------------------------------------------------------------
	Private Sub frmAppEvalDomainSelection_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		lblBanner.Text = kstrChooseDomain
		mActivated = False
		
	End Sub
	
	'-----------------------------------------------------------------------------
	' Method        : LoadAllDomains
	' Purpose       : Opens the domain table of the main domain list database
	'-----------------------------------------------------------------------------
	'The .lst file is assumed to exist everytime since this should be populated
	'during setup.
	Private Sub LoadAllDomains(ByVal StringToOpen As String)
		
        'Handle errors
        On Error GoTo LoadAllDomains_Err
		
		Dim dbDomains As Object
		Dim rsDomains As Object
		
		Dim DomnCreated As Boolean
		Dim RecOpen As Boolean
		Dim StrQuery As String
		
		DomnCreated = False
		RecOpen = False
		
		StrQuery = String.Empty
		
		Dim StrMDom As Object
		StrMDom = String.Empty
		If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
			' For SQL Server this is written straight in front of the table name, for example
			' "[MainDBtblDomains]".
			StrMDom = "MainDB"
		End If
		
		If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
			'Create the Connection Objects
			dbDomains = CreateObject("ADODB.Connection", "")
			rsDomains = CreateObject("ADODB.Recordset", "")
			
			DomnCreated = mGlob.OpenConnection(dbDomains, mGlob.CurrentPath("NTFSManagerMain.lst", True))
			
			If DomnCreated = True Then
				' The enumeration mode picks the table: tblDomains for BrowserService, otherwise
				' tblADDomains.
				If (ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService) Then
					RecOpen = mGlob.OpenRecordSet(rsDomains, "Select * from [tblDomains]", dbDomains, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
				Else
					RecOpen = mGlob.OpenRecordSet(rsDomains, "Select * from [tblADDomains]", dbDomains, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
				End If
				
			End If
		Else
			If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
				DomnCreated = mGlob.OpenDBConnectionEx(dbDomains, "NTFSSecurityManager-" & My.Computer.Name)
				If DomnCreated = True Then
					If (ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService) Then
						RecOpen = mGlob.OpenRecordsetEx(dbDomains, rsDomains, "Select * from [" & StrMDom & "tblDomains]")
					Else
						RecOpen = mGlob.OpenRecordsetEx(dbDomains, rsDomains, "Select * from [" & StrMDom & "tblADDomains]")
					End If
				End If
			End If
		End If
		
		If DomnCreated = True Then
			If RecOpen = True Then
			End If
		End If
		
' This also runs after an error, so the recordset and the connection are closed on every path.
LoadAllDomains_Exit:
        'Close our connection
        mGlob.CloseRecordset(rsDomains, True)
        mGlob.CloseConnection(dbDomains)
        
        Exit Sub

LoadAllDomains_Err:
        Call mGlob.WriteToLog(Err.Number, Err.Description, ModuleName, "LoadAllDomains")
        Resume LoadAllDomains_Exit
    End Sub
	
	
	
	'------------------------------------------------------------------------
	' Method        : SetEnableStatusOptions
	' Purpose       : Used to figure out whether the user has checked at least
	'                 one node.  If not, the ok button must be disabled.
	'------------------------------------------------------------------------
	Private Sub SetEnableStatuOptions()
		
		' OK is enabled as soon as any node is checked. The three-computer rule is enforced only
		' in EvalSelection.
		cmdOK.Enabled = AtleastOneCheckBoxChecked(DomainTree)
		
	End Sub
	
	'------------------------------------------------------------------------
	' Methods       : AtleastOneCheckBoxChecked, NodeChecked
	' Purpose       : Used to figure out whether the user has checked at least a single
	'                  computer in the treeview.  If user did not check even a single computer
	'                  the ok button must be disabled.
	'Called From    : SetEnableStatuOptions(),
	'------------------------------------------------------------------------
	Private Function AtleastOneCheckBoxChecked(ByRef Control As Object) As Boolean
		
		Dim bCheckBox As Boolean
		Dim Node As System.Windows.Forms.TreeNode
		
		bCheckBox = False
		
        ' Loop through the top level nodes of the tree
		For Each Node In Control.nodes
			
			If Node.Checked = True Then
				bCheckBox = True
				Exit For
			Else
				NodeChecked(Node, bCheckBox)
				If bCheckBox = True Then
					Exit For
				End If
			End If
			
		Next Node

        AtleastOneCheckBoxChecked = bCheckBox

    End Function

    ''' <summary>
    ''' This is a depth-first search that stops at the first checked node. The ByRef flag carries
    ''' the result back up through the recursion.
    ''' </summary>
    Private Sub NodeChecked(ByVal Node As System.Windows.Forms.TreeNode, ByRef bCheckBox As Boolean)

        Dim ChildNode As System.Windows.Forms.TreeNode

        If Node.Checked Then
            bCheckBox = True
            Exit Sub
        Else
            'Child Node Iteration starts here
            For Each ChildNode In Node.Nodes
                'Call the same procedure, if the child node object is valid
                NodeChecked(ChildNode, bCheckBox)
                If bCheckBox = True Then
                    Exit Sub
                End If
            Next ChildNode
        End If

    End Sub

    Private Sub AddSelectedDomainsToTreeView(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles DomainTree.AfterExpand

        Dim ClickedNodeAt As TreeNode

        ClickedNodeAt = e.Node
        My.Forms.MainForm.MessageLabel.Text = "Searching servers in '" & ClickedNodeAt.Text & "' domain..."

        ' Computers are filled only while the first child carries the "torch" image key.
        If ClickedNodeAt.FirstNode.ImageKey = "torch" Then

            'Fill the nodes of the selected domains here
            DomainTreeHelpers.FillTreeWithComputersEX(DomainTree, ClickedNodeAt, False, "greencomputer", "", True)

        End If

        ' Pending messages are processed before the status text is cleared.
        Application.DoEvents()
        My.Forms.MainForm.MessageLabel.Text = ""

        'Go Check or uncheck all the children nodes too.
        If ClickedNodeAt.Checked Then

            If (ClickedNodeAt.Checked = True) Or (ClickedNodeAt.Checked = False) Then
                ' Set RightClick to false
                mRightClick = False

                ClickedNodeAt.Checked = IIf(ClickedNodeAt.Checked, False, True)
                ' mRightClick was cleared above, so the click handler does not return early.
                Call tvwEvalDomains_NodeMouseClick(DomainTree, New System.Windows.Forms.TreeNodeMouseClickEventArgs(ClickedNodeAt, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
            End If

        End If


    End Sub

    Private Sub tvwEvalDomains_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles DomainTree.KeyDown

        Dim KeyCode As Short = eventArgs.KeyCode
        ' This gives the modifier bits in VB6 form. Shift (&H10000) gives 1, Ctrl (&H20000) gives
        ' 2, and Shift+Ctrl gives 3.
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        'Ignore Keyboard Input
        mRightClick = mGlob.IgnoreKeyboardInputForNodeSelection(KeyCode)

        ' Keys that IgnoreKeyboardInputForNodeSelection reports as True leave the check state
        ' alone.
        If Not mRightClick Then
            KeyCode = 0

            ' The check state is flipped only while the click handler runs. Children and parents
            ' are set as if the node had been toggled, and the node itself is restored after.
            DomainTree.SelectedNode.Checked = IIf(DomainTree.SelectedNode.Checked, False, True)

            Call tvwEvalDomains_NodeMouseClick(DomainTree, New System.Windows.Forms.TreeNodeMouseClickEventArgs(DomainTree.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))

            DomainTree.SelectedNode.Checked = IIf(DomainTree.SelectedNode.Checked, False, True)

        End If

    End Sub
    Private Sub tvwEvalDomains_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles DomainTree.KeyPress

    End Sub

    Private Sub tvwEvalDomains_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles DomainTree.MouseDown

        ' MouseButtons values are divided down to VB6 codes. Left (&H100000) gives 1, Right
        ' (&H200000) gives 2, and Middle (&H400000) gives 4.
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim Y As Single = VB6.PixelsToTwipsY(eventArgs.Y)

        ' Determine if the user has right clicked on the item
        '... and set the module level global mRightClick to true
        mRightClick = (Button = VB6.MouseButtonConstants.RightButton)

    End Sub

    Private Sub tvwEvalDomains_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles DomainTree.NodeMouseClick

        Dim ClickedNodeAt As System.Windows.Forms.TreeNode
        Dim FlagChildSet As Short

        ClickedNodeAt = e.Node

        ' Errors raised by the tree helpers below are ignored, and the handler carries on to
        ' update OK.
        On Error Resume Next

        ' Return if the node was clicked with the right mouse button
        If mRightClick Then
            ' A right click neither selects the node nor changes any check state.
            Exit Sub
        Else
            DomainTree.SelectedNode = ClickedNodeAt
        End If

        ' A leaf only updates its parent chain. A node with children first passes its own state
        ' down to them.
        If ClickedNodeAt.GetNodeCount(False) = 0 Then
            ' The reason for calling this routine is for leaf nodes to 
            ' check/uncheck parent node check box if all/none leaf nodes are checked under it.
            Call DomainTreeHelpers.SetParentNode(ClickedNodeAt)
        Else
            FlagChildSet = DomainTreeHelpers.SetChildNodes(ClickedNodeAt, ClickedNodeAt.Checked)
            If Not ClickedNodeAt.Parent Is Nothing Then
                Call DomainTreeHelpers.SetParentNode(ClickedNodeAt)
            End If
        End If

        ' This re-evaluates OK after every propagated change.
        cmdOK.Enabled = AtleastOneCheckBoxChecked(DomainTree)

    End Sub

    Public Sub CollectSelectedEvalServers()

        Dim Node As System.Windows.Forms.TreeNode

        Try
            ' A checked node can be reached here and again inside SearchSubNodes. The ContainsKey
            ' test keeps each name only once.
            For Each Node In DomainTree.Nodes

                If Node.Checked Then
                    AddSelecetedPermisisonstoDictionary(Node)
                End If

                'Child Node Iteration starts here
                'Call the same procedure, if the child node object is valid
                Me.SearchSubNodes(Node)

            Next Node
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, ModuleName, "CollectSelectedEvalServers")
        End Try
    End Sub

    Public Sub AddSelecetedPermisisonstoDictionary(ByVal CurrentNode As TreeNode)

        Dim ImageKey As String = String.Empty
        Dim CheckedNodeText As String = String.Empty
        Dim DomainName As String = String.Empty

        Try
            ImageKey = CurrentNode.SelectedImageKey

            ' Only nodes whose SelectedImageKey is "greencomputer" count, in any letter case.
            ' Checked domain nodes add nothing themselves.
            If String.Equals("greencomputer", ImageKey, StringComparison.InvariantCultureIgnoreCase) Then
                CheckedNodeText = CurrentNode.Text
                If CurrentNode.Parent IsNot Nothing Then
                    ' A computer node without a parent is stored with an empty domain name.
                    DomainName = CurrentNode.Parent.Text
                End If

                ' The computer name is the key and the parent domain text is the value. If the
                ' same name is checked under two domains, the first one found is kept.
                If Not NTFSManagerCommon.EvalComputers.ContainsKey(CheckedNodeText) Then
                    NTFSManagerCommon.EvalComputers.Add(CheckedNodeText, DomainName)
                End If
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, ModuleName, "AddSelecetedPermisisonstoDictionary")
        End Try
    End Sub

    Public Sub SearchSubNodes(ByRef PresentNode As System.Windows.Forms.TreeNode)

        Try
            If PresentNode.Checked Then
                AddSelecetedPermisisonstoDictionary(PresentNode)
            End If

            'Child Node Iteration starts here
            If PresentNode.Nodes.Count > 0 Then
                Dim ChildNode As System.Windows.Forms.TreeNode
                For Each ChildNode In PresentNode.Nodes
                    If ChildNode.Checked Then
                        AddSelecetedPermisisonstoDictionary(ChildNode)
                    End If
                    'Call the same procedure, if the child node object is valid
                    Me.SearchSubNodes(ChildNode)
                Next ChildNode
            End If


        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, ModuleName, "SearchSubNodes")
        End Try

    End Sub

End Class
End Namespace
