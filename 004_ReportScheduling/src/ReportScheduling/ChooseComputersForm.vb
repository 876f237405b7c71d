' Runs a dialog for ticking domains or servers in an enterprise tree (tvwEnterprise), mirroring
' each tick as a keyed node in a second tree (SelectedTree). The caller sets the public fields
' before showing the form, above all GStr_SrcFrmName. That value decides how the tree is filled,
' which image keys count as ticked, whether a five-item limit applies, and whether OK writes
' anything back. Ticks toggle in tvwEnterprise_NodeMouseClick, which Space and Enter also reach.
' Domains are filled on expansion and re-marked from SelectedTree.
Namespace ReportScheduling

Friend Class ChooseComputersForm
    Inherits System.Windows.Forms.Form

    Public gstrTaskName As String
    ''' <summary>
    ''' Load, OK, AfterExpand and NodeMouseClick all branch on this name, so it must be set before
    ''' the form loads.
    ''' </summary>
    Public GStr_SrcFrmName As String
    ''' <summary>
    ''' A comma-separated list whose entries are either a domain or a domain\server pair.
    ''' </summary>
    Public GStr_DomLst As String
    Public GStrDomainName As String
    Public GBUnloadNow As Boolean

    ''' <summary>
    ''' Set by the arrow keys so that the next NodeMouseClick is ignored once and then cleared.
    ''' </summary>
    Dim GBCtrlDown As Boolean
    ''' <summary>
    ''' Counts ticks only in frmComparison0 mode, where MAX_SELECTION caps it.
    ''' </summary>
    Dim giSelCount As Short
    Const MAX_SELECTION As Short = 5
#Region "Form Load"
    Private Sub frmChooseComputers_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
        On Error Resume Next
        Dim strDomains() As String
        Select Case GStr_SrcFrmName

            Case "frmSchedule"
                DomainTreeHelpers.FillTreeWithDomainsEX(tvwEnterprise, False, True, "unchecked", False)
                Me.Text = "Select Domains/Servers for " & mGlob.Quotes(gstrTaskName)
                ' For example, "CORP,CORP\SRV1" adds keys "DCORP" and "DCORP\SRV1" to
                ' SelectedTree, but only the node DCORP is marked checked, because the second
                ' entry contains a backslash.
                If GStr_DomLst <> "" Then
                    strDomains = Split(GStr_DomLst, ",")
                    Dim iLoop As Short
                    For iLoop = 0 To UBound(strDomains)
                        SelectedTree.Nodes.Add("D" & strDomains(iLoop), "")
                        If (InStr(strDomains(iLoop), "\") = 0) Then
                            tvwEnterprise.Nodes.Item("D" & strDomains(iLoop)).ImageKey = "checked"
                        End If
                    Next iLoop
                End If
                Erase strDomains

            Case "frmSelectHosts"
                tvwEnterprise.ShowRootLines = True
                tvwEnterprise.ShowLines = True
                tvwEnterprise.ShowPlusMinus = True
                DomainTreeHelpers.FillTreeWithComputersEX(tvwEnterprise, Nothing, False, "uncheckednew", GStrDomainName, False)
                Me.Text = "Select Servers for " & mGlob.Quotes(GStrDomainName)
                Dim objFavouritesList As Object
                If GStr_SrcFrmName = "frmSelectHosts" Then
                    objFavouritesList = My.Forms.HostSelectionForm.lstFavourites
                End If
                Dim iLoop As Short
                ' For domain "CORP" and favourite "SRV1", this adds key "DCORP\SRV1".
                ' FillTreeWithComputersEX then looks for a tvwEnterprise node with that key to
                ' mark it.
                For iLoop = 0 To objFavouritesList.Items.Count - 1
                    SelectedTree.Nodes.Add("D" & GStrDomainName & "\" & objFavouritesList.Items(iLoop), "")
                Next iLoop
                FillTreeWithComputersEX()

        End Select
        tvwEnterprise.Nodes(0).Expand()
    End Sub
#End Region
#Region "Buttons"
    Private Sub OkButton_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles OkButton.Click
        On Error Resume Next
        Dim iLoop As Integer
        Dim objFavouritesList As Object
        Select Case GStr_SrcFrmName
            Case "frmSelectHosts"
                If GStr_SrcFrmName = "frmSelectHosts" Then
                    objFavouritesList = My.Forms.HostSelectionForm.lstFavourites
                End If
                With objFavouritesList
                    .Items.Clear()
                    For iLoop = 0 To SelectedTree.Nodes.Count - 1
                        ' This keeps the text after the first backslash, so "DCORP\SRV1" becomes
                        ' "SRV1". A name with no backslash gives InStr 0 and is kept whole, "D"
                        ' prefix included.
                        .Items.Add(Mid(SelectedTree.Nodes(iLoop).Name, InStr(SelectedTree.Nodes(iLoop).Name, "\") + 1))
                    Next iLoop
                End With
        End Select
        Me.Close()
    End Sub

    ''' <summary>
    ''' Cancel closes without touching the favourites list, so the selection made in this dialog is
    ''' discarded.
    ''' </summary>
    Private Sub cbnCancel_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cbnCancel.Click
        Me.Close()
    End Sub
#End Region
#Region "Tree Object"
    Public Sub tvwEnterprise_AfterExpand(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterExpand
        Dim Node As System.Windows.Forms.TreeNode
        Node = eventArgs.Node
        If Node.ImageKey = "net" Then
        ElseIf Node.FirstNode.ImageKey = "torch" Then
            My.Forms.MainForm.MessageLabel.Text = "Searching servers in '" & Node.Text & "' domain..."
            If GStr_SrcFrmName = "frmComparison1" Then
                DomainTreeHelpers.FillTreeWithComputersEX(tvwEnterprise, Node, False, "greencomputer", "", True)
            Else
                DomainTreeHelpers.FillTreeWithComputersEX(tvwEnterprise, Node, False, "uncheckednew", "", True)
            End If
            ' If the fill replaced the placeholder, servers already in SelectedTree are ticked
            ' again in the fresh nodes.
            If Node.FirstNode.ImageKey <> "torch" Then
                FillTreeWithComputersEX(Node)
            End If
            ' Pending window messages are processed so the status text is shown before it is
            ' cleared.
            System.Windows.Forms.Application.DoEvents()
            My.Forms.MainForm.MessageLabel.Text = ""
        End If
    End Sub
#End Region
#Region "Key Down"
    Private Sub tvwEnterprise_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwEnterprise.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        Select Case KeyCode
            ' Key codes 37 to 40 are the arrow keys; any other key clears the flag.
            Case 37 To 40
                GBCtrlDown = True
            Case Else
                GBCtrlDown = False
        End Select
    End Sub

    Private Sub tvwEnterprise_KeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles tvwEnterprise.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)

        'try to simulate a mouseclick
        On Error Resume Next
        ' Space or Enter clears the arrow flag first and then calls the click handler on the
        ' selected node, so the keyboard toggles a tick like a click does.
        If KeyAscii = 32 Or KeyAscii = 13 Then 'or return
            KeyAscii = 0
            GBCtrlDown = False
            tvwEnterprise_NodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
        End If
        ' Turning the character into Chr(0) and marking it handled stops the tree from processing
        ' the key itself.
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub
#End Region
#Region "NodeMouse Click"
    Private Sub tvwEnterprise_NodeMouseClick(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick
        Dim Node As System.Windows.Forms.TreeNode
        Node = eventArgs.Node
        On Error Resume Next
        If GBCtrlDown = True Then
            GBCtrlDown = False
            Exit Sub
        End If

        If Node.ImageKey = "uncheckednew" Then
            If GStr_SrcFrmName = "frmComparison0" Then
                ' With five servers already ticked, a sixth tick shows the message and leaves the
                ' node unticked and the count at 5.
                If Not (giSelCount < MAX_SELECTION) Then
                    MsgBox("Not More than " & MAX_SELECTION & " servers can be compared.", MsgBoxStyle.Information, "NTFS Security Manager")
                    Exit Sub
                End If
                giSelCount = giSelCount + 1
            End If
            Node.ImageKey = "checkednew"
            Node.SelectedImageKey = "checkednew"
            ' A node with no Name is keyed as "D" plus its text, and the removal below builds the
            ' same key to find it again.
            If Node.Name = "" Then
                SelectedTree.Nodes.Add("D" & Node.Text, Node.Text)
            Else
                SelectedTree.Nodes.Add(Node.Name, Node.Name)
            End If
        Else
            If Node.ImageKey = "checkednew" Then
                Node.ImageKey = "uncheckednew"
                Node.SelectedImageKey = "uncheckednew"
                If GStr_SrcFrmName = "frmComparison0" Then
                    giSelCount = giSelCount - 1
                End If
                SelectedTree.Nodes.RemoveAt(SelectedTree.Nodes.Item(IIf(Node.Name <> "", Node.Name, "D" & Node.Text)).Index)
            End If
        End If
    End Sub
#End Region
#Region "Fill Tree With Computers"
    ''' <summary>
    ''' Walks SelectedTree from its first node across its siblings. Each key containing the node's
    ''' text plus a backslash gets its matching tvwEnterprise node, searched at all levels, set to
    ''' "checkednew". For Node.Text "CORP", key "DCORP\SRV1" matches. Only ImageKey changes here,
    ''' not SelectedImageKey.
    ''' </summary>
    Private Sub FillTreeWithComputersEX(Optional ByRef Node As System.Windows.Forms.TreeNode = Nothing)
        On Error Resume Next
        If SelectedTree.Nodes.Count = 0 Then Exit Sub
        Dim tvn As System.Windows.Forms.TreeNode
        tvn = SelectedTree.Nodes.Item(0)
        Do
            If InStr(tvn.Name, Node.Text & "\") <> 0 Then
                tvwEnterprise.Nodes.Find(tvn.Name, True)(0).ImageKey = "checkednew"
            End If
            tvn = tvn.NextNode
        Loop Until tvn Is Nothing
    End Sub
#End Region
End Class
End Namespace
