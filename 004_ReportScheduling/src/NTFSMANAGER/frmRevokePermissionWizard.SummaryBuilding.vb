' Fills the selected-accounts list, trims the folder list, cascades check marks through the
' permission tree and writes the summary page of a revoke-permission wizard form. Accounts come
' from one of two sources. CollectSelectedUsers and the recursive SearchSharesSubNodesUsers walk a
' share tree and pass each qualifying node to AddAccountIfAbsent. LoadAccountsOfSelectedShares
' instead reads the explicit access rules of each listed path. RevokeMode, set by the two radio
' handlers at the end, decides how much BuildSummary writes. Errors are written through
' mGlob.WriteToLog and not rethrown, so a failing step can leave the form partly updated.
Imports NTFSManagerCommon
Imports System.Security.AccessControl
Imports System.Security.Principal

Namespace NTFSMANAGER
Partial Public Class frmRevokePermissionWizard
    Inherits System.Windows.Forms.Form

    '   Description       :   Procdure for collecting Selected Users from the treeview.
    '   Argument/Input    :   treeview,is user already cancelled,
    '                         and flag to colect selected files/folders.
    '   Returns           :   None.
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim selectednode As TreeNode
        Dim strServerName As String = String.Empty
        Dim lstrDirName As String = String.Empty
        Dim blnIsSearchCanceled As Boolean = False
        Dim lintFolders As Integer = 0
        Try

            ' Only top-level nodes are tested here. Every top-level node, checked or not, is then
            ' handed to SearchSharesSubNodesUsers, which tests it again and walks its descendants.
            ' The repeated test adds nothing twice because AddAccountIfAbsent skips a name that is
            ' already listed.
            For Each selectednode In trvShareFolder.Nodes
                If (Not selectednode Is Nothing) And selectednode.ImageKey = "checked1" And Not (selectednode.Tag = "server" Or selectednode.Tag = "scanserver") Then
                    strServerName = selectednode.Tag
                End If
                ' A node qualifies when its image is the checked one and its Tag is neither of the
                ' two server markers. The Tag is then read as text, and the prefix below is
                ' stripped and the rest trimmed to give the path. A top-level node has no
                ' grandparent, so the domain passed is empty.
                If selectednode.ImageKey = "checked1" And Not (selectednode.Tag = "server" Or selectednode.Tag = "scanserver") Then
                    lstrDirName = selectednode.Tag
                    Dim lstrTempDirName As String = lstrDirName.Replace("*$^&@", "").Trim

                    ' Nothing is added after a cancel, or when the Tag does not begin with the
                    ' prefix. A checked node whose Tag lacks the prefix is therefore skipped, even
                    ' though the Replace above would have left it unchanged.
                    If (Not blnIsCanelled) AndAlso Not String.IsNullOrEmpty(lstrDirName) AndAlso lstrDirName.StartsWith("*$^&@") Then
                        AddAccountIfAbsent(lvwFolders, selectednode.Text, lstrTempDirName, "")
                    End If
                End If
                SearchSharesSubNodesUsers(selectednode, blnIsCanelled, blnCollect)
            Next

        Catch ex As Exception
            ' An exception in this method's own tests ends the walk of the remaining top-level
            ' nodes. Failures inside SearchSharesSubNodesUsers are caught there, so they cut short
            ' only that subtree.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "CollectSelectedUsers")
        End Try
    End Sub

    '   Description       :   Procdure for collecting Selected Users from the treeview.
    '   Argument/Input    :   treenode,is user already cancelled, selected files/folders.
    '   Returns           :   None.
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim selectednode As TreeNode
        Dim lstrDirName As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim blnIsSearchCanceled As Boolean = False
        Dim lintFolders As Integer = 0
        Try
            If (Not PresentNode Is Nothing) And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strServerName = PresentNode.Tag
            End If
            ' This is the same test as in CollectSelectedUsers, applied to the node passed in. The
            ' domain is the grandparent's text, or empty when the node sits fewer than two levels
            ' down. For a tree root > group > account, the account node gets the root's text.
            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                lstrDirName = PresentNode.Tag
                Dim lstrTempDirName As String = lstrDirName.Replace("*$^&@", "").Trim
                If (Not blnIsCancelled) AndAlso Not String.IsNullOrEmpty(lstrDirName) AndAlso lstrDirName.StartsWith("*$^&@") Then
                    AddAccountIfAbsent(lvwFolders, PresentNode.Text, lstrTempDirName, If(PresentNode.Parent Is Nothing OrElse PresentNode.Parent.Parent Is Nothing, "", PresentNode.Parent.Parent.Text))
                End If
            End If
            If PresentNode.Nodes.Count > 0 Then
                ' Each child is tested here and then tested again as PresentNode in the recursive
                ' call, with the same grandparent lookup. Both passes yield the same values, and
                ' the name check in AddAccountIfAbsent keeps only the first.
                For Each selectednode In PresentNode.Nodes
                    If Not (selectednode Is Nothing) Then
                        strServerName = ""
                        strServerName = selectednode.Tag
                        lstrDirName = String.Empty
                        If (selectednode.ImageKey = "checked1" And Not (selectednode.Tag = "server" Or selectednode.Tag = "scanserver")) Then
                            lstrDirName = selectednode.Tag
                            Dim lstrTempDirName As String = lstrDirName.Replace("*$^&@", "").Trim
                            If (Not blnIsCancelled) AndAlso Not String.IsNullOrEmpty(lstrDirName) AndAlso lstrDirName.StartsWith("*$^&@") Then
                                ' selectednode.Parent is PresentNode here and is never Nothing, so
                                ' only the grandparent needs the Nothing test.
                                AddAccountIfAbsent(lvwFolders, selectednode.Text, lstrTempDirName, If(selectednode.Parent.Parent Is Nothing, "", selectednode.Parent.Parent.Text))
                            End If

                        End If
                    End If
                    ' Recursion runs for every child, checked or not, so checked nodes below
                    ' unchecked ones are still found.
                    SearchSharesSubNodesUsers(selectednode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            ' A failure here ends the walk of this node's remaining children only; the caller's
            ' loop goes on.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SearchSharesSubNodes")
        End Try
    End Sub

    '   Description      : Procdure for collected  Add to the listview.
    '   Argument/Input   : Listview and string.
    '   Added to        : selected Accounts Tab Page
    Private Sub AddAccountIfAbsent(ByRef lvwTarget As Windows.Forms.ListView, ByRef AccountName As String, ByRef DirPath As String, ByVal DomainName As String)
        Try
            ' Both the presence test and the insert act on lvwSelectedAccounts, whatever list is
            ' passed as lvwTarget. The test is by AccountName alone, so the same account met again
            ' under another path is not added a second time.
            If DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, AccountName) = False Then
                AddAccountItem(lvwSelectedAccounts, AccountName, DirPath, DomainName)
                ' Selects the list's last row, relying on AddAccountItem having appended the new
                ' one at the end.
                lvwSelectedAccounts.Items.Item(lvwSelectedAccounts.Items.Count - 1).Selected = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "AddCollectedUsersToListview")
        End Try

    End Sub

    '   Description       :   Procdure for Removing the listview item from the list view.
    Private Sub OnRemoveClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ClearButton.Click
        RemoveListItem(lvwFolders)
        ' The Cancel button stays enabled only while folders remain in the list.
        cmdCancel.Enabled = lvwFolders.Items.Count > 0
    End Sub

    '   Description       :   Procdure for Removing the listview item from the list view.
    '   Argument/Input    :   Listview object.
    '   Returns           :   None.
    Public Sub RemoveListItem(ByRef lvFolder As Windows.Forms.ListView)
        Dim lobjListItem As Windows.Forms.ListViewItem
        Dim lintIndex As Integer = 0
        Try
            If lvFolder.SelectedItems.Count > 0 Then
                For Each lobjListItem In lvFolder.SelectedItems
                    ' The removed row's index is kept so that the selection can move to the row
                    ' that shifts into its place.
                    lintIndex = lobjListItem.Index
                    lvFolder.Items.Remove(lobjListItem)
                    ' SelectedServers is kept in step with the list by removing the entry named by
                    ' the row's text.
                    If Not SelectedServers Is Nothing And SelectedServers.Count > 0 Then
                        SelectedServers.Remove(lobjListItem.Text)
                    End If
                    If lvFolder.Items.Count > 0 Then
                        ' With five rows, removing index 1 leaves four, so the new index 1
                        ' (formerly 2) is selected. Removing index 4 also leaves four, but 4 is
                        ' not below the count, so index 3, the new last row, is selected.
                        If lvFolder.Items.Count > lintIndex Then
                            lvFolder.Items(lintIndex).Selected = True
                        Else
                            lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                        End If
                    End If
                Next
            Else
                ' With nothing selected, nothing is removed and the last row is selected instead,
                ' so a second click removes it.
                If lvFolder.Items.Count > 0 Then
                    lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                End If
            End If
            ' ClearButton's state is read from lvwFolders, not from the list passed in.
            ClearButton.Enabled = lvwFolders.Items.Count > 0
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "RemoveListItem")
            ' After a logged failure, the last remaining row is selected so the list still shows a
            ' selection.
            If lvFolder.Items.Count > 0 Then
                lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
            End If
        End Try
    End Sub

    '   Description       :   Procdure for clearing the selected accounts and the profile selection.
    Private Sub OnResetClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SelectAllButton.Click
        Try
            ' Resets the account choice by emptying the selected-accounts list and putting the
            ' prompt text back into the profile box through its Text property.
            If lvwSelectedAccounts.Items.Count > 0 Then
                lvwSelectedAccounts.Items.Clear()
            End If
            AccountComboBox.Text = "--Select a Profile--"
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "cmdReset_Click")
        End Try
    End Sub

    '   Description       :   Procdure for adding applying the selected permission nodes in the treeview.
    '   Argument/Input    :   treenode of treeview
    '   Returns           :   None.
    Private Sub CheckFullPermissionsForNode(ByVal SelectedNode As TreeNode)
        Dim lblnFullControl As Boolean = True
        Dim lauPermissions() As String
        ' lblnFullControl is always True, so each test reduces to whether the node's text equals
        ' the named level. Each branch lists the rights that level covers, from the broad levels
        ' down to the single special rights, and unchecks all of them. Text that matches no branch
        ' changes nothing.
        If lblnFullControl = (SelectedNode.Text = "Full Control") Then
            Dim lauPermissionsName() As String = New String() {"Modify", "Read", "Write", "Read and Execute (List folder contents)", "Delete", "Delete Subfolders and Files", _
                                                               "Change Permissions", "Take Ownership", "Traverse Folder/Execute File", "List Folder/Read Data", _
                                                               "Read Attributes", "Read Extended Attributes", "Read Permissions", "Create Files/Write Data", "Create Folders/Append Data", _
                                                               "Write Attributes", "Write Extended Attributes"}
            lauPermissions = lauPermissionsName
            SetPermissionNodesChecked(lauPermissions, False)
        ElseIf lblnFullControl = (SelectedNode.Text = "Modify") Then
            Dim lauPermissionsName() As String = New String() {"Read", "Write", "Read and Execute (List folder contents)", "Delete", "Traverse Folder/Execute File", _
                          "List Folder/Read Data", "Read Attributes", "Read Extended Attributes", "Read Permissions", "Create Files/Write Data", "Create Folders/Append Data", _
                          "Write Attributes", "Write Extended Attributes"}
            lauPermissions = lauPermissionsName
            SetPermissionNodesChecked(lauPermissions, False)
        ElseIf lblnFullControl = (SelectedNode.Text = "Read and Execute (List folder contents)") Then
            Dim lauPermissionsName() As String = New String() {"Read", "Traverse Folder/Execute File", "List Folder/Read Data", "Read Attributes", "Read Extended Attributes", "Read Permissions"}
            lauPermissions = lauPermissionsName
            SetPermissionNodesChecked(lauPermissions, False)
        ElseIf lblnFullControl = (SelectedNode.Text = "Read") Then
            Dim lauPermissionsName() As String = New String() {"List Folder/Read Data", "Read Attributes", "Read Extended Attributes", "Read Permissions"}
            lauPermissions = lauPermissionsName
            SetPermissionNodesChecked(lauPermissions, False)
        ElseIf lblnFullControl = (SelectedNode.Text = "Write") Then
            Dim lauPermissionsName() As String = New String() {"Create Files/Write Data", "Create Folders/Append Data", "Write Attributes", "Write Extended Attributes"}
            lauPermissions = lauPermissionsName
            SetPermissionNodesChecked(lauPermissions, False)
        End If
    End Sub

    '   Description       :   Procdure for adding applying the selected permission nodes in the treeview.
    '   Argument/Input    :   treenode of treeview
    '   Returns           :   None.
    Private Sub CheckFolderPermissionsForNode(ByVal SelectedNode As TreeNode)
        Dim lblnFullControl As Boolean = True
        Dim lauPermissions() As String
        ' Works like CheckFullPermissionsForNode but with shorter lists and it checks the matched
        ' nodes instead of unchecking them. For example, Read and Execute checks only Read and
        ' Traverse Folder/Execute File, and Full Control checks the basic levels plus the three
        ' special rights listed.
        If lblnFullControl = (SelectedNode.Text = "Full Control") Then
            Dim lauPermissionsName() As String = New String() {"Modify", "Read", "Write", "Read and Execute (List folder contents)", "Delete", "Delete Subfolders and Files", _
                                                               "Change Permissions", "Take Ownership"}
            lauPermissions = lauPermissionsName
            SetPermissionNodesChecked(lauPermissions, True)
        ElseIf lblnFullControl = (SelectedNode.Text = "Modify") Then
            Dim lauPermissionsName() As String = New String() {"Read", "Write", "Read and Execute (List folder contents)", "Delete"}
            lauPermissions = lauPermissionsName
            SetPermissionNodesChecked(lauPermissions, True)
        ElseIf lblnFullControl = (SelectedNode.Text = "Read and Execute (List folder contents)") Then
            Dim lauPermissionsName() As String = New String() {"Read", "Traverse Folder/Execute File"}
            lauPermissions = lauPermissionsName
            SetPermissionNodesChecked(lauPermissions, True)
        ElseIf lblnFullControl = (SelectedNode.Text = "Read") Then
            Dim lauPermissionsName() As String = New String() {"List Folder/Read Data", "Read Attributes", "Read Extended Attributes", "Read Permissions"}
            lauPermissions = lauPermissionsName
            SetPermissionNodesChecked(lauPermissions, True)
        ElseIf lblnFullControl = (SelectedNode.Text = "Write") Then
            Dim lauPermissionsName() As String = New String() {"Create Files/Write Data", "Create Folders/Append Data", "Write Attributes", "Write Extended Attributes"}
            lauPermissions = lauPermissionsName
            SetPermissionNodesChecked(lauPermissions, True)
        End If
    End Sub

    '   Description       :   Procdure for select and unselection of nodes in treeview.
    '   Argument/Input    :   arraystring , and boolean value.
    '   Returns           :   None.
    Private Sub SetPermissionNodesChecked(ByVal lauPermissions() As String, ByVal Selected As Boolean)
        Dim nodes As TreeNode
        Dim str As String
        ' Every top-level node is compared with every name, ignoring case under the invariant
        ' culture. Each name is also looked for among that node's direct children, and deeper
        ' levels are never searched. Setting Checked raises the tree's check events when the state
        ' changes, so any handlers on TreeViewPermissions run for each node changed.
        For Each nodes In TreeViewPermissions.Nodes
            For Each str In lauPermissions
                If String.Equals(nodes.Text, str, StringComparison.InvariantCultureIgnoreCase) Then
                    nodes.Checked = Selected
                End If
                SetChildNodesChecked(nodes, str, Selected)
            Next
        Next
    End Sub

    '   Description       :   Procedure for enable/disable the treenode while users uncheck or scanned treenode of treeview.
    '   Argument/Input    :   treenode, string, boolean value,.
    '   Returns           :   None.
    Private Sub SetChildNodesChecked(ByVal Parentnodes As TreeNode, ByVal strAcessType As String, ByVal Selected As Boolean)
        Dim Subnode As TreeNode
        ' Looks one level down only. A matching child is set regardless of its parent's state, and
        ' several children with the same text are all set.
        If Parentnodes.Nodes.Count > 0 Then
            For Each Subnode In Parentnodes.Nodes
                If String.Equals(Subnode.Text, strAcessType, StringComparison.InvariantCultureIgnoreCase) Then
                    Subnode.Checked = Selected
                End If
            Next
        End If
    End Sub

    '   Description       :   Procdure for Getting all accounts present in the selected share and add it to listview.
    '   Argument/Input    :   lstViewTo list view contorl.
    '   Returns           :   None.
    Private Sub LoadAccountsOfSelectedShares(ByRef lstViewTo As Windows.Forms.ListView)
        ' The list is emptied first, so its rows reflect only the paths now in lstViewTo.
        lvwSelectedAccounts.Items.Clear()
        Dim lFileInfo As System.IO.FileInfo
        Dim lDirectoryInfo As System.IO.DirectoryInfo
        Try
            ' _aceCount, _folderPath2, _serverName and the security objects are not declared in
            ' this method. After the loop they hold the values of the last item processed, and
            ' _aceCount also serves as BuildSummary's loop counter.
            For _aceCount = 0 To lstViewTo.Items.Count - 1
                Try
                    _folderPath2 = lstViewTo.Items.Item(_aceCount).Text
                    ' For a path without a leading double backslash the server name is empty, and
                    ' that empty name is passed as-is to the SID translation.
                    _serverName = GetServerNameFromUNCPath(_folderPath2)
                    ' Anything that is not an existing directory is treated as a file. A path that is
                    ' neither makes GetAccessControl throw; the error is logged and the loop goes on
                    ' to the next item.
                    If System.IO.Directory.Exists(_folderPath2) Then
                        lDirectoryInfo = New System.IO.DirectoryInfo(_folderPath2)
                        ' Only the access section of the security descriptor is requested; owner
                        ' and audit data are not read.
                        _directorySecurity = System.IO.Directory.GetAccessControl(_folderPath2, System.Security.AccessControl.AccessControlSections.Access)
                        If Not _directorySecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier)) Is Nothing Then
                            ' Rules come back with SIDs as identities and include inherited ones,
                            ' which are then filtered out, so only explicit entries become rows.
                            ' Each explicit entry gives one row keyed by the path, so an account
                            ' with both an allow and a deny entry appears twice.
                            For Each _accessRule In _directorySecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
                                If _accessRule.IsInherited = False Then
                                    _accountDisplayName = DomainTreeHelpers.TranslateAccountSid(_accessRule.IdentityReference, _serverName, _exportFilePath, _lastFolderPath)
                                    lvwSelectedAccounts.Items.Add(_folderPath2, _accountDisplayName, " ")
                                End If
                            Next
                        End If
                    Else
                        lFileInfo = New System.IO.FileInfo(_folderPath2)
                        _fileSecurity = System.IO.File.GetAccessControl(_folderPath2, System.Security.AccessControl.AccessControlSections.Access)
                        If Not _fileSecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier)) Is Nothing Then
                            ' The file branch requests explicit rules only, so the IsInherited
                            ' test never rejects one here, while the Nothing test above still uses
                            ' the wider call.
                            For Each _accessRule In _fileSecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
                                If _accessRule.IsInherited = False Then
                                    _accountDisplayName = DomainTreeHelpers.TranslateAccountSid(_accessRule.IdentityReference, _serverName, _exportFilePath, _lastFolderPath)
                                    lvwSelectedAccounts.Items.Add(_folderPath2, _accountDisplayName, " ")
                                End If
                            Next
                        End If
                    End If
                Catch ex As Exception
                    ' A path that cannot be read is logged, and the loop moves on to the next
                    ' item.
                    mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "AddallAccountofSelectedSharetolist")
                End Try
            Next _aceCount
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "AddallAccountofSelectedSharetolist")
        End Try
    End Sub

    '   Description       :   Procdure for loading the summary of report.
    Private Sub BuildSummary()
        Dim lintAccountCount As Integer = 0
        Dim lstrPermissionName As String
        Dim lstrFolder As String
        Dim lvwitem As ListViewItem
        Try
            lintAccountCount = 0
            ' The text box is rebuilt from scratch on each call, so calling this again after a
            ' change in the wizard refreshes the whole page.
            NotesTextBox.Clear()
            DomainTreeHelpers.MakeBold("" & vbCrLf & "", NotesTextBox)
            DomainTreeHelpers.MakeBold("Selected Revoke Mode:" & vbCrLf & "", NotesTextBox)
            ' RevokeMode 0 means revoke all accounts; any other value is treated as revoking
            ' selected accounts.
            If RevokeMode = 0 Then
                DomainTreeHelpers.MakeNormal("Revoke all existing accounts and their permissions from the selected shared folder(s)/file(s)." & vbCrLf & "", NotesTextBox)
            Else
                DomainTreeHelpers.MakeNormal("Revoke the selected set of accounts and their permissions from the selected shared folder(s)/file(s)." & vbCrLf & "", NotesTextBox)
            End If
            If ApplySubdirsCheckBox.Checked Then
                DomainTreeHelpers.MakeNormal("Apply to all the sub-folders." & vbCrLf & "", NotesTextBox)
            End If
            If FilesCheckBox2.Checked Then
                DomainTreeHelpers.MakeNormal("Include files present inside folders. " & vbCrLf & "", NotesTextBox)
            End If
            DomainTreeHelpers.MakeBold("" & vbCrLf & "", NotesTextBox)
            DomainTreeHelpers.MakeBold("Selected shared folder(s)/file(s):" & vbCrLf & "", NotesTextBox)
            For _aceCount = 0 To lvwFolders.Items.Count - 1
                lstrFolder = lvwFolders.Items(_aceCount).Text
                ' Folders are numbered from 1. The row at index 0 prints as "1. " followed by its
                ' path.
                DomainTreeHelpers.MakeNormal(CStr(_aceCount + 1) & "." & Space(1) & lstrFolder & vbCrLf & "", NotesTextBox)
            Next
            ' In mode 0 the summary ends after the folder list, because the account and permission
            ' sections apply only to a selective revoke.
            If RevokeMode = 0 Then
            Else
                DomainTreeHelpers.MakeBold("" & vbCrLf & "", NotesTextBox)
                DomainTreeHelpers.MakeBold("Accounts selection mode:" & vbCrLf & "", NotesTextBox)
                ' With ReplaceRadio checked, only the all-accounts line is written. Otherwise each
                ' row of lvwSelectedAccounts is listed with its text trimmed, numbered from 1.
                If ReplaceRadio.Checked Then
                    DomainTreeHelpers.MakeNormal("All existing explicit accounts." & vbCrLf & "", NotesTextBox)
                Else
                    DomainTreeHelpers.MakeNormal("Selected accounts." & vbCrLf & "", NotesTextBox)
                    DomainTreeHelpers.MakeBold("" & vbCrLf & "", NotesTextBox)
                    DomainTreeHelpers.MakeBold("Accounts:" & vbCrLf & "", NotesTextBox)
                    lintAccountCount = 1
                    For Each lvwitem In lvwSelectedAccounts.Items
                        _accountName = lvwitem.Text.Trim
                        DomainTreeHelpers.MakeNormal(CStr(lintAccountCount) & "." & Space(1) & _accountName & vbCrLf & "", NotesTextBox)
                        lintAccountCount = lintAccountCount + 1
                    Next
                End If
                DomainTreeHelpers.MakeBold("" & vbCrLf & "", NotesTextBox)
                DomainTreeHelpers.MakeBold("Permissions selection mode:" & vbCrLf & "", NotesTextBox)
                If ApplyToAllRadio.Checked Then
                    If ReplaceCheckBox.Checked Then
                        DomainTreeHelpers.MakeNormal("Selected permissions with exact permissions match" & vbCrLf & "", NotesTextBox)
                    Else
                        DomainTreeHelpers.MakeNormal("Selected permissions" & vbCrLf & "", NotesTextBox)
                    End If
                    ' The Permissions heading and list are left out when ApplyPermissionList is
                    ' empty.
                    If ApplyPermissionList.Count > 0 Then
                        DomainTreeHelpers.MakeBold("" & vbCrLf & "", NotesTextBox)
                        DomainTreeHelpers.MakeBold("Permissions:" & vbCrLf & "", NotesTextBox)
                        ' lintAccountCount is reused as the permission counter and restarts at 1.
                        lintAccountCount = 1
                        For Each lstrPermissionName In ApplyPermissionList
                            DomainTreeHelpers.MakeNormal(CStr(lintAccountCount) & "." & Space(1) & lstrPermissionName & vbCrLf & "", NotesTextBox)
                            lintAccountCount = lintAccountCount + 1
                        Next
                    End If
                    DomainTreeHelpers.MakeBold("" & vbCrLf & "", NotesTextBox)
                    DomainTreeHelpers.MakeBold("Access control type:" & vbCrLf & "", NotesTextBox)
                    ' InheritCheckBox stands for Allow here and DenyCheckBox for Deny. With
                    ' neither checked, the heading is written with no line under it.
                    If InheritCheckBox.Checked And DenyCheckBox.Checked Then
                        DomainTreeHelpers.MakeNormal("Allow and Deny" & vbCrLf & "", NotesTextBox)
                    ElseIf InheritCheckBox.Checked Then
                        DomainTreeHelpers.MakeNormal("Allow" & vbCrLf & "", NotesTextBox)
                    ElseIf DenyCheckBox.Checked Then
                        DomainTreeHelpers.MakeNormal("Deny" & vbCrLf & "", NotesTextBox)
                    End If
                Else
                    ' When ApplyToAllRadio is not checked, the summary states that all existing
                    ' permissions are revoked and lists none.
                    DomainTreeHelpers.MakeNormal("All existing permissions" & vbCrLf & "", NotesTextBox)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "LoadSummary")
        End Try
    End Sub

    '   Description       :   Function for getting the server name form the UNC path.
    '   Argument/Input    :   string.
    '   Returns           :   string.
    Public Function GetServerNameFromUNCPath(ByVal ShareFolderUNCPath As String) As String
        Dim dwShareNameArray() As String
        Dim strHostAndPath As String
        GetServerNameFromUNCPath = String.Empty
        Try
            ' For example, \\srv01\share\dir loses its two leading backslashes to give
            ' srv01\share\dir, and the first piece of the split, srv01, is returned. A path
            ' without the leading pair, such as a drive path, returns empty. A null path also
            ' returns empty, because StartsWith throws and the exception is logged.
            If ShareFolderUNCPath.StartsWith("\\") Then
                strHostAndPath = ShareFolderUNCPath.Remove(0, 2)
                dwShareNameArray = Split(strHostAndPath, "\")
                GetServerNameFromUNCPath = dwShareNameArray(0)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "GetServerNameFromUNCPath")
        End Try
    End Function

    ''' <summary>
    ''' Keeps RevokeMode in step with ApplyToFilesRadio: checked gives the selective mode 1,
    ''' unchecked gives 0. While exactly one of the two radios is checked, this handler and the one
    ''' below write the same value, so the order in which their events fire does not matter.
    ''' </summary>
    Private Sub OnSelectedRevokeChecked(sender As Object, e As EventArgs) Handles ApplyToFilesRadio.CheckedChanged
        If ApplyToFilesRadio.Checked Then
            RevokeMode = 1
        Else
            RevokeMode = 0
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the handler above for ApplyToFolderRadio: checked gives mode 0, revoke all
    ''' accounts, and unchecked gives 1.
    ''' </summary>
    Private Sub OnAllRevokeChecked(sender As Object, e As EventArgs) Handles ApplyToFolderRadio.CheckedChanged
        If ApplyToFolderRadio.Checked Then
            RevokeMode = 0
        Else
            RevokeMode = 1
        End If
    End Sub


End Class
End Namespace
