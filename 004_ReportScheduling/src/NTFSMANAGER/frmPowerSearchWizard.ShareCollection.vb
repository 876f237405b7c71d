' Manages the account and share parts of the power search wizard form. Account names reach
' lvwSelectedAccounts in two ways: typed into _txtAccountFilter and checked by
' mGlob.IsValidAccountName, or picked in the account load dialog. The remove button trims that
' list while keeping a neighbouring item selected. The share walkers go through a tree of nodes:
' checked share nodes become SharedFolderOptions entries in the shared _collectedFolders
' collection, keyed by lowercased name, and checked nodes whose tag carries the *$^&@ prefix are
' listed in lvwFolders beside an ancestor's text. Most methods wrap their work in Try and log
' failures through mGlob.WriteToLog rather than rethrowing, so a failure part-way leaves whatever
' was already added in place.
Imports System.Data.SqlClient
Imports Pelvera.Win32.Management.IISManagement
Imports System.Messaging
Imports System.Security.Cryptography
Imports Pelvera.NTFSManager.DomainScanner
Imports Pelvera.Win32
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.PowerPacks
Imports NTFSManagerCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Namespace NTFSMANAGER
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies every item of options whose text is not already in selectionLstview, carrying the
    ''' source item's second column (text and Tag) across with it. Items are matched by text alone
    ''' through DomainTreeHelpers.ListItemPresent, so running the copy again adds nothing twice.
    ''' Each source item needs at least two subitems; one with fewer throws, the catch logs it, and
    ''' the remaining items are not copied.
    ''' </summary>
    Private Sub CopyAccountItems(ByRef options As ListView, ByRef selectionLstview As ListView)


        Dim itmSelectedAccount As ListViewItem = New ListViewItem
        Dim strSelectedAccount As String = String.Empty
        Dim strSelectedDomain As String = String.Empty

        Try



            For Each itm As ListViewItem In options.Items

                If Not DomainTreeHelpers.ListItemPresent(selectionLstview, itm.Text) Then

                    ' The new item uses the source text as both key and display text, with an
                    ' empty image key.
                    itmSelectedAccount = selectionLstview.Items.Add(itm.Text, itm.Text, "")

                    ' A freshly added item normally holds only subitem 0, its own text, so the
                    ' Else branch is the usual path; the first branch overwrites subitem 0 instead
                    ' of adding a column.
                    If itmSelectedAccount.SubItems.Count > 2 Then
                        strSelectedAccount = itm.SubItems(1).Text
                        strSelectedDomain = itm.SubItems(1).Tag
                        itmSelectedAccount.SubItems(0).Text = strSelectedAccount
                        itmSelectedAccount.SubItems(0).Tag = strSelectedDomain
                    Else
                        ' Inserting at index 1 puts the copied text and Tag in the second column,
                        ' the same position they were read from in the source item.
                        Dim subItemSelectedAccount As ListViewItem.ListViewSubItem = New ListViewItem.ListViewSubItem
                        strSelectedAccount = itm.SubItems(1).Text
                        subItemSelectedAccount.Text = strSelectedAccount
                        subItemSelectedAccount.Tag = itm.SubItems(1).Tag
                        itmSelectedAccount.SubItems.Insert(1, subItemSelectedAccount)
                    End If
                End If
            Next

        Catch ex As Exception
            ' Inside Catch the Err object holds the caught exception's number and message, and
            ' those are what get logged.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AllSelectedEnumAccounts")
        End Try
    End Sub

    ''' <summary>
    ''' Removes the selected accounts and then moves the selection so one item stays highlighted:
    ''' the item that slid into the removed index, or the last item if the removed one was at the
    ''' end. For example, with five items and index 4 removed, four remain, 4 is not greater than...
    ''' rather the count 4 is not greater than 4, so index 3 is selected. With nothing selected, the
    ''' button only selects the last item.
    ''' </summary>
    Private Sub OnRemoveAccountsClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _cmdStop.Click


        Dim itm As ListViewItem
        Dim i As Integer = 0
        Try
            If lvwSelectedAccounts.Items.Count > 0 Then
                If lvwSelectedAccounts.SelectedItems.Count > 0 Then


                    For Each itm In lvwSelectedAccounts.SelectedItems
                        ' The index is saved before removal because a removed item no longer has a
                        ' position in the list.
                        i = itm.Index
                        RemoveListViewItemAt(lvwSelectedAccounts, itm.Index)
                        If lvwSelectedAccounts.Items.Count > 0 Then
                            If lvwSelectedAccounts.Items.Count > i Then
                                lvwSelectedAccounts.Items(i).Selected = True
                            Else
                                lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                            End If
                        End If
                    Next
                Else
                    If lvwSelectedAccounts.Items.Count > 0 Then
                        lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cmdRemoveAccounts.Click")
        End Try
    End Sub
    ''' <summary>
    ''' Adds one typed account name to lvwSelectedAccounts after trimming it and checking it with
    ''' mGlob.IsValidAccountName. An empty box skips the check, leaving bFound False, so it gets the
    ''' same warning as an invalid name.
    ''' </summary>
    Private Sub OnAddAccountClick(e As Object, m As EventArgs) Handles _cmdCreate.Click
        Dim strUserName As String = String.Empty
        Dim strDomainName As String = String.Empty
        Dim bFound As Boolean

        strUserName = Trim(_txtAccountFilter.Text)

        If Not String.IsNullOrEmpty(strUserName) Then
            bFound = mGlob.IsValidAccountName(strUserName)
        End If

        If bFound Then
            If Not DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, strUserName) Then
                ' The key is the lowercased name while the visible text keeps the case as typed;
                ' the box is cleared only on a successful add, so a rejected name can be corrected
                ' in place.
                lvwSelectedAccounts.Items.Add(LCase(strUserName), strUserName, "")
                _txtAccountFilter.Text = String.Empty
            Else
                MessageBox.Show(mGlob.Quotes(strUserName) + " already exists in the list.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        ' Whatever the outcome, the first item is selected when the list is not empty and focus
        ' goes back to the text box for the next name.
        If lvwSelectedAccounts.Items.Count > 0 Then
            lvwSelectedAccounts.Items(0).Selected = True
        Else
        End If
        If _txtAccountFilter.Enabled Then
            _txtAccountFilter.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Starts profile creation through DomainTreeHelpers, passing the _cboFilter combo box itself.
    ''' </summary>
    Private Sub OnCreateProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        DomainTreeHelpers.CreateAccountProfile(_cboFilter)

    End Sub
    ''' <summary>
    ''' Edits the profile chosen in _cboFilter, identified by the combo entry's text. Nothing
    ''' happens when the combo is empty, when nothing is selected (SelectedIndex is -1) or when the
    ''' selected entry's item data is -1, so an entry carrying that item data cannot be edited.
    ''' </summary>
    Private Sub OnEditProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim strUserItems As String = String.Empty
        Dim strUserTag As String = String.Empty
        Try
            If _cboFilter.Items.Count > 0 Then
                If _cboFilter.SelectedIndex >= 0 Then
                    If Not VB6.GetItemData(_cboFilter, _cboFilter.SelectedIndex) = -1 Then
                        strUserTag = VB6.GetItemString(_cboFilter, _cboFilter.SelectedIndex)
                        DomainTreeHelpers.EditAccountProfile(strUserTag)
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cmdEditUserProf_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Shows a balloon tip on _txtAccountFilter describing the Domain\Account format that
    ''' OnAddAccountClick checks for.
    ''' </summary>
    Private Sub ShowAccountsToolTip(e As Object, m As EventArgs) Handles _cmdReset.Click

        ShowTooltip("Enter user or group account names for which you" & vbCrLf & _
                            "would like to view permissions on files/folders. " & vbCrLf & _
                            vbCrLf & _
                            "Example. " & vbCrLf & _
                            "For Builtin account, BUILTIN\Administrators" & vbCrLf & _
                            "For domain account, <Domain Name>\<account Name>" & vbCrLf & _
                            "For Local account, <Server Name>\<Account name>", _
                            _txtAccountFilter, _
                            "Specify User/Group Accounts", _
                            ToolTipIcon.Info)

    End Sub

    ''' <summary>
    ''' Opens the account load dialog modally and, only when it closes with OK, gathers the accounts
    ''' chosen in its tvwUserListServers tree through CollectSelectedUsers. The dialog is disposed
    ''' whatever the result, and ResetSearchState runs afterwards in both cases; an exception before
    ''' these steps skips them and is only logged.
    ''' </summary>
    Private Sub OnBrowseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _cmdSelectAccounts.Click
        Dim cmDgUserList As NTFSManagerDomainScanner.frmAccLoadDlg = New NTFSManagerDomainScanner.frmAccLoadDlg()
        Dim result As DialogResult = Nothing

        Try

            result = cmDgUserList.ShowDialog

            If result = System.Windows.Forms.DialogResult.OK Then
                CollectSelectedUsers(cmDgUserList.tvwUserListServers, False, False)
            End If

            cmDgUserList.Dispose()
            cmDgUserList = Nothing

            ResetSearchState()

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cmdBrowse_Click_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler and it reads both states each time, so the trees match
    ''' the buttons whichever one fires: Selected folders enables the search scope tree, All folders
    ''' enables the accounts tree.
    ''' </summary>
    Private Sub OnAdvPermissionCheckedChanged(sender As Object, e As EventArgs) Handles _rbAllFolders.CheckedChanged, _rbSelectedFolders.CheckedChanged

        Try

            _treeSearchScope.Enabled = CBool(IIf(_rbSelectedFolders.Checked = True, True, False))
            _treeAccounts.Enabled = CBool(IIf(_rbAllFolders.Checked = True, True, False))

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "optAdvPermission_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Attached to AfterCheck with an empty body; the collect methods read a node's checked state
    ''' from its ImageKey rather than from the Checked property.
    ''' </summary>
    Private Sub OnFolderTreeAction(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles _treeSearchScope.AfterCheck

    End Sub
    ''' <summary>
    ''' Walks the top-level nodes of trvShareFolder, makes two independent checks on each, then
    ''' hands it to SearchSharesSubNodes. A node counts as checked when its ImageKey is checked1 and
    ''' its Tag is neither server nor scanserver. With blnCollect True, a checked node tagged
    ''' exactly #SHARE# becomes a SharedFolderOptions entry in _collectedFolders; with blnIsCanelled
    ''' False, a checked node whose tag starts with *$^&amp;@ is added to lvwFolders. No tag can
    ''' both equal #SHARE# and start with that prefix, so a node lands in at most one of the two.
    ''' </summary>
    Public Sub CollectSelectedShares34(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)


        Dim node As TreeNode
        Dim strAllShares As String = String.Empty
        Dim strServer As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Dim shareListInfoAdv As ReportScheduling.SharedFolderOptions
        Try

            For Each node In trvShareFolder.Nodes
                If ((node IsNot Nothing) And node.ImageKey = "checked1" And Not (node.Tag = "server" Or node.Tag = "scanserver")) Then
                    strAllShares = node.Tag
                    If blnCollect Then
                        If Not String.IsNullOrEmpty(strAllShares) Then
                            If strAllShares = "#SHARE#" Then
                                shareListInfoAdv = New ReportScheduling.SharedFolderOptions()
                                shareListInfoAdv.SharedFolderName = node.Text
                                blnIncludeSubFolders = shareListInfoAdv.IncludeSubFolders
                                intSubFolderLevel = shareListInfoAdv.SubFolderLevel
                                ' The key is the lowercased node text, so shares whose names
                                ' differ only in case are stored once and the first one found is
                                ' kept.
                                If Not _collectedFolders.Contains(LCase(node.Text)) Then
                                    _collectedFolders.Add(shareListInfoAdv, LCase(node.Text))
                                End If
                                shareListInfoAdv = Nothing
                            End If
                        End If
                    End If
                End If
                If ((node.ImageKey = "checked1") And Not (node.Tag = "server" Or node.Tag = "scanserver")) Then
                    strServer = node.Tag
                    If Not blnIsCanelled Then
                        If Not String.IsNullOrEmpty(strServer) Then
                            ' A root node has no parent, so this guard keeps the listing branch
                            ' from running for the top-level nodes walked here.
                            If strServer.StartsWith("*$^&@") AndAlso node.Parent IsNot Nothing AndAlso node.Parent.Parent IsNot Nothing Then
                                Dim strRootFolderName As String = strServer.Replace("*$^&@", "").Trim
                                ' When the grandparent is tagged WKC or DC, the name passed along
                                ' comes from one level higher, the great-grandparent, instead of
                                ' from the grandparent.
                                If node.Parent.Parent.Tag = "WKC" Or node.Parent.Parent.Tag = "DC" Then
                                    AddFolderToListView(lvwFolders, node.Text, node.Parent.Parent.Parent.Text)
                                Else
                                    AddFolderToListView(lvwFolders, node.Text, node.Parent.Parent.Text)
                                End If
                            End If
                        End If
                    End If
                End If
                ' Every top-level node is passed on, whether or not it was checked.
                SearchSharesSubNodes(node, blnIsCanelled, blnCollect)
            Next

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "CollectSelectedShares")
        End Try
    End Sub
    ''' <summary>
    ''' Handles one node below the top level and then its direct children. The node itself is
    ''' collected when it is checked, blnCollect is True and its tag starts with *$^&amp;@, unlike
    ''' the top-level walk, which collects only #SHARE# tags. It is listed when it is checked,
    ''' blnIsCancelled is False and the same prefix is present.
    ''' </summary>
    Public Sub SearchSharesSubNodes34(ByRef PresentNode As System.Windows.Forms.TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

        Dim node As TreeNode
        Dim strAllShares As String = String.Empty
        Dim strServer As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Dim shareListInfoAdv As ReportScheduling.SharedFolderOptions

        Try
            If ((PresentNode IsNot Nothing) And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver")) Then
                strAllShares = PresentNode.Tag
                If blnCollect Then
                    If Not String.IsNullOrEmpty(strAllShares) Then
                        If strAllShares.StartsWith("*$^&@") Then
                            shareListInfoAdv = New ReportScheduling.SharedFolderOptions()
                            shareListInfoAdv.SharedFolderName = PresentNode.Text
                            blnIncludeSubFolders = shareListInfoAdv.IncludeSubFolders
                            intSubFolderLevel = shareListInfoAdv.SubFolderLevel
                            If Not _collectedFolders.Contains(LCase(PresentNode.Text)) Then
                                _collectedFolders.Add(shareListInfoAdv, LCase(PresentNode.Text))
                            End If
                            shareListInfoAdv = Nothing
                        End If
                    End If
                End If
            End If
            ' strServer keeps its empty default unless the node is checked, which is what stops
            ' the listing step below for unchecked nodes.
            If ((PresentNode.ImageKey = "checked1") And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver")) Then
                strServer = PresentNode.Tag
            End If
            If Not blnIsCancelled Then
                If Not String.IsNullOrEmpty(strServer) Then
                    If strServer.StartsWith("*$^&@") Then
                        ' The listed name comes from the grandparent, or from the
                        ' great-grandparent when the grandparent is tagged WKC or DC.
                        If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Then
                            AddFolderToListView(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                        Else
                            AddFolderToListView(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
                        End If
                    End If
                End If
            End If
            If PresentNode.Nodes.Count > 0 Then
                ' Each direct child goes through the same two checks and is then handed to
                ' SearchSharesSubNodes for its own descendants.
                For Each node In PresentNode.Nodes
                    If Not node Is Nothing Then
                        strAllShares = String.Empty
                        strAllShares = node.Tag
                        ' A child is collected whenever its tag has the prefix, even if unchecked,
                        ' since this check does not look at ImageKey; the listing check below does
                        ' require checked1.
                        If blnCollect Then
                            If Not String.IsNullOrEmpty(strAllShares) Then
                                If strAllShares.StartsWith("*$^&@") Then
                                    shareListInfoAdv = New ReportScheduling.SharedFolderOptions()
                                    shareListInfoAdv.SharedFolderName = node.Text
                                    blnIncludeSubFolders = shareListInfoAdv.IncludeSubFolders
                                    intSubFolderLevel = shareListInfoAdv.SubFolderLevel
                                    If Not _collectedFolders.Contains(LCase(node.Text)) Then
                                        _collectedFolders.Add(shareListInfoAdv, LCase(node.Text))
                                    End If
                                    shareListInfoAdv = Nothing
                                End If
                            End If
                        End If
                        strServer = String.Empty
                        If ((node.ImageKey = "checked1") And Not (node.Tag = "server" Or node.Tag = "scanserver")) Then
                            strServer = node.Tag
                            If Not blnIsCancelled Then
                                If Not String.IsNullOrEmpty(strServer) Then
                                    If strServer.StartsWith("*$^&@") Then


                                        If node.Parent.Parent.Tag = "WKC" Or node.Parent.Parent.Tag = "DC" Then
                                            AddFolderToListView(lvwFolders, node.Text, node.Parent.Parent.Parent.Text)
                                        Else
                                            AddFolderToListView(lvwFolders, node.Text, node.Parent.Parent.Text)
                                        End If

                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Every child, checked or not, is passed on for its own descendants.
                    SearchSharesSubNodes(node, blnIsCancelled, blnCollect)
                Next
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
        End Try
    End Sub
    ''' <summary>
    ''' Same top-level walk as CollectSelectedShares34, except that a listed node always takes its
    ''' name from the grandparent, with no WKC or DC step up, and the first item of lvwFolders is
    ''' selected once the walk ends.
    ''' </summary>
    Public Sub CollectSelectedShares(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)


        Dim node As TreeNode
        Dim strAllShares As String = String.Empty
        Dim strServer As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Dim shareListInfoAdv As ReportScheduling.SharedFolderOptions
        Try

            For Each node In trvShareFolder.Nodes
                If ((node IsNot Nothing) And node.ImageKey = "checked1" And Not (node.Tag = "server" Or node.Tag = "scanserver")) Then
                    strAllShares = node.Tag
                    If blnCollect Then
                        If Not String.IsNullOrEmpty(strAllShares) Then
                            ' Top-level nodes are collected only for the exact #SHARE# tag; deeper
                            ' nodes are left to SearchSharesSubNodes.
                            If strAllShares = "#SHARE#" Then
                                shareListInfoAdv = New ReportScheduling.SharedFolderOptions()
                                shareListInfoAdv.SharedFolderName = node.Text
                                blnIncludeSubFolders = shareListInfoAdv.IncludeSubFolders
                                intSubFolderLevel = shareListInfoAdv.SubFolderLevel
                                If Not _collectedFolders.Contains(LCase(node.Text)) Then
                                    _collectedFolders.Add(shareListInfoAdv, LCase(node.Text))
                                End If
                                shareListInfoAdv = Nothing
                            End If
                        End If
                    End If
                End If
                If ((node.ImageKey = "checked1") And Not (node.Tag = "server" Or node.Tag = "scanserver")) Then
                    strServer = node.Tag
                    If Not blnIsCanelled Then
                        If Not String.IsNullOrEmpty(strServer) Then
                            If strServer.StartsWith("*$^&@") AndAlso node.Parent IsNot Nothing AndAlso node.Parent.Parent IsNot Nothing Then
                                AddFolderToListView(lvwFolders, node.Text, node.Parent.Parent.Text)
                            End If
                        End If
                    End If
                End If
                SearchSharesSubNodes(node, blnIsCanelled, blnCollect)
            Next

            ' This runs only if the walk finished; an exception skips it and leaves the lvwFolders
            ' selection as it was.
            If lvwFolders.Items.Count > 0 Then
                lvwFolders.Items(0).Selected = True
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "CollectSelectedShares")
        End Try
    End Sub

End Class
End Namespace
