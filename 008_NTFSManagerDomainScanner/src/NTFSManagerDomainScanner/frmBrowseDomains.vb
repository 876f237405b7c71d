' Lets the user pick one or more domains from a checkbox tree and returns the choice through
' DialogResult. On Refresh the tree is rebuilt under a single "Enterprise" root, from Active
' Directory through ADConnectionManager or from the browser-service list of a ScanProfile,
' depending on which radio button is checked. Checking a node pushes its state down to its
' descendants with SetChildNodes and recomputes every ancestor with SetParentNode, while
' AfterCheck keeps the OK button enabled only while some node is checked. The key and mouse
' handlers share bKeyHandled, so a keystroke the helper reports as handled makes the next node
' click skip its propagation once.
Imports NTFSManagerCommon
Imports ShareSelection
Imports System.DirectoryServices
Namespace NTFSManagerDomainScanner
''' <summary>
''' Browse domains form 
''' To load the domains in network
''' </summary>
Public Class frmBrowseDomains

#Region "Constant"

    ''' <summary>
    ''' Passed as the source identifier with every log entry this form writes, together with the
    ''' name of the failing method.
    ''' </summary>
    Const strFormID As String = "DomScanner-frmBrowseDomains"

#End Region

#Region "Variables"

    Private mReportCriteria As New DomainProfile
    ''' <summary>
    ''' Supplies the domain list for the browser-service source in LoadDomainsToTree.
    ''' </summary>
    Private mScanProfile As New ScanProfile
    ''' <summary>
    ''' Written by the KeyDown handler and read and cleared by NodeMouseClick; while it is True the
    ''' next node click does no propagation and only resets the flag.
    ''' </summary>
    Dim bKeyHandled As Boolean = False
    ''' <summary>
    ''' Backing store for PreSelctedDomainList; the setter replaces the list reference rather than
    ''' copying its items.
    ''' </summary>
    Private mPreSelectedDomainList As New List(Of String)
#End Region

#Region "Property"

    Public Property CurrentMode As DomainProfile.DomainProfileCreationDispositionEnum

    Public Property CurrentScanType As DomainProfile.DomainProfileScanTypeEnum

    Public Property PreSelctedDomainList As List(Of String)
        Get
            Return mPreSelectedDomainList
        End Get
        Set(ByVal value As List(Of String))
            mPreSelectedDomainList = value
        End Set
    End Property

    Friend Property StatusText As String

    ''' <summary>
    ''' Target of every log write in this form; the On Error handlers skip logging when it is empty,
    ''' but the Try/Catch handlers pass it as it stands.
    ''' </summary>
    Friend Property LogFilePath As String

#End Region

#Region "Process"

    Private Sub tsFindToolbar_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles DomainsToolStrip.ItemClicked

    End Sub

    Private Sub frmBrowseDomains_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
    End Sub

    Private Sub frmBrowseDomains_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
        Catch ex As Exception
            ScanUtilities.WriteToLogFile(LogFilePath, Err().Number, Err.Description, strFormID, "frmBrowseDomains_Load", "")
        End Try
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Rebuilds the tree from Active Directory, and only while the ADSI radio button is checked;
    ''' otherwise the tree is left untouched.
    ''' </summary>
    Private Sub LoadDomainsToTreeForAD(ByRef trvDomains As TreeView)
        On Error GoTo ErrorHandler
        Dim trvParentNode As TreeNode
        Dim domains As New List(Of String)
        Dim strDomain As String
        Dim trvEnterpriseNode As TreeNode = Nothing
        trvParentNode = Nothing
        If AdsiRadioButton.Checked Then

            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' Freezes redrawing of the form while the nodes are cleared and re-added; the
            ' ExitHandler releases it with 0 on both the normal and the error path.
            NTFSManagerCommon.mGlob.LockWindowUpdate(Me.Handle.ToInt32())

            trvDomains.Nodes.Clear()
            trvDomains.ImageList = img16by16
            ' Nodes(0) used below is this root, because the collection was cleared just before it
            ' was added.
            trvEnterpriseNode = trvDomains.Nodes.Add("", "Enterprise", "net", "net")
            If ADConnectionManager.GetDomainsADForScanProfile(domains, True) Then
                For Each strDomain In domains
                    ' Each domain is keyed by its lower-case name and shown in upper case, e.g.
                    ' "Corp.Local" gets key "corp.local" and text "CORP.LOCAL".
                    trvParentNode = trvEnterpriseNode.Nodes.Add(LCase(strDomain), UCase(strDomain), "", "")
                Next
                trvDomains.Nodes(0).Expand()
                trvDomains.Nodes(0).ForeColor = System.Drawing.SystemColors.Highlight
            End If

        End If

' Reached by falling through or through Resume, so the window lock and the wait cursor are always
' undone; On Error Resume Next keeps a failure here from looping back into the ErrorHandler.
ExitHandler:
        On Error Resume Next
        NTFSManagerCommon.mGlob.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
        Exit Sub
ErrorHandler:
        If Not NTFSManagerCommon.mGlob.ISEmpty(LogFilePath) Then
            ScanUtilities.WriteToLogFile(LogFilePath, Err().Number, Err.Description, strFormID, "LoadDomainsToTreeForAD", Nothing)
        End If
        Resume ExitHandler

    End Sub

    ''' <summary>
    ''' Rebuilds the tree from the ScanProfile domain list, and only while the browser-service radio
    ''' button is checked.
    ''' </summary>
    Private Sub LoadDomainsToTree(ByRef trvDomains As TreeView)
        On Error GoTo ErrorHandler
        Dim trvParentNode As TreeNode
        Dim i As Integer
        Dim numDomains As Integer
        Dim trvEnterpriseNode As TreeNode
        Dim strDomain As String
        Dim domains As Object
        Dim intTotalNumDomains As Object
        domains = Nothing
        intTotalNumDomains = Nothing
        trvEnterpriseNode = Nothing
        trvParentNode = Nothing
        If BrowserServiceRadioButton.Checked Then

            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            NTFSManagerCommon.mGlob.LockWindowUpdate(Me.Handle.ToInt32())

            trvDomains.Nodes.Clear()
            trvDomains.ImageList = img16by16
            trvEnterpriseNode = trvDomains.Nodes.Add("", "Enterprise", "net", "net")
            ' GetDomains fills domains with an indexable list and intTotalNumDomains with its
            ' count, both late-bound as Object.
            If mScanProfile.GetDomains(domains, intTotalNumDomains) Then
                If Not IsNothing(domains) Then
                    ' The count becomes the last index: a count of 3 walks indices 0 to 2, and a
                    ' count of 0 gives -1 so the loop body never runs.
                    numDomains = intTotalNumDomains - 1
                    For i = 0 To numDomains
                        strDomain = domains(i)
                        trvParentNode = trvEnterpriseNode.Nodes.Add(LCase(strDomain), UCase(strDomain), "", "")
                    Next
                    trvDomains.Nodes(0).Expand()
                    trvDomains.Nodes(0).ForeColor = System.Drawing.SystemColors.Highlight
                End If
            End If
        End If
ExitHandler:
        On Error Resume Next
        NTFSManagerCommon.mGlob.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
        ' Drops the late-bound list reference once the tree has been filled or the load has
        ' failed.
        If Not IsNothing(domains) Then
            domains = Nothing
        End If
        Exit Sub
ErrorHandler:
        If Not NTFSManagerCommon.mGlob.ISEmpty(LogFilePath) Then
            ScanUtilities.WriteToLogFile(LogFilePath, Err().Number, Err.Description, strFormID, "LoadDomainsToTree", Nothing)
        End If
        Resume ExitHandler


    End Sub

#End Region

    Private Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RefreshButton.Click
        Try
            ' Each radio button has its own loader; when neither is checked nothing is reloaded.
            If AdsiRadioButton.Checked Then
                LoadDomainsToTreeForAD(DomainsTreeView)
            ElseIf BrowserServiceRadioButton.Checked Then
                LoadDomainsToTree(DomainsTreeView)
            End If
        Catch ex As Exception
            ScanUtilities.WriteToLogFile(LogFilePath, Err().Number, Err.Description, strFormID, "cmdRefresh_Click", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Handles both radio buttons, so the domain toolbar, which holds the add-domain button, is
    ''' usable only in ADSI mode.
    ''' </summary>
    Private Sub optADSI_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AdsiRadioButton.CheckedChanged, BrowserServiceRadioButton.CheckedChanged
        Try
            If AdsiRadioButton.Checked Then
                DomainsToolStrip.Enabled = True

            Else
                DomainsToolStrip.Enabled = False
            End If
        Catch ex As Exception
            ScanUtilities.WriteToLogFile(LogFilePath, Err().Number, Err.Description, strFormID, "optADSI_CheckedChanged", Nothing)
        End Try
    End Sub

    Private Sub tsbAddDomain_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddDomainButton.Click

        Try
            If AdsiRadioButton.Checked Then
                ' The tree is reloaded only when the forest enumeration reports success.
                If (ADConnectionManager.EnumerateDomainsInForest()) Then
                    Call LoadDomainsToTreeForAD(DomainsTreeView)
                End If
            End If

        Catch ex As Exception
            ScanUtilities.WriteToLogFile(LogFilePath, Err().Number, Err.Description, strFormID, "tsbAddDomain_Click", Nothing)
        End Try
    End Sub

    Private Sub trvDomains_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles DomainsTreeView.AfterCheck
        ' Runs for every Checked change, including those made by the propagation helpers, so the
        ' OK button follows each change.
        OkButton.Enabled = CheckTreeViewForSelection(DomainsTreeView)
    End Sub

    Private Sub trvDomains_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DomainsTreeView.KeyDown
        Dim intKeyCode As Short
        Dim intShift As Short
        Dim trvNode As TreeNode
        intKeyCode = CShort(e.KeyCode)
        ' The modifier flags sit above the low 16 bits of KeyData, so dividing by 65536 yields
        ' Shift as 1, Control as 2 and Alt as 4.
        intShift = CShort(e.KeyData \ 65536)
        bKeyHandled = False
        If Not DomainsTreeView.SelectedNode Is Nothing Then
            If DomainsTreeView.SelectedNode.ImageKey <> "Report" Then
                ' The helper decides whether this key is one that should not toggle the node; its
                ' answer is also kept for the next NodeMouseClick.
                bKeyHandled = NTFSManagerCommon.mGlob.IgnoreKeyboardInputForNodeSelection(intKeyCode)
                If Not bKeyHandled Then
                    intKeyCode = 0
                    trvNode = DomainsTreeView.SelectedNode
                    ' Flips the check for the moment, so the propagation below works from the
                    ' state the node is about to take.
                    trvNode.Checked = IIf(trvNode.Checked, False, True)
                    If trvNode.GetNodeCount(False) = 0 Then
                        ' A leaf only affects its ancestors, so just the parent chain is
                        ' recomputed.
                        SetParentNode(trvNode)
                    Else
                        SetChildNodes(trvNode, (trvNode.Checked))
                        If Not trvNode.Parent Is Nothing Then
                            SetParentNode(trvNode)
                        End If
                    End If
                    ' Restores the node's own check state after propagation; its children and
                    ' ancestors keep the values computed from the flipped state.
                    trvNode.Checked = IIf(trvNode.Checked, False, True)
                End If
            End If
        End If
    End Sub

    Private Sub trvDomains_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles DomainsTreeView.NodeMouseClick
        Dim intNumAffectedChildren As Short
        Dim SelNode As TreeNode = e.Node

        If bKeyHandled Then
            bKeyHandled = False
        Else
            ' Nodes with the "Report" image take no part in check propagation; clicking one only
            ' focuses the tree and selects the node.
            If SelNode.ImageKey <> "Report" Then
                If SelNode.GetNodeCount(False) = 0 Then
                    SetParentNode(SelNode)
                Else
                    intNumAffectedChildren = SetChildNodes(SelNode, (SelNode.Checked))
                    If Not SelNode.Parent Is Nothing Then SetParentNode(SelNode)
                End If

            Else
                DomainsTreeView.Focus()
                DomainsTreeView.SelectedNode = SelNode
            End If
        End If

    End Sub

    ''' <summary>
    ''' Walks from the direct parent up to the root, checking each ancestor only when all of its
    ''' direct children are checked, e.g. a parent with three children of which two are checked ends
    ''' up unchecked.
    ''' </summary>
    Public Sub SetParentNode(ByRef ANode As TreeNode)
        Dim parNode As TreeNode
        If ANode.Parent Is Nothing Then
            Exit Sub
        Else
            If ANode.Checked = True And ANode.Checked = False Then GoTo ENDFunc

            parNode = ANode.Parent
            Do
                ' GetChildSelCount can be called here because parNode always has at least one
                ' child, the node the walk came from.
                If parNode.GetNodeCount(False) = CInt(GetChildSelCount(parNode)) Then
                    parNode.Checked = True
                Else
                    parNode.Checked = False
                End If
                parNode = parNode.Parent
            Loop Until parNode Is Nothing

        End If
