' Lets the user tick reports in a checked list and copies the ticked ones into a destination tree.
' The caller sets gSourceTree and gApplyToReportsTree before the form is activated. On its first
' activation the form lists report nodes from the source tree, keeps each node in SourceNodes, and
' ticks the items whose text already appears in the destination tree. OK rebuilds the destination
' tree from the ticked items, keyed by the source node names; Cancel only closes the form.
Imports Microsoft.VisualBasic.Compatibility.VB6

Namespace ReportScheduling
Friend Class SelectReportsForm
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Set on the first activation so later Activated events don't rebuild the list and lose the
	''' user's ticks; Load resets it to False.
	''' </summary>
	Dim Loading As Boolean
	Dim SourceNodes As New System.Collections.Generic.List(Of TreeNode)
	Public gSourceTree As Object
	Public gApplyToReportsTree As Object
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		
		Me.Close()
		
	End Sub
	
	Private Sub cmdClearAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClearAll.Click
		DomainTreeHelpers.SetSelected(lstReports, False)
		
		If lstReports.Items.Count > 0 Then
			lstReports.SelectedIndex = 0
		End If
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		' The destination is cleared even when nothing is ticked, so OK with no ticks leaves it
		' empty.
		gApplyToReportsTree.Nodes.Clear()
		
		If lstReports.CheckedIndices.Count <> 0 Then
			AddChildTree(gApplyToReportsTree)
		End If
		Me.Close()
		
	End Sub
	
	Private Sub AddChildTree(ByRef destTree As Object)
        Dim key As String
        For tmp_Index As Short = 0 To lstReports.Items.Count - 1 Step 1
            If lstReports.GetItemChecked(tmp_Index) = True Then
                ' The item data indexes SourceNodes, so the source node's Name becomes the new
                ' node's key and the list text becomes its label.
                key = SourceNodes(GetItemData(lstReports, tmp_Index)).Name
                destTree.Nodes.Add(key, lstReports.Items(tmp_Index).ToString())
            End If
        Next
	End Sub
	
	Private Sub cmdSelectAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSelectAll.Click
		DomainTreeHelpers.SetSelected(lstReports, True)
		
		If lstReports.Items.Count > 0 Then
			lstReports.SelectedIndex = 0
		End If
	End Sub
	
	Private Sub frmApplyTo_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
		If Loading = True Then
			Exit Sub
		End If
		
		Loading = True
		
		lstReports.Items.Clear()
		SourceNodes.Clear()
		
		' If the first root has children, each root in its sibling chain contributes its children
		' to the list; otherwise the roots themselves are listed.
		If gSourceTree.Nodes(0).GetNodeCount(False) > 0 Then
            Dim tmpNode As TreeNode
            tmpNode = gSourceTree.Nodes(0)
            Do While Not (tmpNode Is Nothing)
                AddChildNodes(tmpNode.FirstNode)
                tmpNode = tmpNode.NextNode
            Loop
		Else
			AddChildNodes(gSourceTree.Nodes(0))
		End If
		
		RefreshGroupTree(gApplyToReportsTree)
		
	End Sub
	
	
	Private Sub frmApplyTo_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
		Loading = False
		
	End Sub
	
	
	Private Sub RefreshGroupTree(ByRef parentTree As Object)
		Dim index As Short
        For index = 0 To parentTree.Nodes.Count - 1
            For itemIndex As Short = 0 To lstReports.Items.Count - 1 Step 1
                ' Matching is by text, so when names repeat, only the first list item with that
                ' text is ticked.
                If parentTree.Nodes(index).Text = lstReports.Items(itemIndex).ToString() Then
                    lstReports.SetItemChecked(itemIndex, True)
                    Exit For
                End If
            Next
        Next
	End Sub
	
	Private Sub AddChildNodes(ByVal node As Object)
		Dim itemIndex As Integer
		
		Dim rFirstChildNode As TreeNode = node
		
		Do While Not (rFirstChildNode Is Nothing)
			itemIndex = lstReports.Items.Add(rFirstChildNode.Text)
			' Item data holds the node's position in SourceNodes, which AddChildTree uses to
			' find the source node.
			SetItemData(lstReports, itemIndex, SourceNodes.Count)
			SourceNodes.Add(rFirstChildNode)
			
			rFirstChildNode = rFirstChildNode.NextNode
		Loop 
	End Sub
End Class
End Namespace
