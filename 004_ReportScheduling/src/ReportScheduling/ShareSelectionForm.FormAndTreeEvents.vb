' Handles the share-selection dialog's load and close, its scan-option radio buttons, and the
' enterprise tree's expand, collapse, key and click events. Tree nodes are filled lazily:
' placeholder children ("torch" under a domain, "#SHARE#" or "#USER_NAME#" under a server) are
' removed and replaced with real computers or shares the first time the node is expanded or
' clicked. Nodes whose image key is "checked1" or "unchecked1" work as image-drawn checkboxes, and
' OnNodeMouseClick toggles them. Keyboard input, domain loading and the select-by-text helpers can
' replay OnNodeMouseClick with no mouse button. For that reason every handler here shares the
' flags _isApplying, _ignoreNextClick and _ignoreCheckChange and the running _checkedNodeCount.
Imports Microsoft.VisualBasic.Compatibility

Namespace ReportScheduling
Partial Friend Class ShareSelectionForm
    Inherits System.Windows.Forms.Form

#Region " Global Declarations "
    ''' <summary>
    ''' Description text shown when the host selection type is shared-folder selection.
    ''' </summary>
    Private Const ShareSelectionHint As String = "View and select Shares and Folders available from computers displayed below."


#End Region

#Region " FORM EVENTS "
    Private Sub OnFormLoad(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' The flags are reset before optScanOption0 is checked, because that assignment raises
        ' OnScanOptionChanged, which skips moving focus while _isLoaded is False.
        _isLoaded = False
        _domainTrustWarningShown = False
        _hasSelectedHostNode = False
        optScanOption0.Checked = True

        Dim strNickName As String
        ' The label text and the tree imagery depend on the host selection type. User-and-group
        ' mode turns off the built-in checkboxes and borrows the main form's 16x16 image list,
        ' while the other two modes clear the image list. If no mode matches, the designer text is
        ' kept.
        If gobjReportInfo.HostSelectionDescriptionType = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExportActionDefaultHostSelection Then
            lblDescription.Text = "Select one or more domains. Click on the Apply To button in order to apply the same list of domains for all the selected Reports."
            tvwEnterprise.ImageList = Nothing
        ElseIf gobjReportInfo.HostSelectionDescriptionType = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExportActionUserAndGroupSelection Then
            lblDescription.Text = "Select a server to view available users and groups."
            tvwEnterprise.CheckBoxes = False
            tvwEnterprise.ImageList = My.Forms.MainForm.img16by16
        ElseIf gobjReportInfo.HostSelectionDescriptionType = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection Then
            lblDescription.Text = ShareSelectionHint
            tvwEnterprise.ImageList = Nothing
        End If
        ' Both flags are always evaluated (And, not AndAlso). The domain-scan hint is appended
        ' only when the report is both a domain report and a standard report.
        If gobjReportInfo.IsDomainReport And gobjReportInfo.IsStandardReport Then lblDescription.Text = lblDescription.Text & "To generate the report for all servers in a domain, select the domain, or select a set of servers to restrict the domain scan. Or you may select a Scan Profile."
        If gobjReportInfo.EnableApplyToOption Then
            ' Applying to other reports needs more than one report node. For example, a reports
            ' tree with exactly 1 node leaves Apply To disabled.
            cmdApplyTo.Enabled = (gobjReportInfo.ReportsTreeview.Nodes.Count > 1)
        Else
            cmdApplyTo.Enabled = False
        End If
        ApplyLayoutForReport(gobjReportInfo.IsDomainReport, gobjReportInfo.IsStandardReport, gobjReportInfo.IsPermissionsReport)
        If Not gobjReportInfo.IsSearchReport Then
            strNickName = Mid(gobjReportInfo.ReportName, InStr(gobjReportInfo.ReportName, "|") + 1)
        Else
            strNickName = gobjReportInfo.TempReportName
        End If
        ' The add strip appears only when servers are enumerated from Active Directory.
        ' OnScanOptionChanged also requires option 0 to be checked.
        If NTFSManagerCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
            addstrip.Visible = True
        Else
            addstrip.Visible = False
        End If
    End Sub
    Private Sub OnFormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Drops the shared report info's reference to the reports tree once the dialog has closed.
        gobjReportInfo.ReportsTreeview = Nothing
    End Sub

    ''' <summary>
    ''' Switching options raises CheckedChanged twice, once for the button turning off and once for
    ''' the button turning on. Only the newly checked sender runs the main block, and which option
    ''' it stands for comes from its TabIndex, not from which control it is.
    ''' </summary>
    Private Sub OnScanOptionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optScanOption1.CheckedChanged, optScanOption0.CheckedChanged
        Dim Index As Short
        If eventSender.Checked Then
            Index = eventSender.TabIndex
            tvwEnterprise.Enabled = (Index = 0)
            tvwEnterprise.Enabled = True
            ' The scan-profile combo and its New/Edit buttons are enabled only when the sender's
            ' TabIndex is 2.
            cboScanProfiles.Enabled = (Index = 2)
            cmdNewProfile.Enabled = (Index = 2)
            cmdEditProfile.Enabled = (Index = 2)
            ' TabIndex 2 maps to the scan-profile input option. Any other index is cast straight
            ' to the enum, so TabIndex 0 becomes enum value 0.
            If Index = 2 Then
                _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromScanProfile
            Else
                _hostInputOption = CType(Index, NTFSManagerCommon.ReportHostInputOptionEnum)
            End If
            ' Focus moves only after the form is loaded, so the programmatic selection made in
            ' OnFormLoad leaves focus where it is.
            If _isLoaded Then
                If Index = 0 Then
                    If tvwEnterprise.Enabled Then tvwEnterprise.Focus()
                ElseIf Index = 2 Then
                    If cboScanProfiles.Enabled Then cboScanProfiles.Focus()
                End If
            End If
            UpdateScanButtons()
        End If
        ' The strip's visibility is recomputed on every event, including the one for the button
        ' being unchecked.
        If NTFSManagerCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory And optScanOption0.Checked = True Then
            addstrip.Visible = True
        Else
            addstrip.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Despite its name, this runs after a node collapses. For checkbox-image nodes it arms the
    ''' one-shot _ignoreNextClick flag that OnNodeMouseClick consumes.
    ''' </summary>
    Private Sub OnTreeViewBeforeCheck(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterCollapse
        ' Clicking a checkbox-image node's collapse glyph also raises NodeMouseClick, so that
        ' click is swallowed instead of toggling its image.
        If eventArgs.Node.ImageKey = "unchecked1" Or eventArgs.Node.ImageKey = "checked1" Then
            _ignoreNextClick = True
            _ignoreCheckChange = False
        End If

    End Sub


    ''' <summary>
    ''' Despite its name, this runs after a node expands. It fills whatever placeholder children the
    ''' node still holds.
    ''' </summary>
    Private Sub OnBeforeExpandNode(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterExpand
        Dim nodTemp As System.Windows.Forms.TreeNode
        nodTemp = eventArgs.Node

        ' Expanding a checkbox-image node arms _ignoreCheckChange so the accompanying click leaves
        ' its image alone. Either flag makes OnNodeMouseClick exit once and then clears both.
        If nodTemp.ImageKey = "unchecked1" Or nodTemp.ImageKey = "checked1" Then _ignoreCheckChange = True : _ignoreNextClick = False


        ' Nodes with image key "net" need no loading.
        If nodTemp.ImageKey = "net" Then

        Else
            ''User is trying to expand the domain node under which computer objects are not available.
            If nodTemp.FirstNode.ImageKey = "torch" Then
                My.Forms.MainForm.MessageLabel.Text = "Searching servers in '" & nodTemp.Text & "' domain..."
                'Fill in the servers ..
                If _checkAllShares Then
                    ' _checkAllShares decides how computers are added: with image key "unchecked"
                    ' and False, or with "greencomputer" and True.
                    DomainTreeHelpers.FillTreeWithComputersEXForShares(tvwEnterprise, nodTemp, False, "unchecked", "", True)
                Else
                    DomainTreeHelpers.FillTreeWithComputersEXForShares(tvwEnterprise, nodTemp, True, "greencomputer", "", True)
                End If
                Application.DoEvents()
                My.Forms.MainForm.MessageLabel.Text = ""
                ' Once the servers are loaded under a checked domain, its check state is inverted
                ' and the click handler is replayed with no mouse button; the check state and the
                ' count are then restored. _isApplying is cleared first because OnNodeMouseClick
                ' exits while it is set.
                If nodTemp.Checked = True Then
                    If nodTemp.Checked = True Or nodTemp.Checked = False Then
                        _isApplying = False
                        ' The count is saved and then restored after the replayed click, so
                        ' loading a domain leaves _checkedNodeCount unchanged.
                        Dim lintCheckedCount = _checkedNodeCount
                        nodTemp.Checked = IIf(nodTemp.Checked = True, False, True)
                        OnNodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(nodTemp, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                        nodTemp.Checked = IIf(nodTemp.Checked = True, False, True)
                        _checkedNodeCount = lintCheckedCount
                    End If
                End If
            End If
            ''Expand each server node and load shares available in each server.
            If (nodTemp.Tag = "server") And (nodTemp.FirstNode.Tag = "#SHARE#") Then
                If (nodTemp.Nodes.ContainsKey("#SHARE#")) Then nodTemp.Nodes("#SHARE#").Remove()
                If nodTemp.Nodes.ContainsKey("#USER_NAME#") Then nodTemp.Nodes("#USER_NAME#").Remove()
                My.Forms.MainForm.MessageLabel.Text = "Searching shares inServers/Workstations '" & nodTemp.Text & "' ..."
                ' Server nodes sit two levels below their domain, so the path joins the
                ' grandparent's text and the server's. For example, grandparent "CORP" and server
                ' "FS01" give "CORP\FS01".
                ProcessManualUserServerInput((nodTemp.Parent.Parent.Text & "\" & nodTemp.Text), True, nodTemp, False)
                Application.DoEvents()
                My.Forms.MainForm.MessageLabel.Text = ""
            End If
            If nodTemp.Tag = "scanserver" Then
                If (nodTemp.Nodes.ContainsKey("#SHARE#")) Then nodTemp.Nodes("#SHARE#").Remove()
                If nodTemp.Nodes.ContainsKey("#USER_NAME#") Then nodTemp.Nodes("#USER_NAME#").Remove()
                My.Forms.MainForm.MessageLabel.Text = "Searching shares inServers/Workstations '" & nodTemp.Text & "' ..."
                ' Scan servers sit directly under their parent, so only the parent's text is
                ' prefixed. The final argument is True here, unlike the server branch above.
                ProcessManualUserServerInput((nodTemp.Parent.Text & "\" & nodTemp.Text), False, nodTemp, True)
                Application.DoEvents()
                My.Forms.MainForm.MessageLabel.Text = ""
            End If
            If (nodTemp.Tag = "rootscan") And (nodTemp.ImageKey = "checked1") Then
                ' An expanded root scan node that is checked enumerates shares for each of its
                ' server nodes.
                TraverseEachServerNodeAndEnumerateShares(nodTemp)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Keys that mGlob.IgnoreKeyboardInputForNodeSelection reports set _isApplying and stop here.
    ''' Any other key acts like a click: Checked is flipped, the click is replayed, and Checked is
    ''' flipped back. The net effect is that the node's image toggles while its Checked value ends
    ''' as it started.
    ''' </summary>
    Private Sub OnTreeKeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwEnterprise.KeyDown
        Dim Keycode As Short = eventArgs.KeyCode
        ' Keys.Shift (&H10000) divided by &H10000 gives 1, Control gives 2 and Alt gives 4, which
        ' is the VB6 shift mask.
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        'Check for Treeview Search...
        _isApplying = mGlob.IgnoreKeyboardInputForNodeSelection(Keycode)
        If _isApplying = True Then
            Exit Sub
        End If
        Keycode = 0
        'To earlier state...
        tvwEnterprise.SelectedNode.Checked = IIf(tvwEnterprise.SelectedNode.Checked = True, False, True)
        OnNodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
        tvwEnterprise.SelectedNode.Checked = IIf(tvwEnterprise.SelectedNode.Checked = True, False, True)
    End Sub


    Private Sub OnTreeMouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwEnterprise.MouseDown
        ' MouseButtons.Left (&H100000) gives 1, Right (&H200000) gives 2 and Middle (&H400000)
        ' gives 4, matching the VB6 button constants.
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim Y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        ' Pressing the right button sets _isApplying, so the NodeMouseClick that follows returns
        ' at once. Any other button clears the flag.
        _isApplying = (Button = VB6.MouseButtonConstants.RightButton)
    End Sub


    ''' <summary>
    ''' Toggles a checkbox-image node and, for server nodes, loads their shares on first use. It
    ''' then updates the OK button and adjusts _checkedNodeCount according to the kind of node
    ''' clicked.
    ''' </summary>
    Private Sub OnNodeMouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick
        Dim iTempValue As Short
        Dim nodTemp As System.Windows.Forms.TreeNode
        Dim OneNode As System.Windows.Forms.TreeNode
        nodTemp = eventArgs.Node

        ' Any error is skipped and the next statement runs.
        On Error Resume Next
        'Remember that event can be handled by either Event OR KeyDown!!!
        If _isApplying = True Then Exit Sub
        ' A checkbox-image click that follows a collapse or an expand consumes the pending flag
        ' and changes nothing.
        If nodTemp.ImageKey = "unchecked1" Or nodTemp.ImageKey = "checked1" Then
            If _ignoreCheckChange = True Then
                _ignoreCheckChange = False
                _ignoreNextClick = False
                Exit Sub
            End If
            ''Reset...
            If _ignoreNextClick = True Then
                _ignoreNextClick = False
                _ignoreCheckChange = False
                Exit Sub
            End If
        End If
        'Remember that event can be handled by either Event OR KeyDown!!!
        tvwEnterprise.SelectedNode = nodTemp
        If nodTemp.ImageKey = "unchecked1" Then
            tvwEnterprise.SelectedNode.ImageKey = "checked1"
            tvwEnterprise.SelectedNode.SelectedImageKey = "checked1"
        ElseIf nodTemp.ImageKey = "checked1" Then
            tvwEnterprise.SelectedNode.ImageKey = "unchecked1"
            tvwEnterprise.SelectedNode.SelectedImageKey = "unchecked1"
        End If
        ''Trigger Expanding event once checked is enabled again...
        If (nodTemp.Tag = "server") Or (nodTemp.Tag = "scanserver" And nodTemp.ImageKey = "checked1") Then
            ' Clicking a server whose first child is still the "#SHARE#" placeholder loads its
            ' shares, just as expanding it does.
            If (nodTemp.Tag = "server") AndAlso nodTemp.FirstNode IsNot Nothing AndAlso (nodTemp.FirstNode.Tag = "#SHARE#") Then
                If (nodTemp.Nodes.ContainsKey("#SHARE#")) Then nodTemp.Nodes("#SHARE#").Remove()
                If nodTemp.Nodes.ContainsKey("#USER_NAME#") Then nodTemp.Nodes("#USER_NAME#").Remove()
                My.Forms.MainForm.MessageLabel.Text = "Searching shares inServers/Workstations '" & nodTemp.Text & "' ..."
                ProcessManualUserServerInput((nodTemp.Parent.Parent.Text & "\" & nodTemp.Text), True, nodTemp, False)
                Application.DoEvents()
                My.Forms.MainForm.MessageLabel.Text = ""
            End If
            ' A scan server loads its shares on click only when it has just become checked and its
            ' first child is still the "#USER_NAME#" placeholder.
            If (nodTemp.Tag = "scanserver") AndAlso nodTemp.FirstNode IsNot Nothing AndAlso (nodTemp.FirstNode.Tag = "#USER_NAME#") Then
                If (nodTemp.Nodes.ContainsKey("#SHARE#")) Then nodTemp.Nodes("#SHARE#").Remove()
                If nodTemp.Nodes.ContainsKey("#USER_NAME#") Then nodTemp.Nodes("#USER_NAME#").Remove()
                My.Forms.MainForm.MessageLabel.Text = "Searching shares inServers/Workstations '" & nodTemp.Text & "' ..."
                ProcessManualUserServerInput((nodTemp.Parent.Text & "\" & nodTemp.Text), True, nodTemp, True)
                Application.DoEvents()
                My.Forms.MainForm.MessageLabel.Text = ""
            End If
        End If
        If (nodTemp.Tag = "rootscan") And (nodTemp.ImageKey = "checked1") Then
            TraverseEachServerNodeAndEnumerateShares(nodTemp)
        End If
        ' OK stays enabled only while HasCheckedServer finds a checked server.
        cmdOK.Enabled = HasCheckedServer()
        ' Nodes outside the checkbox kinds adjust the count differently: a "greencomputer" node
        ' resets it to 1, and any other node decrements it.
        If (nodTemp.ImageKey <> "unchecked") And (nodTemp.ImageKey <> "checked") And (nodTemp.Tag <> "DC") And (nodTemp.Tag <> "WKC") And (nodTemp.Tag <> "scanserver") And (nodTemp.ImageKey <> "unchecked1") And (nodTemp.ImageKey <> "checked1") Then
            If nodTemp.ImageKey = "greencomputer" Then
                _checkedNodeCount = 1
            Else
                _checkedNodeCount = _checkedNodeCount - 1
            End If
            Exit Sub
        Else
            ' Leaf nodes update their parent's image when domain selection is allowed, then move
            ' the count by one according to Checked.
            If nodTemp.GetNodeCount(False) = 0 Then
                If gobjReportInfo.AllowDomainSelection Then
                    DomainTreeHelpers.SetParentNodeChkImage(nodTemp)
                End If
                If nodTemp.Checked Then
                    _checkedNodeCount = _checkedNodeCount + 1
                Else
                    _checkedNodeCount = _checkedNodeCount - 1
                End If
                Exit Sub
            End If
            ' The checked1/unchecked1 state cascades only to the direct children of server and
            ' scan-server nodes.
            If gobjReportInfo.AllowDomainSelection Then
                If nodTemp.Tag = "server" Or nodTemp.Tag = "scanserver" Then
                    If nodTemp.ImageKey = "checked1" Then
                        If nodTemp.Nodes.Count > 0 Then
                            For Each OneNode In nodTemp.Nodes
                                If OneNode.ImageKey = "unchecked1" Then
                                    OneNode.ImageKey = "checked1"
                                End If
                            Next
                        End If
                    ElseIf nodTemp.ImageKey = "unchecked1" Then
                        If nodTemp.Nodes.Count > 0 Then
                            For Each OneNode In nodTemp.Nodes
                                If OneNode.ImageKey = "checked1" Then
                                    OneNode.ImageKey = "unchecked1"
                                End If
                            Next
                        End If
                    End If
                End If
            End If
            ' Every other checkbox-kind node moves the count by exactly one: up when Checked is
            ' True, down otherwise.
            iTempValue = 1
            If nodTemp.Checked Then
                _checkedNodeCount = _checkedNodeCount + iTempValue
            Else
                _checkedNodeCount = _checkedNodeCount - iTempValue
            End If
        End If
    End Sub

    ''' <summary>
    ''' Searches only the top-level nodes, following NextNode from the first root, and acts on the
    ''' first exact text match. The tree must hold at least one root node, because Nodes.Item(0)
    ''' throws on an empty collection.
    ''' </summary>
    Private Sub SelectNodeByText(ByRef strComputerName As String, Optional ByRef bScanServer As Boolean = False)
        Dim bContinue As Boolean
        Dim nodTemp As System.Windows.Forms.TreeNode
        nodTemp = tvwEnterprise.Nodes.Item(0)
        bContinue = True
        Do While bContinue And Not (nodTemp Is Nothing)
            If nodTemp.Text = strComputerName Then
                If Not bScanServer Then
                    nodTemp.Expand()
                Else
                    ' Setting False and then True leaves the node checked whatever its prior
                    ' state. The replayed click then toggles its image and loads its shares.
                    nodTemp.Checked = False
                    nodTemp.Checked = True
                    OnNodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(nodTemp, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                End If
                bContinue = False
            End If
            nodTemp = nodTemp.NextNode
        Loop
    End Sub
    ''' <summary>
    ''' Works like SelectNodeByText, except that a non-scan node is also checked. Expand raises
    ''' AfterExpand first, so OnBeforeExpandNode loads the node's children before it is checked.
    ''' </summary>
    Private Sub SelectAndExpandNodeByText(ByRef strComputerName As String, Optional ByRef bScanServer As Boolean = False)
        Dim bContinue As Boolean
        Dim nodTemp As System.Windows.Forms.TreeNode
        nodTemp = tvwEnterprise.Nodes.Item(0)
        bContinue = True
        Do While bContinue And Not (nodTemp Is Nothing)
            If nodTemp.Text = strComputerName Then
                If Not bScanServer Then
                    nodTemp.Expand()
                    nodTemp.Checked = True
                Else
                    nodTemp.Checked = False
                    nodTemp.Checked = True
                    OnNodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(nodTemp, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                End If
                bContinue = False
            End If
            nodTemp = nodTemp.NextNode
        Loop
    End Sub

#End Region

End Class
End Namespace