ENDFunc:
    End Sub

    ''' <summary>
    ''' Sets every node up to three levels below ANode to blnCheck and returns how many actually
    ''' changed; nodes deeper than that are not visited. For example, with blnCheck True and three
    ''' children, one of them already checked, the result is 2.
    ''' </summary>
    Public Function SetChildNodes(ByRef ANode As TreeNode, ByRef blnCheck As Boolean) As Short
        Dim ChildNode As TreeNode
        Dim GrandChildNode As TreeNode
        Dim SelNode As TreeNode
        Dim intNumChanges As Short
        SelNode = ANode.FirstNode
        Do While Not SelNode Is Nothing
            If SelNode.GetNodeCount(False) > 0 Then
                If SelNode.Checked = True Or SelNode.Checked = False Then
                    ' Counts the node only when its state differs from the target, so nodes
                    ' already in that state do not add to the result.
                    If SelNode.Checked <> IIf(blnCheck = True, True, False) Then intNumChanges += 1
                    SelNode.Checked = CBool(IIf(blnCheck = True, True, False))
                End If

                GrandChildNode = SelNode.FirstNode
                Do While Not GrandChildNode Is Nothing
                    If GrandChildNode.Checked = True Or GrandChildNode.Checked = False Then
                        If GrandChildNode.Checked <> IIf(blnCheck = True, True, False) Then intNumChanges += 1
                        GrandChildNode.Checked = CBool(IIf(blnCheck = True, True, False))
                    End If
                    If GrandChildNode.GetNodeCount(False) > 0 Then
                        ChildNode = GrandChildNode.FirstNode
                        Do While Not ChildNode Is Nothing
                            If ChildNode.Checked = True Or ChildNode.Checked = False Then
                                If ChildNode.Checked <> IIf(blnCheck = True, True, False) Then intNumChanges += 1
                                ChildNode.Checked = CBool(IIf(blnCheck = True, True, False))
                            End If
                            ChildNode = ChildNode.NextNode
                        Loop
                    Else
                        If GrandChildNode.Checked = True Or GrandChildNode.Checked = False Then
                            If GrandChildNode.Checked <> IIf(blnCheck = True, True, False) Then intNumChanges += 1
                            GrandChildNode.Checked = CBool(IIf(blnCheck = True, True, False))
                        End If
                    End If
                    GrandChildNode = GrandChildNode.NextNode
                Loop

            Else
                If SelNode.Checked = True Or SelNode.Checked = False Then
                    If SelNode.Checked <> IIf(blnCheck = True, True, False) Then intNumChanges += 1
                    SelNode.Checked = CBool(IIf(blnCheck = True, True, False))
                End If
            End If
            SelNode = SelNode.NextNode
        Loop
        Return intNumChanges
    End Function

    ''' <summary>
    ''' Counts the direct children of ANode that are checked; ANode must have at least one child, as
    ''' the loop reads FirstNode before testing it for Nothing.
    ''' </summary>
    Public Function GetChildSelCount(ByRef ANode As TreeNode) As Short
        Dim ChildNode As TreeNode
        Dim intNumSelChildren As Short
        ChildNode = ANode.FirstNode
        Do
            If ChildNode.Checked Then intNumSelChildren += 1
            ChildNode = ChildNode.NextNode
        Loop Until ChildNode Is Nothing
        Return intNumSelChildren
    End Function

    ''' <summary>
    ''' Returns True as soon as any node at any depth is checked and False for an empty tree; the OK
    ''' button state and the OK click both depend on it.
    ''' </summary>
    Private Function CheckTreeViewForSelection(ByRef TV As TreeView) As Boolean
        Dim tn As TreeNode
        Dim selectionMade As Boolean = False

        For Each tn In TV.Nodes
            If tn.Checked Then
                selectionMade = True
                GoTo Function_Exit
            End If
            ' Searches the subtree below this root depth first and stops at the first checked node
            ' it finds.
            NodeShouldBeSelected(tn, selectionMade)
            If selectionMade Then GoTo Function_Exit
        Next

Function_Exit:

        Return selectionMade

    End Function

    ' Recursively checks the passed node for a checked status, then checks all its subnodes.
    ' Exits once a checked node is found.
    Private Sub NodeShouldBeSelected(ByVal pn As TreeNode, ByRef selectionMade As Boolean)
        Dim tn As TreeNode

        If pn.Checked = True Then
            selectionMade = True
            Exit Sub
        End If
        For Each tn In pn.Nodes
            NodeShouldBeSelected(tn, selectionMade)
            If selectionMade Then
                Exit Sub
            End If
        Next
    End Sub


    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click

        ' Checked again here, so the dialog closes with OK only when at least one node is checked.
        If CheckTreeViewForSelection(DomainsTreeView) Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show("Select at least one domain", "Domain Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

End Class
End Namespace
