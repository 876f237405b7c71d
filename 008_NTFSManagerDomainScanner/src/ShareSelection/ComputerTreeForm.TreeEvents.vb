' Drives the host-selection tree on the computer tree form. On load it sets the description text,
' the Apply To button, the layout and the scan option radio buttons from the shared gobjReportInfo
' settings. After that it reacts to radio, expand, collapse, key and mouse events on
' tvwEnterprise. Nodes that draw their own check state use the image keys "unchecked1" and
' "checked1". HandleNodeCheckClick is the central routine: it flips those keys, loads placeholder
' children, refreshes the OK button and keeps _checkedNodeCount; the expand, key and domain
' helpers reuse it by building a TreeNodeMouseClickEventArgs. The flags _isLoading,
' _checkboxClicked and _afterCheckPending are shared by these handlers and decide whether a given
' call to HandleNodeCheckClick does anything, so the order in which events arrive matters.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace ShareSelection
Partial Friend Class ComputerTreeForm
    Inherits System.Windows.Forms.Form

    Private Sub OnFormLoad(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
        ' The flags are reset before any radio button changes, so a CheckedChanged raised during
        ' load sees _formActivated False and moves no focus.
        _formActivated = False
        _hasSelectedDomain = False
        _hasSelectedHost = False
        optScanOption0.Checked = True

        If gobjReportInfo.HostSelectionDescriptionType = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExportActionDefaultHostSelection Then
            lblDescription.Text = "Select one or more domains. Click on the Apply To button in order to apply the same list of domains for all the selected Reports."
            tvwEnterprise.ImageList = Nothing


        ElseIf gobjReportInfo.HostSelectionDescriptionType = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExportActionUserAndGroupSelection Then
            lblDescription.Text = "Select a server to view available users and groups."
            tvwEnterprise.CheckBoxes = False
            tvwEnterprise.ImageList = img16by16

        ElseIf gobjReportInfo.HostSelectionDescriptionType = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection Then
            lblDescription.Text = ShareSelectionHelpText
            tvwEnterprise.ImageList = Nothing
        End If

        ' The domain-scan sentence is appended straight onto whichever description was chosen
        ' above, with no separator added.
        If gobjReportInfo.IsDomainReport And gobjReportInfo.IsStandardReport Then
            lblDescription.Text = lblDescription.Text & "To generate the report for all servers in a domain, select the domain, or select a set of servers to restrict the domain scan. Or you may select a Scan Profile."

        End If


        If gobjReportInfo.EnableApplyToOption Then
            ' Apply To is enabled only when the reports tree holds more than one node; with one or
            ' zero nodes it stays disabled.
            cmdApplyTo.Enabled = gobjReportInfo.ReportsTreeview.Nodes.Count > 1

        Else
            cmdApplyTo.Enabled = False
        End If

        ApplyReportLayout(gobjReportInfo.IsDomainReport, gobjReportInfo.IsStandardReport, gobjReportInfo.IsPermissionsReport)

        Dim lstrReportName As String

        If Not gobjReportInfo.IsSearchReport Then
            ' Keeps the text after the first "|": for "Category|Name", InStr gives 9 and Mid
            ' starts at 10, giving "Name". Without a "|", InStr returns 0, so Mid starts at 1 and
            ' the whole name is kept.
            lstrReportName = Mid(gobjReportInfo.ReportName, InStr(gobjReportInfo.ReportName, "|") + 1) 'TO REMOVE THE CATEGORYNAME FROM REPORTNAME
        Else
            lstrReportName = gobjReportInfo.TempReportName
        End If

        ' OperationMode False takes the report-creation lookup and True the permission lookup;
        ' both return the stored host input option and are also given _scanProfileName and
        ' _scanProfileType.
        If Not gobjReportInfo.OperationMode Then 'REPORTCREATION
            _hostInputOption = GetReportHostInputOption(lstrReportName, String.Empty, True, _scanProfileName, _scanProfileType)
        Else 'PERMISSION
            _hostInputOption = GetPermissionReportHostInputOption(lstrReportName, _scanProfileName, _scanProfileType)
        End If

        ' Only HostInputOptionFromNetwork selects the host tree. Every other value selects the
        ' scan-profile option.
        If _hostInputOption = NTFSManagerCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then 'SELECT HOSTS OPTION
            optScanOption0.Checked = True
        Else
            optScanOption1.Checked = True
        End If

        ' The add strip is shown only when servers come from Active Directory and the host-tree
        ' option is selected.
        If NTFSManagerCommon.ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory And optScanOption0.Checked() Then
            addstrip.Visible = True
        Else
            addstrip.Visible = False
        End If
    End Sub

    Private Sub ClearReportTreeOnClose(ByVal eventSender As Object, ByVal eventArgs As FormClosedEventArgs) Handles Me.FormClosed
        gobjReportInfo.ReportsTreeview = Nothing
    End Sub

    ''' <summary>
    ''' eventSender is late bound, and the radio's TabIndex serves as the option index: 0 is the
    ''' host tree, 2 is the scan profile, and any other index is cast straight to
    ''' ReportHostInputOptionEnum. Only the radio that became checked runs the update, so each
    ''' switch does the work once.
    ''' </summary>
    Private Sub OnScanOptionChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles optScanOption1.CheckedChanged, optScanOption0.CheckedChanged
        If eventSender.Checked Then
            Dim lintIndex As Short = eventSender.TabIndex
            tvwEnterprise.Enabled = (lintIndex = 0)
            tvwEnterprise.Enabled = True 'For showing the scrollbars for treeview as it gets disabled (turns gray)
            cboScanProfiles.Enabled = (lintIndex = 2)
            cmdNewProfile.Enabled = (lintIndex = 2)
            cmdEditProfile.Enabled = (lintIndex = 2)

            If lintIndex = 2 Then
                _hostInputOption = NTFSManagerCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile
            Else
                _hostInputOption = CType(lintIndex, NTFSManagerCommon.mVariables.ReportHostInputOptionEnum)
            End If

            ' Focus is moved only after the form has been activated, so selecting the option
            ' during load does not take focus.
            If _formActivated Then
                If lintIndex = 0 Then
                    If tvwEnterprise.Enabled Then tvwEnterprise.Focus()
                ElseIf lintIndex = 2 Then
                    If cboScanProfiles.Enabled Then cboScanProfiles.Focus()
                End If
            End If

            ' The button update runs after _hostInputOption has been stored, so it sees the new
            ' option.
            UpdateButtonStates()
        End If

        ' This test runs for both the radio that was unchecked and the one that was checked, so
        ' the strip follows whichever option ends up checked.
        If NTFSManagerCommon.ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory And optScanOption0.Checked() Then
            addstrip.Visible = True
        Else
            addstrip.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Handles AfterCollapse. Collapsing a self-drawn checkbox node arms _afterCheckPending, so the
    ''' next HandleNodeCheckClick on such a node is swallowed instead of toggling it.
    ''' </summary>
    Private Sub OnTreeNodeCheckStarting(ByVal eventSender As Object, ByVal eventArgs As TreeViewEventArgs) Handles tvwEnterprise.AfterCollapse
        If eventArgs.Node.ImageKey = "unchecked1" Or eventArgs.Node.ImageKey = "checked1" Then
            _afterCheckPending = True
            _checkboxClicked = False
        End If
    End Sub

    ''' <summary>
    ''' Handles AfterExpand. For self-drawn checkbox nodes it sets _checkboxClicked, which in the
    ''' same way makes the next HandleNodeCheckClick on such a node exit after clearing both flags.
    ''' </summary>
    Private Sub OnTreeNodeCheckChanged(ByVal eventSender As Object, ByVal eventArgs As TreeViewEventArgs) Handles tvwEnterprise.AfterExpand
        Dim objTreeNode As TreeNode = eventArgs.Node

        If objTreeNode.ImageKey = "unchecked1" Or objTreeNode.ImageKey = "checked1" Then
            _checkboxClicked = True
            _afterCheckPending = False
        End If

        ' Nodes with the "net" image are not filled or loaded here.
        If objTreeNode.ImageKey = "net" Then
            Exit Sub
        End If

        ' When the first child carries the "torch" image, the node's computers are filled in.
        ' While a scan is running they get the "unchecked" image; otherwise they get
        ' "greencomputer".
        If objTreeNode.FirstNode.ImageKey = "torch" Then
            If _isScanRunning Then
                FillTreeWithComputersEXForShares(tvwEnterprise, objTreeNode, False, "unchecked", "", True)
            Else
                FillTreeWithComputersEXForShares(tvwEnterprise, objTreeNode, True, "greencomputer", "", True)
            End If

            Application.DoEvents()

            'THE BELOW CHECKING AND THEN TOGGLING THE VALUE IS DONE IN ORDER THAT SOME OTHER LOGIC OF MANUALLY EXPANDING A NODE GOES INSIDE THE BELOW METHOD
            If objTreeNode.Checked And (objTreeNode.Checked Or Not objTreeNode.Checked) Then
                ' The condition reduces to objTreeNode.Checked. For a checked node, _isLoading is
                ' cleared so the handler runs, and Checked is inverted only for the call. The
                ' count is then restored: a count of 3 stays 3 even if the handler lowered it to
                ' 2. The node gets the handler's side effects without changing the count.
                _isLoading = False
                Dim lintCheckedCount = _checkedNodeCount
                objTreeNode.Checked = IIf(objTreeNode.Checked, False, True)
                HandleNodeCheckClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(objTreeNode, MouseButtons.None, 0, 0, 0))
                objTreeNode.Checked = IIf(objTreeNode.Checked, False, True)
                _checkedNodeCount = lintCheckedCount
            End If
        End If

        ' A server whose first child is tagged "#SHARE#" still holds placeholders. Both
        ' placeholder keys are removed, then ProcessManualUserServerInput gets a path built from
        ' the grandparent's text and the node's text, for example "DOMAIN\SRV01".
        If objTreeNode.Tag = "server" And objTreeNode.FirstNode.Tag = "#SHARE#" Then
            If objTreeNode.Nodes.ContainsKey("#SHARE#") Then objTreeNode.Nodes("#SHARE#").Remove()
            If objTreeNode.Nodes.ContainsKey("#USER_NAME#") Then objTreeNode.Nodes("#USER_NAME#").Remove()

            ProcessManualUserServerInput(objTreeNode.Parent.Parent.Text & "\" & objTreeNode.Text, True, objTreeNode, False)
            Application.DoEvents()
        End If

        ' Scan-profile servers build the path from the direct parent instead and pass the two
        ' flags the other way round (False, True).
        If objTreeNode.Tag = "scanserver" Then
            If objTreeNode.Nodes.ContainsKey("#SHARE#") Then objTreeNode.Nodes("#SHARE#").Remove()
            If objTreeNode.Nodes.ContainsKey("#USER_NAME#") Then objTreeNode.Nodes("#USER_NAME#").Remove()

            ProcessManualUserServerInput(objTreeNode.Parent.Text & "\" & objTreeNode.Text, False, objTreeNode, True)
            Application.DoEvents()
        End If

        ' A checked root scan node is passed to TraverseEachServerNodeAndEnumerateShares on every
        ' expand, not only the first.
        If objTreeNode.Tag = "rootscan" And objTreeNode.ImageKey = "checked1" Then
            TraverseEachServerNodeAndEnumerateShares(objTreeNode)
        End If
    End Sub

    Private Sub OnTreeKeyDown(ByVal eventSender As Object, ByVal eventArgs As KeyEventArgs) Handles tvwEnterprise.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        ' The result is stored in _isLoading, which also gates HandleNodeCheckClick. An ignored
        ' key therefore keeps later clicks suppressed until a mouse down resets the flag.
        _isLoading = NTFSManagerCommon.mGlob.IgnoreKeyboardInputForNodeSelection(KeyCode)

        If _isLoading = False Then
            KeyCode = 0

            ' A key that is not ignored acts like a click on the selected node. Checked is
            ' inverted only while the handler runs, so the handler counts as if the opposite state
            ' were set; then Checked is restored.
            tvwEnterprise.SelectedNode.Checked = IIf(tvwEnterprise.SelectedNode.Checked, False, True)
            HandleNodeCheckClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.SelectedNode, MouseButtons.None, 0, 0, 0))
            tvwEnterprise.SelectedNode.Checked = IIf(tvwEnterprise.SelectedNode.Checked, False, True)
        End If
    End Sub

    Private Sub OnTreeMouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwEnterprise.MouseDown
        ' MouseButtons are bit flags: Left (&H100000) divides to 1, Right (&H200000) to 2 and
        ' Middle (&H400000) to 4.
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim Y As Single = VB6.PixelsToTwipsY(eventArgs.Y)

        ' A right button press sets _isLoading, so the NodeMouseClick that follows toggles
        ' nothing; any other button clears the flag.
        _isLoading = Button = 2
    End Sub

    ''' <summary>
    ''' Raised by NodeMouseClick and also called directly by the expand, key and domain helpers. It
    ''' exits unchanged while _isLoading is set. It swallows one click on a self-drawn checkbox node
    ''' when either click flag is set. Otherwise it flips the image key, loads placeholder children,
    ''' refreshes cmdOK and adjusts _checkedNodeCount.
    ''' </summary>
    Private Sub HandleNodeCheckClick(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick


        Dim lintKeyCodeVal As Short
        Dim objCurSelection As TreeNode = eventArgs.Node

        ' From here on, a runtime error in a statement skips to the next statement instead of
        ' raising, so the remaining steps still run.
        On Error Resume Next

        If _isLoading Then
            Exit Sub
        End If

        ' Both flags are cleared together, so only one click is swallowed per expand or collapse.
        If objCurSelection.ImageKey = "unchecked1" Or objCurSelection.ImageKey = "checked1" Then
            If _checkboxClicked Then
                _checkboxClicked = False
                _afterCheckPending = False
                Exit Sub
            ElseIf _afterCheckPending Then
                _afterCheckPending = False
                _checkboxClicked = False
                Exit Sub
            End If
        End If


        tvwEnterprise.SelectedNode = objCurSelection

        ' The flip happens before the tests below, so "checked1" there means the node has just
        ' been checked.
        If objCurSelection.ImageKey = "unchecked1" Then
            tvwEnterprise.SelectedNode.ImageKey = "checked1"
            tvwEnterprise.SelectedNode.SelectedImageKey = "checked1"
        ElseIf objCurSelection.ImageKey = "checked1" Then
            tvwEnterprise.SelectedNode.ImageKey = "unchecked1"
            tvwEnterprise.SelectedNode.SelectedImageKey = "unchecked1"
        End If

        If objCurSelection.Tag = "server" Or (objCurSelection.Tag = "scanserver" And objCurSelection.ImageKey = "checked1") Then
            ' A server still holding "#SHARE#" placeholders is loaded here too, but with False as
            ' the second argument, unlike the expand path.
            If objCurSelection.Tag = "server" AndAlso objCurSelection.FirstNode IsNot Nothing AndAlso objCurSelection.FirstNode.Tag = "#SHARE#" Then
                If objCurSelection.Nodes.ContainsKey("#SHARE#") Then objCurSelection.Nodes("#SHARE#").Remove()
                If objCurSelection.Nodes.ContainsKey("#USER_NAME#") Then objCurSelection.Nodes("#USER_NAME#").Remove()


                ProcessManualUserServerInput(objCurSelection.Parent.Parent.Text & "\" & objCurSelection.Text, False, objCurSelection, False)
                Application.DoEvents()
            End If

            ' A scan server is loaded only when this click has just checked it and its first child
            ' is the "#USER_NAME#" placeholder.
            If objCurSelection.Tag = "scanserver" AndAlso objCurSelection.FirstNode IsNot Nothing AndAlso objCurSelection.FirstNode.Tag = "#USER_NAME#" Then
                If objCurSelection.Nodes.ContainsKey("#SHARE#") Then objCurSelection.Nodes("#SHARE#").Remove()
                If objCurSelection.Nodes.ContainsKey("#USER_NAME#") Then objCurSelection.Nodes("#USER_NAME#").Remove()

                ProcessManualUserServerInput(objCurSelection.Parent.Text & "\" & objCurSelection.Text, False, objCurSelection, True)
                Application.DoEvents()
            End If
        End If

        If objCurSelection.Tag = "rootscan" And objCurSelection.ImageKey = "checked1" Then
            TraverseEachServerNodeAndEnumerateShares(objCurSelection)
        End If

        ' The OK button follows HasCheckedServer after every click that gets this far, including
        ' synthesised ones.
        cmdOK.Enabled = HasCheckedServer()

        ' A "greencomputer" node resets the count to 1. Leaf nodes, and nodes with children, add
        ' or subtract 1.
        If objCurSelection.ImageKey <> "unchecked" And objCurSelection.ImageKey <> "checked" And objCurSelection.Tag <> "DC" And objCurSelection.Tag <> "WKC" And objCurSelection.Tag <> "scanserver" And objCurSelection.ImageKey <> "unchecked1" And objCurSelection.ImageKey <> "checked1" Then
            ' Example: a "greencomputer" node with the count at 5 sets it to 1. Any other node in
            ' this branch drops 5 to 4, whether it was checked or unchecked.
            If objCurSelection.ImageKey = "greencomputer" Then
                _checkedNodeCount = 1
            Else
                _checkedNodeCount = _checkedNodeCount - 1
            End If
        ElseIf objCurSelection.GetNodeCount(0) = 0 Then
            If gobjReportInfo.AllowDomainSelection Then SetParentNodeChkImage(objCurSelection)

            If objCurSelection.Checked Then
                _checkedNodeCount = _checkedNodeCount + 1
            Else
                _checkedNodeCount = _checkedNodeCount - 1
            End If
        Else
            If gobjReportInfo.AllowDomainSelection Then
                If objCurSelection.Tag = "server" Or objCurSelection.Tag = "scanserver" Then
                    Dim objTreeNodeChild As TreeNode

                    ' Only children in the opposite self-drawn state are switched, and only their
                    ' ImageKey changes; children with other images keep them.
                    If objCurSelection.ImageKey = "checked1" Then
                        If objCurSelection.Nodes.Count > 0 Then 'If has children
                            For Each objTreeNodeChild In objCurSelection.Nodes
                                If objTreeNodeChild.ImageKey = "unchecked1" Then
                                    objTreeNodeChild.ImageKey = "checked1"
                                End If
                            Next
                        End If
                    ElseIf objCurSelection.ImageKey = "unchecked1" Then
                        If objCurSelection.Nodes.Count > 0 Then 'If has children
                            For Each objTreeNodeChild In objCurSelection.Nodes
                                If objTreeNodeChild.ImageKey = "checked1" Then
                                    objTreeNodeChild.ImageKey = "unchecked1"
                                End If
                            Next
                        End If
                    End If
                End If
            End If

            ' A node with children moves the count by exactly 1, the same as a leaf, however many
            ' children were switched.
            lintKeyCodeVal = 1
            If objCurSelection.Checked Then

                _checkedNodeCount = _checkedNodeCount + lintKeyCodeVal
            Else
                _checkedNodeCount = _checkedNodeCount - lintKeyCodeVal
            End If
        End If
    End Sub

    ''' <summary>
    ''' Searches only the top-level nodes, starting at the first one and following NextNode, and
    ''' acts on the first whose Text matches. With Expand False the node is expanded. With Expand
    ''' True it is set unchecked then checked, so it ends checked either way, and handed to
    ''' HandleNodeCheckClick, which does nothing while _isLoading is set. If nothing matches, the
    ''' tree is unchanged.
    ''' </summary>
    Private Sub ExpandOrCheckDomainNode(ByRef ProfileComputer As String, Optional ByRef Expand As Boolean = False)
        Dim mobjLoopTreeNode As TreeNode
        Dim mblnBreakLoop As Boolean

        mobjLoopTreeNode = tvwEnterprise.Nodes.Item(0)

        mblnBreakLoop = True

        Do While mblnBreakLoop And Not mobjLoopTreeNode Is Nothing
            If mobjLoopTreeNode.Text = ProfileComputer Then
                If Not Expand Then
                    mobjLoopTreeNode.Expand()
                Else
                    mobjLoopTreeNode.Checked = False
                    mobjLoopTreeNode.Checked = True
                    HandleNodeCheckClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(mobjLoopTreeNode, MouseButtons.None, 0, 0, 0))
                End If

                ' Clearing the flag ends the walk at the first match, even if later siblings have
                ' the same text.
                mblnBreakLoop = False
            End If
            mobjLoopTreeNode = mobjLoopTreeNode.NextNode
        Loop
    End Sub

    ''' <summary>
    ''' Uses the same top-level search as ExpandOrCheckDomainNode. The difference is that with
    ''' Expand False the match is expanded and checked without calling HandleNodeCheckClick, so
    ''' _checkedNodeCount and cmdOK are not updated on that path.
    ''' </summary>
    Private Sub CheckDomainNode(ByRef ProfileNodeCaption As String, Optional ByRef Expand As Boolean = False)
        Dim mobjLoopTreeNode As TreeNode
        Dim mblnBreakLoop As Boolean

        mobjLoopTreeNode = tvwEnterprise.Nodes.Item(0)
        mblnBreakLoop = True

        Do While mblnBreakLoop And Not mobjLoopTreeNode Is Nothing
            If mobjLoopTreeNode.Text = ProfileNodeCaption Then
                If Not Expand Then
                    mobjLoopTreeNode.Expand()
                    mobjLoopTreeNode.Checked = True
                Else
                    mobjLoopTreeNode.Checked = False
                    mobjLoopTreeNode.Checked = True
                    HandleNodeCheckClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(mobjLoopTreeNode, MouseButtons.None, 0, 0, 0))
                End If

                mblnBreakLoop = False
            End If
            mobjLoopTreeNode = mobjLoopTreeNode.NextNode
        Loop
    End Sub
End Class
End Namespace
