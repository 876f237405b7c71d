' Fills the enterprise tree with domains, checks the domains and computers the user selected
' against evaluation lists, and copies checked server nodes into collections and into tvwSelected.
' Selection is read from node Checked when the tree shows check boxes, otherwise from an image key
' of "checked". The validating walk loads a domain's computers when needed, marks its children,
' then gathers every checked server across tvwEnterprise through CollectSelectedEvalServers and
' SearchSubNodes before validating them. State shared across methods includes gobjReportInfo's
' report flags, the _anySelected flag and the tvwSelected tree. Errors are logged through
' mGlob.WriteToLog rather than raised.
Imports NTFSManagerCommon
Namespace ReportScheduling
Partial Friend Class EnterpriseForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The AllowDomainSelection flag picks both the mode string passed to FillTreeWithDomainsEX
    ''' ("unchecked" or "computers") and whether cmdOK becomes the form's default button.
    ''' </summary>
    Private Sub LoadEnterpriseDomains(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddDomainsButton.Click
        Dim strUserName As String = ""
        Dim blnIsServer As Boolean = False
        NTFSManagerCommon.ADConnectionManager.GetBindingOptions(strUserName, blnIsServer, Nothing)
        If gobjReportInfo.AllowDomainSelection Then
            DomainTreeHelpers.FillTreeWithDomainsEX(Me.tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
            Microsoft.VisualBasic.Compatibility.VB6.Support.SetDefault(Me.cmdOK, True)
        Else
            DomainTreeHelpers.FillTreeWithDomainsEX(Me.tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
            Microsoft.VisualBasic.Compatibility.VB6.Support.SetDefault(Me.cmdOK, False)
        End If
    End Sub
    ''' <summary>
    ''' Walks the sibling nodes at the chosen level and their children, validating each selected
    ''' child computer and each selected parent node. It returns True only when the walk finishes
    ''' with no failed check. An empty or missing tree, or a missing start node, returns the Boolean
    ''' default False.
    ''' </summary>
    Public Function EnumerateAndValidateHostSelection_RT(ByRef objTreeview As System.Windows.Forms.TreeView, ByRef blnHasRootNode As Boolean) As Boolean
        Dim blnHasInvalidSelection As Boolean
        ' Any runtime error jumps to err_Renamed, which logs it. The function then returns False.
        ' One case is indexing Nodes(1) when the tree has only one top-level node.
        On Error GoTo err_Renamed
        Dim blnIsSelected As Boolean = False
        Dim blnValid As Boolean = False

        Dim colComputers As New Dictionary(Of String, String)
        Dim CurrentNode As System.Windows.Forms.TreeNode
        Dim Child As System.Windows.Forms.TreeNode
        Dim strComputer As String = String.Empty

        If objTreeview Is Nothing Then Exit Function
        If objTreeview.Nodes.Count <= 0 Then Exit Function

        ' With a root node, the walk starts at the first child of the second top-level node.
        ' Without one, it starts at the first top-level node.
        If blnHasRootNode Then
            CurrentNode = objTreeview.Nodes(1).FirstNode
        Else
            CurrentNode = objTreeview.Nodes(0)
        End If
        If CurrentNode Is Nothing Then
            Exit Function
        End If
        While Not CurrentNode Is Nothing

            Child = CurrentNode.FirstNode
            Dim strText As String
            ' A first child keyed "torch" marks a node whose computers are not yet loaded, so its
            ' children are skipped here. They are filled in below if the node itself is selected.
            If Not Child.ImageKey = "torch" Then
                While Not Child Is Nothing
                    blnIsSelected = False

                    If objTreeview.CheckBoxes Then
                        blnIsSelected = Child.Checked
                    Else
                        blnIsSelected = IIf(Child.ImageKey = "checked", True, False)
                    End If
                    If blnIsSelected Then
                        If Not Child.Parent Is Nothing Then
                            strText = Child.Parent.Text
                            strComputer = Child.Text
                            ' Each selected child's text is checked with
                            ' LookupEvaluationComputerList. For children A and B with A checked
                            ' and failing, the flag is set and B is never examined. Exit While
                            ' leaves only this inner loop, so the parent node is still processed.
                            blnValid = DomainTreeHelpers.LookupEvaluationComputerList(strComputer)
                            If Not blnValid Then
                                blnHasInvalidSelection = True
                                Exit While
                            End If
                        End If
                    End If
                    Child = Child.NextNode
                End While
            End If

            blnIsSelected = False
            If objTreeview.CheckBoxes Then
                blnIsSelected = CurrentNode.Checked
            Else
                blnIsSelected = IIf(CurrentNode.ImageKey = "checked", True, False)
            End If
            If blnIsSelected Then
                strText = CurrentNode.Text
                ' Loads the domain's computers before SetChildNodes runs, so the children it marks
                ' are the real computers.
                If CurrentNode.FirstNode.ImageKey = "torch" Then
                    DomainTreeHelpers.FillTreeWithComputersForEnterPrise(Me.tvwEnterprise, CurrentNode, False, "greencomputer", "", True)
                End If
                DomainTreeHelpers.SetChildNodes(CurrentNode, True)
                ' This scans the whole tvwEnterprise, not objTreeview. colComputers is never
                ' cleared, so servers from earlier selected domains stay in it, and later checks
                ' include them.
                Me.CollectSelectedEvalServers(Me.tvwEnterprise, colComputers)
                blnValid = DomainTreeHelpers.LookupEvaluationListtoSelectedList(colComputers)
                If Not blnValid Then
                    blnHasInvalidSelection = True
                    ' This Exit While leaves the outer loop, so no further sibling nodes are
                    ' checked.
                    Exit While
                End If
            End If
            CurrentNode = CurrentNode.NextNode
        End While
        If Not blnHasInvalidSelection Then
            Return True
        Else
            Return False
        End If
        Exit Function
err_Renamed:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterprise", "EnumerateAndValidateHostSelection")

    End Function
    ''' <summary>
    ''' Follows the same traversal and selection rules as EnumerateAndValidateHostSelection_RT but
    ''' makes no validation calls.
    ''' </summary>
    Public Function EnumerateAndValidateHostSelection(ByRef objTreeview As System.Windows.Forms.TreeView, ByRef blnHasRootNode As Boolean) As Boolean
        Dim blnHasInvalidSelection As Boolean
        On Error GoTo err_Renamed
        Dim blnIsSelected As Boolean = False
        Dim blnValid As Boolean = False

        Dim colComputers As New Dictionary(Of String, String)
        Dim CurrentNode As System.Windows.Forms.TreeNode
        Dim Child As System.Windows.Forms.TreeNode
        Dim strComputer As String = String.Empty

        If objTreeview Is Nothing Then Exit Function
        If objTreeview.Nodes.Count <= 0 Then Exit Function

        If blnHasRootNode Then
            CurrentNode = objTreeview.Nodes(1).FirstNode
        Else
            CurrentNode = objTreeview.Nodes(0)
        End If
        If CurrentNode Is Nothing Then
            Exit Function
        End If
        While Not CurrentNode Is Nothing

            Child = CurrentNode.FirstNode
            Dim strText As String
            If Not Child.ImageKey = "torch" Then
                While Not Child Is Nothing
                    blnIsSelected = False

                    If objTreeview.CheckBoxes Then
                        blnIsSelected = Child.Checked
                    Else
                        blnIsSelected = IIf(Child.ImageKey = "checked", True, False)
                    End If
                    If blnIsSelected Then
                        If Not Child.Parent Is Nothing Then
                            strText = Child.Parent.Text
                            strComputer = Child.Text
                        End If
                    End If
                    Child = Child.NextNode
                End While
            End If

            blnIsSelected = False
            If objTreeview.CheckBoxes Then
                blnIsSelected = CurrentNode.Checked
            Else
                blnIsSelected = IIf(CurrentNode.ImageKey = "checked", True, False)
            End If
            If blnIsSelected Then
                strText = CurrentNode.Text
            End If
            CurrentNode = CurrentNode.NextNode
        End While
        ' Nothing in this walk sets blnHasInvalidSelection, so a completed walk returns True.
        ' False comes only from the early exits or the error handler.
        If Not blnHasInvalidSelection Then
            Return True
        Else
            Return False
        End If
        Exit Function
err_Renamed:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterprise", "EnumerateAndValidateHostSelection")

    End Function
    ''' <summary>
    ''' Collects every checked node tagged "server" anywhere in the tree into SelectedComputers,
    ''' keyed by computer name with its parent's text as the value. Only Checked is consulted, not
    ''' image keys.
    ''' </summary>
    Public Sub CollectSelectedEvalServers(ByRef tvwItems As System.Windows.Forms.TreeView, ByRef SelectedComputers As Dictionary(Of String, String))
        Try

            For Each chrnode As System.Windows.Forms.TreeNode In tvwItems.Nodes
                ' The same node is checked again inside SearchSubNodes. The ContainsKey test in
                ' AddSelecetedPermisisonstoDictionary keeps it from being added twice.
                If chrnode.Checked Then
                    AddSelecetedPermisisonstoDictionary(chrnode, SelectedComputers)
                End If
                SearchSubNodes(chrnode, SelectedComputers)

            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterprise", "CollectSelectedEvalServers")

        End Try
    End Sub
    ''' <summary>
    ''' The tag is compared to "server" ignoring case. A node with no parent is stored with an empty
    ''' domain string.
    ''' </summary>
    Public Sub AddSelecetedPermisisonstoDictionary(ByVal CurrentNode As System.Windows.Forms.TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
        Dim strComputer As String = String.Empty
        Dim strDomain As String = String.Empty
        Dim strtagText As String = String.Empty
        Try
            strtagText = CurrentNode.Tag

            If String.Equals("server", strtagText, StringComparison.InvariantCultureIgnoreCase) Then
                strComputer = CurrentNode.Text
                If Not CurrentNode.Parent Is Nothing Then
                    strDomain = CurrentNode.Parent.Text
                End If
                ' The first domain seen for a computer name wins. If SRV1 is found under DomA and
                ' then under DomB, the entry stays SRV1 → DomA.
                If Not SelectedComputers.ContainsKey(strComputer) Then
                    SelectedComputers.Add(strComputer, strDomain)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterprise", "AddSelecetedPermisisonstoList")
        End Try
    End Sub
    ''' <summary>
    ''' Recursively visits every descendant of PresentNode. Each checked node is offered to the
    ''' dictionary both by its parent's loop and by its own call, and the key check removes the
    ''' repeat.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef PresentNode As System.Windows.Forms.TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
        Try
            If PresentNode.Checked Then
                AddSelecetedPermisisonstoDictionary(PresentNode, SelectedComputers)
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each chrnode As System.Windows.Forms.TreeNode In PresentNode.Nodes
                    If chrnode.Checked Then
                        AddSelecetedPermisisonstoDictionary(chrnode, SelectedComputers)
                    End If
                    SearchSubNodes(chrnode, SelectedComputers)
                Next
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterprise", "SearchSubNodes")

        End Try
    End Sub
    ''' <summary>
    ''' For each child of parentNode, walks that child and all its later siblings through NextNode.
    ''' It sets _anySelected on any checked node and collects server names into colDomains.
    ''' </summary>
    Private Sub AddSelectedServersToTree(ByRef parentNode As System.Windows.Forms.TreeNode, ByRef blnStandardReport As Boolean)
        Dim colDomains As New Collection
        For Each chrnode As System.Windows.Forms.TreeNode In parentNode.Nodes
            Dim chtemp As System.Windows.Forms.TreeNode
            chtemp = chrnode
            Dim blnisDomain As Boolean = False
            While Not chtemp Is Nothing
                If chtemp.Checked Then
                    _anySelected = True
                    ' In a standard domain report, only the first checked server in each sibling
                    ' walk is added to tvwSelected, because blnisDomain resets per outer child.
                    ' Otherwise a server is added only when it is the outer child itself, so each
                    ' appears once.
                    If gobjReportInfo.IsDomainReport And blnStandardReport Then
                        If Not blnisDomain Then
                            If chtemp.Tag = "server" Then
                                tvwSelected.Nodes.Add(chtemp.Name, chtemp.Text)
                                blnisDomain = True
                            End If
                        End If
                    Else
                        If chtemp.Tag = "server" AndAlso chtemp Is chrnode Then
                            tvwSelected.Nodes.Add(chtemp.Name, chtemp.Text)
                        End If
                    End If
                    If chtemp.Tag = "server" Then
                        ' The key is the node name after its first backslash, so "CORP\SRV1" gives
                        ' "SRV1". A name with no backslash makes InStr return 0, so Mid returns
                        ' the whole name.
                        If Not colDomains.Contains(Mid(chtemp.Name, InStr(chtemp.Name, "\") + 1)) Then
                            colDomains.Add(Mid(chtemp.Name, InStr(chtemp.Name, "\") + 1), Mid(chtemp.Name, InStr(chtemp.Name, "\") + 1))
                        End If
                    End If
                End If
                chtemp = chtemp.NextNode
            End While
        Next
        ' Saving hosts and adding the domain node to tvwApplyToReports happen only for standard
        ' domain reports, and only when at least one server was collected.
        If blnStandardReport And gobjReportInfo.IsDomainReport Then
            If colDomains.Count > 0 Then
                SaveDomainHosts(parentNode.Text, colDomains)
                AddDomainNodesToTree(tvwApplyToReports, parentNode.Text, 1)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Recursively adds checked server nodes to tvwSelected and their backslash-trimmed names to
    ''' colServers. It sets _anySelected whenever a checked node is found.
    ''' </summary>
    Public Sub SearchSubNodesForComputers(ByRef PresentNode As System.Windows.Forms.TreeNode, ByRef colServers As List(Of String), ByRef blnStandardReport As Boolean)
        ' The flag is local to each call. In a standard domain report, at most one server is added
        ' to tvwSelected per level, from PresentNode or its direct children, and each recursive
        ' call starts fresh.
        Dim blnisDomain As Boolean = False
        Try
            If PresentNode.Checked Then

                _anySelected = True
                If gobjReportInfo.IsDomainReport And blnStandardReport Then
                    If Not blnisDomain Then
                        If PresentNode.Tag = "server" Then
                            tvwSelected.Nodes.Add(PresentNode.Name, PresentNode.Text)
                            blnisDomain = True
                        End If
                    End If
                Else
                    If PresentNode.Tag = "server" Then
                        tvwSelected.Nodes.Add(PresentNode.Name, PresentNode.Text)
                    End If
                End If
                If PresentNode.Tag = "server" Then
                    ' List.Contains keeps colServers free of repeated names, matched by exact
                    ' string comparison.
                    If Not colServers.Contains(Mid(PresentNode.Name, InStr(PresentNode.Name, "\") + 1)) Then
                        colServers.Add(Mid(PresentNode.Name, InStr(PresentNode.Name, "\") + 1))
                    End If
                End If
            End If

            If PresentNode.Nodes.Count > 0 Then
                For Each chrnode As System.Windows.Forms.TreeNode In PresentNode.Nodes
                    If chrnode.Checked Then
                        _anySelected = True
                        If gobjReportInfo.IsDomainReport And blnStandardReport Then
                            If Not blnisDomain Then
                                If chrnode.Tag = "server" Then
                                    tvwSelected.Nodes.Add(chrnode.Name, chrnode.Text)
                                    blnisDomain = True
                                End If
                            End If
                        Else
                            If chrnode.Tag = "server" Then
                                tvwSelected.Nodes.Add(chrnode.Name, chrnode.Text)
                            End If
                        End If
                        If chrnode.Tag = "server" Then
                            If Not colServers.Contains(Mid(chrnode.Name, InStr(chrnode.Name, "\") + 1)) Then
                                colServers.Add(Mid(chrnode.Name, InStr(chrnode.Name, "\") + 1))
                            End If
                        End If
                    End If
                    ' Only children that have children of their own are recursed into. Leaf
                    ' children are fully handled in the loop above.
                    If chrnode.Nodes.Count > 0 Then
                        SearchSubNodesForComputers(chrnode, colServers, blnStandardReport)
                    End If
                Next
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterprise", "SearchSubNodesForComputers")

        End Try
    End Sub

    ''' <summary>
    ''' Passes cboScanProfiles as both combo arguments to ShowTipForComputerProfile, showing the tip
    ''' through InfoToolTip.
    ''' </summary>
    Private Sub ShowScanProfileTip(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InfoButton.Click
        DomainTreeHelpers.ShowTipForComputerProfile(InfoToolTip, cboScanProfiles, cboScanProfiles)
    End Sub
End Class
End Namespace
