' Runs a dialog where the user picks either one server from a domain and computer tree or a saved
' computer scan profile, plus which account kinds (users, local groups, global groups) to list. On
' load the visible tree is filled with domains, the hidden tvwSelected tree gets fixed "shares"
' and "dc" roots, and any earlier choice passed in through SelectedUserEnumMode and the Is*
' properties is restored. Clicking a computer node, or pressing Enter or Space on it, copies that
' node under the hidden tree's "dc" root, and the OK button is enabled from that root's child
' count or from the profile combo box. OK runs ValidateUserListServerSelection, which adds host
' and profile-domain restriction checks when the build is not the full version, then writes the
' checkbox states back into the properties and closes with DialogResult.OK. Failures in most
' handlers are written to the shared log under MODULE_NAME rather than shown.
Option Strict Off
Option Explicit On

Imports ReportScheduling

Namespace NTFSMANAGER
Public Class frmUserListServerSelection
    ''' <summary>
    ''' Tag written with every log entry from this form, alongside the handler name.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSMANAGER-Main-frmUserListServerSelection"

    ''' <summary>
    ''' Keys and texts of the two root nodes of the hidden tvwSelected tree; NodeMouseClick and the
    ''' OK-button logic index the dc root by this key, so renaming it breaks those lookups.
    ''' </summary>
    Public Const SHARES_NODE As String = "shares"
    Public Const DC_NODE As String = "dc"
    'Added to check whether event raised due to key press
    Dim mIsKeyPressed As Boolean
    ''' <summary>
    ''' The integer values (Server 0, ComputerProfile 1, UserGroupProfile 2) are the keys of
    ''' SelectedUserEnumMode; Load acts on Server and ComputerProfile only.
    ''' </summary>
    Public Enum UserEnumMode As Integer
        Server

        ComputerProfile

        UserGroupProfile
    End Enum
    ''' <summary>
    ''' Backing store for SelectedUserEnumMode: mode key to saved selection string, which for Server
    ''' is parsed for a host name and for ComputerProfile is a profile name put into the combo box.
    ''' </summary>
    Dim mDict_SelectedUserEnumMode As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Backing fields for IsUser, IsLocalGroup and IsGlobalGroup; the caller may set them before
    ''' showing to preselect the checkboxes, and OK overwrites them with the user's choice.
    ''' </summary>
    Dim _is_user As Boolean = False
    Dim _is_LocalGroup As Boolean = False
    Dim _is_GlobalGroup As Boolean = False
    Dim is_fillItemsInProgress As Boolean
    Private Sub OkButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OkButton.Click

        ' Validation comes first, so a missing server or profile is reported before the
        ' account-type check; if neither radio option is checked validation returns False without
        ' a message and the dialog stays open.
        If ValidateUserListServerSelection() Then
            ' At least one account type must be ticked; with all three cleared the dialog stays
            ' open and none of the properties is written.
            If chkUser.CheckState = CheckState.Unchecked And chkGlobalGroup.CheckState = CheckState.Unchecked And chkLocalGroup.CheckState = CheckState.Unchecked Then
                MsgBox("Select an account type", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                Exit Sub
            End If

            Me.IsUser = IIf(chkUser.CheckState = CheckState.Checked, True, False)
            Me.IsLocalGroup = IIf(chkLocalGroup.CheckState = CheckState.Checked, True, False)
            Me.IsGlobalGroup = IIf(chkGlobalGroup.CheckState = CheckState.Checked, True, False)
            ' Setting DialogResult before Close lets the caller tell OK from Cancel and only then
            ' read IsUser, IsLocalGroup and IsGlobalGroup.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If

    End Sub


    Private Sub CancelBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelBtn.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

        Me.Close()
    End Sub

    Private Sub frmUserListServerSelection_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Try
            ' All three types start ticked; they are overwritten below only when an earlier
            ' selection was supplied.
            Me.chkUser.CheckState = CheckState.Checked
            Me.chkLocalGroup.CheckState = CheckState.Checked
            Me.chkGlobalGroup.CheckState = CheckState.Checked

            ' The hidden tree needs its dc root before any node click, because NodeMouseClick
            ' indexes Nodes(DC_NODE) directly.
            InitHiddenHostTreeview(tvwSelected)

            DomainTreeHelpers.LoadSavedProfiles(Me.SavedProfilesComboBox)

            ' The condition holds for any node count, so the domain list is rebuilt on every load.
            If Me.tvwUserListServers.Nodes.Count = 0 Or (Me.tvwUserListServers.Nodes.Count <> 0) Then
                Call DomainTreeHelpers.FillTreeWithDomainsEX(Me.tvwUserListServers, False, False, "computers", False)
            End If

            ' A non-empty dictionary means the caller is reopening the dialog with an earlier
            ' choice; only then are the Is* properties applied to the checkboxes.
            If SelectedUserEnumMode.Count > 0 Then
                Me.chkUser.CheckState = IIf(Me.IsUser, CheckState.Checked, CheckState.Unchecked)
                Me.chkLocalGroup.CheckState = IIf(Me.IsLocalGroup, CheckState.Checked, CheckState.Unchecked)
                Me.chkGlobalGroup.CheckState = IIf(Me.IsGlobalGroup, CheckState.Checked, CheckState.Unchecked)
                For Each key As Integer In SelectedUserEnumMode.Keys
                    Dim selectionValue As String = String.Empty
                    SelectedUserEnumMode.TryGetValue(key, selectionValue)

                    If key = UserEnumMode.Server Then
                        Me.ServerOption.Checked = True
                        Dim chosen_server As String = String.Empty
                        ' Takes the text before the first backslash and drops its first character,
                        ' e.g. "Xsrv01\data" gives InStr 7, Mid "Xsrv01", then "srv01". A value
                        ' starting with a backslash or containing none makes Mid or Remove raise,
                        ' and the Catch logs it and skips the rest of the restore.
                        chosen_server = Mid(selectionValue, 1, InStr(selectionValue, "\", CompareMethod.Binary) - 1)
                        chosen_server = chosen_server.Remove(0, 1)
                        ScrollToServerNode(Me.tvwUserListServers, chosen_server)
                    ElseIf key = UserEnumMode.ComputerProfile Then
                        ' Checking the profile option fires ServerOption_CheckedChanged, which
                        ' enables the combo box and profile buttons before the text is set.
                        Me.ComputerProfileOption.Checked = True
                        Me.SavedProfilesComboBox.Text = selectionValue
                    End If
                Next

            End If

        Catch exp As Exception
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmUserListServerSelection_Load")
        End Try

    End Sub

    'Adds the shares and domain controller root nodes to the hidden tree
    Private Sub InitHiddenHostTreeview(ByRef treeObject As System.Windows.Forms.TreeView)
        Try

            ' Clearing first keeps a repeated call from adding the roots twice.
            treeObject.Nodes.Clear()
            treeObject.Nodes.Add(SHARES_NODE, SHARES_NODE)

            treeObject.Nodes.Add(DC_NODE, DC_NODE)

        Catch exp As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InitHiddenHostTreeview")
        End Try
    End Sub

    Private Sub NewProfileButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles NewProfileButton.Click
        Dim chosen_profile As String = String.Empty
        Dim new_profile_name As String = String.Empty
        Try
            ' Needs a selected item; with an empty list or no selection the button does nothing.
            If (Me.SavedProfilesComboBox.Items.Count > 0) Then
                'then some items are there in combo list
                If Me.SavedProfilesComboBox.SelectedIndex >= 0 Then
                    'valid item is selected
                    chosen_profile = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemString(Me.SavedProfilesComboBox, Me.SavedProfilesComboBox.SelectedIndex)
                    ' Passes the selected profile name with the create-new disposition, together
                    ' with the combo box itself.
                    Call DomainTreeHelpers.InvokeScanProfileDialog(Me.SavedProfilesComboBox, chosen_profile, NTFSManagerCommon.ScanProfileCreationDispositionEnum.spDispositionCreateNew, new_profile_name, 1)
                End If
                'end of checking selected item
            End If

        Catch exp As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Newprofile_Click_1")

        End Try
    End Sub

    Private Sub EditProfileButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EditProfileButton.Click
        Dim chosen_profile As String = String.Empty
        Dim new_profile_name As String = String.Empty
        Try

            If (Me.SavedProfilesComboBox.Items.Count > 0) Then
                'check if the index is valid
                If Me.SavedProfilesComboBox.SelectedIndex >= 0 Then
                    ' Unlike the New button, Edit also skips any item whose ItemData is -1, so
                    ' only entries carrying another value open for editing.
                    If Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemData(Me.SavedProfilesComboBox, Me.SavedProfilesComboBox.SelectedIndex) <> -1 Then
                        'then the item is valid
                        chosen_profile = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemString(Me.SavedProfilesComboBox, Me.SavedProfilesComboBox.SelectedIndex)
                        Call DomainTreeHelpers.InvokeScanProfileDialog(Me.SavedProfilesComboBox, chosen_profile, NTFSManagerCommon.ScanProfileCreationDispositionEnum.spDispositionEditExisting, new_profile_name, 1)
                    End If
                End If
            End If

        Catch exp As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Editprofile_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Acts only in profile mode with a non-empty list: OK is enabled unless the selection is the
    ''' placeholder text or empty. ServerOption_CheckedChanged calls this directly so switching
    ''' modes re-evaluates OK.
    ''' </summary>
    Private Sub SavedProfilesComboBox_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SavedProfilesComboBox.SelectedIndexChanged
        If Me.ComputerProfileOption.Checked Then
            If Me.SavedProfilesComboBox.Items.Count > 0 Then
                If Me.SavedProfilesComboBox.SelectedItem.ToString <> "--Select a Profile--" And Me.SavedProfilesComboBox.SelectedItem.ToString <> "" Then
                    Me.OkButton.Enabled = True
                Else
                    Me.OkButton.Enabled = False
                End If
            End If
        End If

    End Sub

    Private Sub NewAccountProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        Try

        Catch exp As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdNewAccountProf.Click")
        End Try

    End Sub


    Private Sub tvwUserListServers_AfterExpand(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwUserListServers.AfterExpand

        Dim Node1 As System.Windows.Forms.TreeNode = eventArgs.Node
        ' Only a node whose first child carries the "torch" image key gets its computers filled;
        ' other expansions just expand.
        If Node1.FirstNode.ImageKey = "torch" Then
            My.Forms.MainForm.MessageLabel.Text = "Searching servers in '" & Node1.Text & "' domain..."
            Call DomainTreeHelpers.FillTreeWithComputers_OnlyWORKSTATIONS(tvwUserListServers, Node1, False, "greencomputer", "", True)
            ' DoEvents processes pending messages after the fill, before the status text on the
            ' main form is cleared.
            System.Windows.Forms.Application.DoEvents()
            My.Forms.MainForm.MessageLabel.Text = ""
        End If

    End Sub

    Private Sub tvwUserListServers_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwUserListServers.KeyDown

        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        ' Clears mIsKeyPressed on every key down so the next click is not swallowed by
        ' NodeMouseClick.
        mIsKeyPressed = False
    End Sub
    Private Sub tvwUserListServers_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles tvwUserListServers.KeyPress

        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        ' Enter (13) or Space (32) acts as a click on the selected node, copying it into the
        ' hidden tree; the key is then zeroed and marked Handled so the tree does not process it
        ' further.
        If KeyAscii = 13 Or KeyAscii = 32 Then
            KeyAscii = 0
            mIsKeyPressed = False
            tvwUserListServers_NodeMouseClick(tvwUserListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwUserListServers.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))

        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If

    End Sub
    Private Sub tvwUserListServers_NodeMouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwUserListServers.NodeMouseClick
        Dim Node As System.Windows.Forms.TreeNode = eventArgs.Node

        ' Errors are skipped statement by statement, so a missing node or root does not raise out
        ' of the handler.
        On Error Resume Next

        ' While mIsKeyPressed is set, one click is consumed and the flag cleared without changing
        ' the hidden tree.
        If mIsKeyPressed Then
            mIsKeyPressed = False
            Exit Sub
        End If
        Err.Clear()

        ' Only one server is kept: the dc root's children are cleared before the clicked node is
        ' added.
        DomainTreeHelpers.ClearChildNodes(Me.tvwSelected, Me.tvwSelected.Nodes(DC_NODE))
        Err.Clear()

        ' Only nodes with the "greencomputer" image key count as servers; the copy is keyed "DC"
        ' plus the node name, e.g. name "srv01" gives key "DCsrv01".
        If Node.ImageKey = "greencomputer" Then
            Me.tvwSelected.Nodes(DC_NODE).Nodes.Add("DC" & Node.Name, Node.Name)
        End If

        ' OK is enabled exactly when the dc root has a child, so clicking a domain or other
        ' non-computer node disables it.
        Me.OkButton.Enabled = Me.tvwSelected.Nodes(DC_NODE).GetNodeCount(False) > 0


    End Sub
    ''' <summary>
    ''' Handles both radio buttons, so it runs for the one turned off and the one turned on; each
    ''' run sets the controls from the current states.
    ''' </summary>
    Private Sub ServerOption_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ServerOption.CheckedChanged, ComputerProfileOption.CheckedChanged
        Try
            Me.tvwUserListServers.Enabled = Me.ServerOption.Checked
            Me.SavedProfilesComboBox.Enabled = Me.ComputerProfileOption.Checked
            Me.NewProfileButton.Enabled = Me.ComputerProfileOption.Checked
            Me.EditProfileButton.Enabled = Me.ComputerProfileOption.Checked

            If Me.ServerOption.Checked Then
                ' With no tree selection in server mode, OK keeps whatever state it had.
                If Me.tvwUserListServers.SelectedNode IsNot Nothing Then
                    If Me.tvwUserListServers.SelectedNode.ImageKey = "greencomputer" Then
                        Me.OkButton.Enabled = True
                    Else
                        Me.OkButton.Enabled = False
                    End If

                End If
            End If

            ' Then applies the profile-mode OK rule; that call changes nothing in server mode.
            SavedProfilesComboBox_SelectedIndexChanged(eventSender, eventArgs)
        Catch exp As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "optSelectServer_CheckedChanged")
        End Try

    End Sub


    Public Function ValidateUserListServerSelection() As Boolean
        Dim result As Boolean = False
        Try

            ' Returns True only when the active option has a usable selection; messages are shown
            ' here, and the caller just keeps the dialog open on False. Without the full version
            ' the selected host or the profile's domains must also pass the restriction checks.
            If Not NTFSManagerCommon.mGlob.GB_FullVersion Then
                If Me.ServerOption.Checked Then
                    If Me.tvwUserListServers.SelectedNode IsNot Nothing Then
                        ' The selected tree node itself, not the hidden dc tree, is checked
                        ' against the allowed hosts.
                        If (Not (DomainTreeHelpers.IsValidHostSelection(Me.tvwUserListServers.SelectedNode))) Then
                            DomainTreeHelpers.ShowAppEvalDomainRestrictionMessage()
                            Exit Function
                        End If
                        result = True
                    Else
                        MessageBox.Show("Select a server to proceed.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Function
                    End If
                ElseIf Me.ComputerProfileOption.Checked Then
                    If Not NTFSManagerCommon.mGlob.GB_FullVersion Then
                        If Me.ComputerProfileOption.Checked Then
                            ' Rejects no selection, the placeholder text and an empty entry before
                            ' the domain check.
                            If Me.SavedProfilesComboBox.SelectedItem IsNot Nothing AndAlso (Me.SavedProfilesComboBox.SelectedItem.ToString <> "--Select a Profile--" And Me.SavedProfilesComboBox.SelectedItem.ToString <> String.Empty) Then
                                If Not DomainTreeHelpers.IsValidScanProfileDomainList(Me.SavedProfilesComboBox.SelectedItem.ToString) Then
                                    DomainTreeHelpers.ShowAppEvalDomainRestrictionMessage()
                                    Exit Function
                                End If
                                result = True
                            Else
                                MessageBox.Show("Select a valid Scan Profile (Computers)", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        End If
                    End If
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                End If

            Else  'if fullversion

                If Me.ServerOption.Checked Then
                    ' Here any selected non-root node is enough; no image-key or host check is
                    ' made in this branch.
                    If Not SelectSubNodes(Me.tvwUserListServers) Then
                        MessageBox.Show("Select a server to proceed", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Function
                    End If
                    result = True

                ElseIf Me.ComputerProfileOption.Checked Then
                    ' Only a missing selection or the placeholder is rejected; an empty entry
                    ' passes in this branch.
                    If Me.SavedProfilesComboBox.SelectedItem Is Nothing OrElse Me.SavedProfilesComboBox.SelectedItem.ToString = "--Select a Profile--" Then
                        MessageBox.Show("Select a valid Scan Profile (Computers)", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Function
                    End If
                    result = True

                End If
            End If

        Catch exp As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateUserListServerSelection")
        End Try
        ' An exception leaves result False after logging.
        Return result

    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Traverses the user list servers treeview and validates whether any node is selected.
    'Returns true,if any node is selected. False, this is not the case.
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function SelectSubNodes(ByRef pTree As System.Windows.Forms.TreeView) As Boolean
        Dim IsAnyNodeChecked As Boolean = False
        Dim node As System.Windows.Forms.TreeNode
        ' Walks the top-level nodes; a root never counts itself, since it has no Parent, so its
        ' subtree is searched by SelectChildNodes instead. Stops at the first hit; an empty tree
        ' returns False.
        For Each node In pTree.Nodes
            If node.IsSelected And node.Parent IsNot Nothing Then
                'child node selected and it is not root node
                IsAnyNodeChecked = True
                Exit For
            Else
                'check the selected status of the child nodes
                SelectChildNodes(node, IsAnyNodeChecked)
                'if found any child node is in selection. then exit
                If IsAnyNodeChecked Then Exit For
            End If
        Next
        Return IsAnyNodeChecked
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Traverses the given treenode objects and checks whether sub nodes are selected.
    'Args:
    'pNode
    'IsAnyNodeChecked
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub SelectChildNodes(ByVal pNode As System.Windows.Forms.TreeNode, ByRef IsAnyNodeChecked As Boolean)
        Dim subNode As System.Windows.Forms.TreeNode
        ' Depth-first: a selected node with a parent sets the ByRef flag; otherwise children are
        ' searched in order until the flag turns True.
        If pNode.IsSelected And pNode.Parent IsNot Nothing Then
            'selected then return it
            IsAnyNodeChecked = True

        Else
            For Each subNode In pNode.Nodes
                SelectChildNodes(subNode, IsAnyNodeChecked)
                If IsAnyNodeChecked Then Exit For
            Next
        End If
    End Sub


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Scrolls the tree to the specified node.
    'Args:
    'pTree - Tree view object
    'pMatchText - Item to search in tree view
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub ScrollToServerNode(ByRef pTree As Object, ByRef pMatchText As String)
        ' Resume Next keeps execution going so the closing LockWindowUpdate(0) and cursor reset
        ' still run when a lookup below fails.
        On Error Resume Next
        Dim filter_string As String = String.Empty
        Dim preLastSelectedNode As System.Windows.Forms.TreeNode = Nothing
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Paired with the call passing 0 after the tree changes below.
        Call mGlob.LockWindowUpdate(Me.Handle.ToInt32)
        is_fillItemsInProgress = False

        ' preLastSelectedNode is still Nothing here, so ToggleNodeCheckedState runs and expands
        ' the first-level node whose text matches.
        If preLastSelectedNode IsNot Nothing Then
            preLastSelectedNode.ImageKey = "unchecked"
            preLastSelectedNode.SelectedImageKey = "unchecked"
        Else
            ToggleNodeCheckedState(pMatchText)
        End If
        ' Looks up the node keyed "D" plus the name anywhere in the tree and sets Checked to the
        ' opposite of its selected state; an empty Find result raises an index error that Resume
        ' Next skips.
        pTree.Nodes.Find(Trim("D" & pMatchText), True)(0).Checked = IIf(tvwUserListServers.Nodes.Find(Trim("D" & pMatchText), True)(0).IsSelected, False, True)
        ' Simulates a click on the node keyed by the bare name, which puts it under the hidden dc
        ' root and sets OK as a real click would.
        tvwUserListServers_NodeMouseClick(tvwUserListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwUserListServers.Nodes.Find(Trim(pMatchText), True)(0), System.Windows.Forms.MouseButtons.None, 0, 0, 0))
        Call mGlob.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    Private Sub ToggleNodeCheckedState(ByRef nodeToSearch As String, Optional ByRef up_only As Boolean = False)
        Dim proceed As Boolean = True
        ' Scans only first-level nodes, from Nodes(0) along NextNode, stopping at the first whose
        ' Text equals the string. By default it expands the match, which raises AfterExpand and
        ' may load its computers; with up_only it sets Checked and replays a click instead.
        Dim currentNode As System.Windows.Forms.TreeNode = Me.tvwUserListServers.Nodes(0)
        While proceed And currentNode IsNot Nothing
            If currentNode.Text = nodeToSearch Then
                'item found
                If Not up_only Then
                    currentNode.Expand()
                Else
                    ' Setting False then True makes Checked change, and raise its events, even
                    ' when it was already True.
                    currentNode.Checked = False
                    currentNode.Checked = True
                    tvwUserListServers_NodeMouseClick(tvwUserListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(currentNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                End If
                proceed = False
            End If
            currentNode = currentNode.NextNode
        End While

    End Sub

    Public Property IsUser() As Boolean
        Get
            Return _is_user
        End Get
        Set(ByVal value As Boolean)
            _is_user = value
        End Set
    End Property

    Public Property IsLocalGroup() As Boolean
        Get
            Return _is_LocalGroup
        End Get
        Set(ByVal value As Boolean)
            _is_LocalGroup = value
        End Set
    End Property

    Public Property IsGlobalGroup() As Boolean
        Get
            Return _is_GlobalGroup
        End Get
        Set(ByVal value As Boolean)
            _is_GlobalGroup = value
        End Set
    End Property


    ''' <summary>
    ''' Load reads this dictionary, so it must be filled or assigned before the form loads; Set
    ''' replaces the reference rather than copying entries.
    ''' </summary>
    Public Property SelectedUserEnumMode() As Dictionary(Of Integer, String)
        Get
            Return mDict_SelectedUserEnumMode
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            mDict_SelectedUserEnumMode = value
        End Set
    End Property


End Class
End Namespace
