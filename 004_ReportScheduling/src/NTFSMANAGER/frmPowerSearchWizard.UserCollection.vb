' Partial code of the power search wizard form: it gathers accounts from a checked tree, manages
' the folder list and loads saved share profiles into that list. CollectSelectedUsers walks the
' root nodes of a TreeView and hands each root to SearchSharesSubNodesUsers, which recurses
' depth-first. Checked nodes whose Tag starts with the marker prefix go to
' AddCollectedUsersToListview, which fills lvwSelectedAccounts. The "23" variants follow the same
' path but do not exclude server nodes. Button handlers remove or reset list entries, and the
' saved-profile combo feeds AddSharesFromProfile, which checks each share path before passing it
' with _collectedFolders to AddFolderItem.
Option Strict Off
Option Explicit On

Imports NTFSManagerCommon

Namespace NTFSMANAGER
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    Enum UserEnumMode
        Server = 0
        ComputerProfile = 1
        UserGroupProfile = 2
    End Enum

    ''' <summary>
    ''' Same walk as CollectSelectedUsers but without the server/scanserver filter. A root that is
    ''' checked (ImageKey "checked1") and whose Tag starts with the marker is added with an empty
    ''' domain. Every root, checked or not, is then passed on for its subtree.
    ''' </summary>
    Public Sub CollectSelectedUsers23(ByRef trvShareFolder As System.Windows.Forms.TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim objNode As System.Windows.Forms.TreeNode
        Dim strNodeTag As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim blnAddUsers As Boolean = False
        Dim lngUserCount As Integer = 0
        Try
            For Each objNode In trvShareFolder.Nodes
                If Not objNode Is Nothing And objNode.ImageKey = "checked1" Then
                    strServerName = objNode.Tag
                End If
                If objNode.ImageKey = "checked1" Then
                    strNodeTag = objNode.Tag
                    ' Replace strips every occurrence of the marker, not only the prefix, and then
                    ' trims, so a Tag of "*$^&@ abc " gives "abc". A Tag of Nothing makes Replace
                    ' throw, and the Catch then ends the loop over the remaining roots.
                    Dim strFolderPath As String = strNodeTag.Replace("*$^&@", "").Trim
                    If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@") Then
                        AddCollectedUsersToListview(Me.lvwFolders, objNode.Text, strFolderPath, "")
                    End If
                End If
                ' This runs for every root, so checked descendants of unchecked roots are still
                ' collected; the root itself is examined again inside the recursive call.
                SearchSharesSubNodesUsers(objNode, blnIsCanelled, blnCollect)
            Next objNode
        Catch objException As Exception
            ' Inside a Catch block, VB fills Err from the caught exception, which is why its
            ' number and description are what get logged.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "CollectSelectedUsers")
        End Try
    End Sub

    ''' <summary>
    ''' Handles one node and then its direct children, recursing into each child. Because the
    ''' recursive call examines that child again as PresentNode, a checked child reaches
    ''' AddCollectedUsersToListview twice and depends on that method's duplicate check.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers23(ByRef PresentNode As System.Windows.Forms.TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim objNode As System.Windows.Forms.TreeNode
        Dim strNodeTag As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim blnAddUsers As Boolean = False
        Dim lngUserCount As Integer = 0
        Try
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" Then
                strServerName = PresentNode.Tag
            End If
            If PresentNode.ImageKey = "checked1" Then
                strNodeTag = PresentNode.Tag
            End If
            Dim strFolderPath As String = strNodeTag.Replace("*$^&@", "").Trim
            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@") Then
                AddCollectedUsersToListview(Me.lvwFolders, PresentNode.Text, strFolderPath, PresentNode.Parent.Parent.Text)
            End If
            If (PresentNode.Nodes.Count > 0) Then
                For Each objNode In PresentNode.Nodes
                    If (Not objNode Is Nothing) Then
                        strServerName = String.Empty
                        strServerName = objNode.Tag
                        strNodeTag = String.Empty
                        If objNode.ImageKey = "checked1" Then
                            strNodeTag = objNode.Tag
                            Dim strSubFolderPath As String = strNodeTag.Replace("*$^&@", "").Trim
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@") Then
                                ' objNode.Parent.Parent is PresentNode's parent, so a child's
                                ' domain text comes from two levels above the child.
                                AddCollectedUsersToListview(Me.lvwFolders, objNode.Text, strSubFolderPath, objNode.Parent.Parent.Text)
                            End If
                        End If
                    End If
                    ' Recursion happens for every child, checked or not, so the walk reaches the
                    ' full depth of the tree.
                    SearchSharesSubNodesUsers(objNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Entry point of the account walk. Nodes tagged "server" or "scanserver" are never added
    ''' themselves, though their subtrees are still searched.
    ''' </summary>
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As System.Windows.Forms.TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim objNode As System.Windows.Forms.TreeNode
        Dim strNodeTag As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim blnAddUsers As Boolean = False
        Dim lngUserCount As Integer = 0
        Try
            For Each objNode In trvShareFolder.Nodes
                If Not objNode Is Nothing And objNode.ImageKey = "checked1" And Not (objNode.Tag = "server" Or objNode.Tag = "scanserver") Then
                    strServerName = objNode.Tag
                End If
                If objNode.ImageKey = "checked1" And Not (objNode.Tag = "server" Or objNode.Tag = "scanserver") Then
                    strNodeTag = objNode.Tag
                    Dim strFolderPath As String = strNodeTag.Replace("*$^&@", "").Trim
                    If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@") Then
                        ' Root entries get an empty domain name because a root has no grandparent
                        ' to supply one.
                        AddCollectedUsersToListview(Me.lvwFolders, objNode.Text, strFolderPath, "")
                    End If
                End If
                ' Cancellation is passed down. When blnIsCanelled is True the recursion still
                ' visits every node but adds nothing.
                SearchSharesSubNodesUsers(objNode, blnIsCanelled, blnCollect)
            Next objNode
        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "CollectSelectedUsers")
        End Try
    End Sub

    ''' <summary>
    ''' Recursive worker for CollectSelectedUsers. It applies the same checked-and-marker rule as
    ''' the root loop, skips server-tagged nodes, and takes each added node's domain from its
    ''' grandparent.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As System.Windows.Forms.TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim objNode As System.Windows.Forms.TreeNode
        Dim strNodeTag As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim blnAddUsers As Boolean = False
        Dim lngUserCount As Integer = 0
        Try
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strServerName = PresentNode.Tag
            End If
            ' A server-tagged node leaves strNodeTag empty, and the IsNullOrEmpty test below turns
            ' that into a skip.
            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strNodeTag = PresentNode.Tag
            End If
            Dim strFolderPath As String = strNodeTag.Replace("*$^&@", "").Trim
            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@") Then
                ' The domain text is read from the grandparent, so this line needs PresentNode to
                ' be at least two levels below a root. For a root or a first-level node,
                ' Parent.Parent throws, and the Catch skips the rest of this subtree.
                AddCollectedUsersToListview(Me.lvwFolders, PresentNode.Text, strFolderPath, PresentNode.Parent.Parent.Text)
            End If
            If (PresentNode.Nodes.Count > 0) Then
                For Each objNode In PresentNode.Nodes
                    If (Not objNode Is Nothing) Then
                        strServerName = String.Empty
                        strServerName = objNode.Tag
                        ' strNodeTag is cleared for each child so that an unchecked child cannot
                        ' reuse the previous sibling's tag.
                        strNodeTag = String.Empty
                        If objNode.ImageKey = "checked1" And Not (objNode.Tag = "server" Or objNode.Tag = "scanserver") Then
                            strNodeTag = objNode.Tag
                            Dim strSubFolderPath As String = strNodeTag.Replace("*$^&@", "").Trim
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@") Then
                                AddCollectedUsersToListview(Me.lvwFolders, objNode.Text, strSubFolderPath, objNode.Parent.Parent.Text)
                            End If
                        End If
                    End If
                    SearchSharesSubNodesUsers(objNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch objException As Exception
            ' The exception is handled inside this call, so only the remaining children of this
            ' node are abandoned; the caller's loop goes on with the next sibling.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Writes to lvwSelectedAccounts only when no item with the same display name is there yet. A
    ''' node reached twice by the tree walk is therefore listed once, and a second node with equal
    ''' text is ignored even if its Tag differs.
    ''' </summary>
    Private Sub AddCollectedUsersToListview(ByRef objListView As System.Windows.Forms.ListView, ByRef strUserName As String, ByRef strSid As String, ByVal domainName As String)
        Try
            If (Not DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, strUserName)) Then
                AddAccountListItem(lvwSelectedAccounts, strUserName, strSid, domainName)
                lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddCollectedUsersToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Wired to _cmdSaveReport's Click: removes the selected folder entries, then refreshes the
    ''' button states.
    ''' </summary>
    Private Sub RemoveButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _cmdSaveReport.Click
        RemoveListItem(lvwFolders)
        UpdateButtonStates()
    End Sub

    ''' <summary>
    ''' Removes each selected item from the list and from _collectedFolders, then moves the
    ''' selection to a neighbour so the list keeps a highlighted entry.
    ''' </summary>
    Public Sub RemoveListItem(ByRef lvFolder As System.Windows.Forms.ListView)
        Dim lvwItem As System.Windows.Forms.ListViewItem
        Dim lngIndex As Integer = 0
        Try
            If lvFolder.SelectedItems.Count > 0 Then
                For Each lvwItem In lvFolder.SelectedItems
                    lngIndex = lvwItem.Index
                    lvFolder.Items.Remove(lvwItem)
                    ' Collection.Remove with a string removes by key; if no entry has this item's
                    ' text as its key, it throws, and the Catch logs the error and selects the
                    ' last item.
                    If Not _collectedFolders Is Nothing AndAlso _collectedFolders.Count > 0 Then
                        _collectedFolders.Remove(lvwItem.Text)
                    End If
                    ' The item after the removed one now holds the freed index. With A, B, C and B
                    ' at index 1 removed, 2 > 1, so C is selected; with C at index 2 removed, 2 is
                    ' not > 2, so the last item, B, is selected.
                    If lvFolder.Items.Count > 0 Then
                        If lvFolder.Items.Count > lngIndex Then
                            lvFolder.Items(lngIndex).Selected = True
                        Else
                            lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                        End If
                    End If
                Next
            Else
                ' With nothing selected, nothing is removed; the last item is just selected.
                If lvFolder.Items.Count > 0 Then
                    lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                End If
            End If
            ' Disables _cmdSaveReport, the button wired to this removal, once lvwFolders is empty.
            _cmdSaveReport.Enabled = lvwFolders.Items.Count > 0
        Catch objex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "RemoveListItem")
            If lvFolder.Items.Count > 0 Then
                lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Handles _cmdExportCsv: empties the collected account list and puts the placeholder text back
    ''' into _cboFilter. lvwFolders and _collectedFolders are left unchanged.
    ''' </summary>
    Private Sub ResetButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _cmdExportCsv.Click
        Try
            If lvwSelectedAccounts.Items.Count > 0 Then
                lvwSelectedAccounts.Items.Clear()
            End If
            _cboFilter.Text = "--Select a Profile--"
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cmdReset_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Both tip handlers call the same helper with _cboFilter as the first combo; they differ only
    ''' in the third argument, _cboFilter here and _cboSortOrder in the next handler.
    ''' </summary>
    Private Sub ShowSelectedProfileTip(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _cmdPrint.Click
        DomainTreeHelpers.ShowTipForUserProfile(ToolTipGeneral, _cboFilter, _cboFilter)
    End Sub

    Private Sub ShowSavedProfilesTip(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _cmdHelp.Click
        DomainTreeHelpers.ShowTipForUserProfile(ToolTipGeneral, _cboFilter, _cboSortOrder)
    End Sub

    ''' <summary>
    ''' Fills _cboSortOrder before MyBase.OnLoad raises the Load event, so Load handlers already see
    ''' the saved profiles.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        DomainTreeHelpers.LoadSavedShareProfiles(_cboSortOrder)
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' Selecting a profile appends its shares to lvwFolders, and AddSharesFromProfile skips paths
    ''' already listed. The placeholder or an empty text loads nothing, but the button states are
    ''' still refreshed.
    ''' </summary>
    Private Sub SavedProfileChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _cboSortOrder.SelectedIndexChanged
        Dim lstSavedUsers As New List(Of ShareDomainWrapper)
        Try

            If _cboSortOrder.Items.Count > 0 Then
                If _cboSortOrder.Text.ToString() <> "--Select a Profile--" AndAlso _cboSortOrder.Text.ToString() <> "" Then
                    DomainTreeHelpers.GetSavedShareFolders(_cboSortOrder.Text, lstSavedUsers)
                    AddSharesFromProfile(Me.lvwFolders, lstSavedUsers)
                End If
            End If
            UpdateButtonStates()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cboSavedUserProfiiles")
        End Try
    End Sub

    ''' <summary>
    ''' Imports each saved share in list order. The checks are path form, a duplicate check, the
    ''' domain lookup and whether the path exists. A failed form check or domain lookup shows a
    ''' message, resets the combo and ends the import.
    ''' </summary>
    Public Sub AddSharesFromProfile(ByRef objListView As System.Windows.Forms.ListView, ByVal dctUserAccounts As List(Of ShareDomainWrapper))
        Try
            Dim strComputerName As String = String.Empty
            Dim strDomainName As String = String.Empty
            Dim strPDCName As String = String.Empty
            Dim objComputerDetails As Object = Nothing
            Dim strErrDesc As String = String.Empty
            Dim strFolderPath As String = String.Empty
            Dim blnSuccess As Boolean = False
            If dctUserAccounts.Count > 0 Then
                blnSuccess = False
                For Each objShare As ShareDomainWrapper In dctUserAccounts
                    strFolderPath = objShare.SharePath
                    blnSuccess = False
                    ' Only one trailing backslash is removed: "\\srv\share\" becomes
                    ' "\\srv\share", while a path ending in two backslashes keeps one.
                    If Strings.Right(strFolderPath, 1) = "\" Then
                        strFolderPath = Mid(strFolderPath, 1, Len(strFolderPath) - 1)
                    End If
                    ' An invalid path stops the whole import. Entries already added stay in the
                    ' list, later ones are not read, and the combo returns to the placeholder.
                    If Not DomainTreeHelpers.IsValidUNCPath(strFolderPath) Then
                        MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                        _cboSortOrder.Text = "--Select a Profile--"
                        Exit Sub
                    End If

                    ' Paths already in the list fall into the empty Then branch and are skipped
                    ' without any lookup.
                    If DomainTreeHelpers.ListItemPresent(objListView, strFolderPath) Then
                    Else
                        ' When GB_FullVersion is False the domain lookup runs here first. The
                        ' block after it runs the same lookup again in every case, so a failure in
                        ' either place shows a message and ends the import.
                        If Not mGlob.GB_FullVersion Then
                            If mGlob.GetComputerNameFromUncPath(strFolderPath, strComputerName) Then
                                If mGlob.GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32(), strDomainName, strPDCName, objComputerDetails) Then
                                    ' The lookup can succeed yet return no domain; that case gets
                                    ' its own message, separate from a failed call.
                                    If mGlob.ISEmpty(strDomainName) Then
                                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                        _cboSortOrder.Text = "--Select a Profile--"
                                        Exit Sub
                                    End If
                                Else
                                    strErrDesc = "An unknown error occurred."
                                    If Not IsNothing(objComputerDetails) Then
                                        ' On failure, the details object is indexed late-bound and
                                        ' element 1 is shown as the error text. Without details,
                                        ' the generic text remains.
                                        strErrDesc = objComputerDetails(1)
                                        objComputerDetails = Nothing
                                    End If
                                    MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbCrLf & strErrDesc, MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                    _cboSortOrder.Text = "--Select a Profile--"
                                    Exit Sub
                                End If
                            End If
                        End If

                        ' If no computer name can be taken from the path, the domain check is
                        ' skipped and the entry goes straight on to the existence test.
                        If mGlob.GetComputerNameFromUncPath(strFolderPath, strComputerName) Then
                            If mGlob.GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32(), strDomainName, strPDCName, objComputerDetails) Then
                                If mGlob.ISEmpty(strDomainName) Then
                                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                    _cboSortOrder.Text = "--Select a Profile--"
                                    Exit Sub
                                End If
                            Else
                                strErrDesc = "An unknown error occurred."
                                If Not IsNothing(objComputerDetails) Then
                                    strErrDesc = objComputerDetails(1)
                                    objComputerDetails = Nothing
                                End If
                                MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbCrLf & strErrDesc, MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                _cboSortOrder.Text = "--Select a Profile--"
                                Exit Sub
                            End If
                        End If

                        ' The collection is created on first use so that AddFolderItem always
                        ' receives an instance.
                        If _collectedFolders Is Nothing Then
                            _collectedFolders = New Collection
                        End If
                        ' Paths that exist neither as a directory nor as a file are dropped
                        ' silently, with no message and without ending the import.
                        If Not System.IO.Directory.Exists(strFolderPath) And Not System.IO.File.Exists(strFolderPath) Then
                            Continue For
                        Else
                            ' The list item gets the trimmed path used by the checks above.
                            AddFolderItem(objListView, strFolderPath, _collectedFolders, objShare.DomainName)
                        End If
                    End If
                Next
            End If
        Catch objex As Exception
            ' An unexpected error ends the import at the current entry; earlier entries stay in
            ' the list.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddSharesFromProfile")
        End Try
    End Sub
End Class
End Namespace
