' Handles the account and shared-folder steps of the revoke-permission wizard. Typed account names
' are checked and added to lvwSelectedAccounts, account profiles are created or edited through
' DomainTreeHelpers, and accounts picked in the domain scanner dialog go to CollectSelectedUsers.
' The share methods walk a share tree in which a ticked node has the image key "checked1" and its
' string Tag marks what kind of node it is. A walk starts at CollectSelectedShares (or its 34
' variant) for the top-level nodes and recurses through SearchSharesSubNodes; two flags decide
' whether it fills the shared SelectedServers collection, adds rows to lvwFolders through
' AddSharedFolderItem2, or both. Errors inside the Try blocks are logged through WriteToLog and
' are not raised to the caller.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSManagerCommon
Imports ReportScheduling


Namespace NTFSMANAGER
Partial Public Class frmRevokePermissionWizard
    Inherits System.Windows.Forms.Form

#Region " Setting Specify User or group account for Revoke permission "

    ''' <summary>
    ''' Adds the typed account to lvwSelectedAccounts. "Everyone" in any letter case is accepted
    ''' without validation, and every other name must pass mGlob.IsValidAccountName. A name already
    ''' in the list, as judged by ListItemPresent, gets a warning and stays in the text box.
    ''' </summary>
    Private Sub AddAccountClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BrowseButton2.Click
        ' blnAdd starts False, so blank or whitespace-only input skips validation and falls
        ' through to the format warning.
        Dim blnAdd As Boolean
        Dim strUNCAccountName As String
        Dim strAccountName As String = String.Empty
        ' Trimmed so that surrounding spaces are not part of the name that is validated, compared
        ' and stored.
        strUNCAccountName = Trim(AccountSearchTextBox.Text)
        If (Not String.IsNullOrEmpty(strUNCAccountName)) Then
            If Not String.Equals("Everyone", strUNCAccountName, StringComparison.InvariantCultureIgnoreCase) Then
                blnAdd = mGlob.IsValidAccountName(strUNCAccountName)
            Else
                blnAdd = True
            End If
        End If
        If blnAdd Then
            If Not DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, strUNCAccountName) Then
                ' The item key is the lower-cased name and the display text keeps the typed
                ' casing, so "DOMAIN\Admins" is stored under the key "domain\admins". The box is
                ' cleared only on success, which leaves a rejected name in place for the user to
                ' correct.
                lvwSelectedAccounts.Items.Add(LCase(strUNCAccountName), strUNCAccountName, "")
                AccountSearchTextBox.Text = String.Empty
            Else
                MessageBox.Show(mGlob.Quotes(strUNCAccountName) & " already exists in the list.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        ' Runs after every attempt, accepted or not, so the list keeps a selected item whenever it
        ' has any.
        If lvwSelectedAccounts.Items.Count > 0 Then lvwSelectedAccounts.Items(0).Selected = True
        If AccountSearchTextBox.Enabled Then AccountSearchTextBox.Focus()

    End Sub

    ''' <summary>
    ''' Passes the account combo box to DomainTreeHelpers, which does the profile creation.
    ''' </summary>
    Private Sub CreateProfileClick(ByVal sender As Object, ByVal e As System.EventArgs)
        DomainTreeHelpers.CreateAccountProfile(AccountComboBox)
    End Sub

    ''' <summary>
    ''' Opens the profile named by the selected combo entry for editing. Nothing happens when the
    ''' list is empty, nothing is selected, or the selected entry's item data is -1.
    ''' </summary>
    Private Sub EditProfileClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim strSelectedProf As String = String.Empty
        Dim strLBText As String = String.Empty

        Try
            If AccountComboBox.Items.Count > 0 Then
                If AccountComboBox.SelectedIndex >= 0 Then
                    If Not GetItemData(AccountComboBox, AccountComboBox.SelectedIndex) = -1 Then
                        strSelectedProf = GetItemString(AccountComboBox, AccountComboBox.SelectedIndex)

                        DomainTreeHelpers.EditAccountProfile(strSelectedProf)

                    End If
                End If
            End If

        Catch ex As Exception
            ' In a Catch block VB fills the Err object from the caught exception, so its number
            ' and description are what gets logged.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "cmdEditUserProf_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the domain scanner dialog modally. Only an OK result passes its server tree to
    ''' CollectSelectedUsers, with both flags False. The dialog is disposed after a normal close,
    ''' whatever the result, and ReservedHook runs after that.
    ''' </summary>
    Private Sub BrowseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveFolderButton.Click

        Dim frmAccLoadObj As New NTFSManagerDomainScanner.frmAccLoadDlg
        Dim frmMyDialogRes As DialogResult
        Try
            frmMyDialogRes = frmAccLoadObj.ShowDialog
            If frmMyDialogRes = Windows.Forms.DialogResult.OK Then
                CollectSelectedUsers(frmAccLoadObj.tvwUserListServers, False, False)
            End If
            frmAccLoadObj.Dispose()
            frmAccLoadObj = Nothing
            ReservedHook()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "cmdBrowse_Click_Click")
        End Try
    End Sub
#End Region

#Region "Specify User or Group account For Revoke permissions -Tool Tips Added"

    ''' <summary>
    ''' Shows the account-name format help as a balloon on AccountSearchTextBox when
    ''' RemoveAccountButton is clicked.
    ''' </summary>
    Private Sub ShowAccountTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveAccountButton.Click
        ShowTooltip("Enter user or group account names for which you" & vbCrLf & _
                    "would like to Revoke permissions on files/folders. " & vbCrLf & vbCrLf & _
                    "Example. " & vbCrLf & _
                    "For Builtin account, BUILTIN\Administrators" & vbCrLf & _
                    "For domain account, <Domain Name>\<account Name>" & vbCrLf & _
                    "For Local account, <Server Name>\<Account name>", _
                    AccountSearchTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub
#End Region

#Region " Collecting Data for Shared Folders  "

    ''' <summary>
    ''' Variant of CollectSelectedShares for trees where a share's grandparent may be a node tagged
    ''' "WKC" or "DC", in which case the server name comes from the great-grandparent instead. It
    ''' handles only the top-level nodes itself and hands each subtree to SearchSharesSubNodes, not
    ''' SearchSharesSubNodes34, so the deeper levels get the plain grandparent lookup.
    ''' </summary>
    Public Sub CollectSelectedShares34(ByRef trvShareFolder As System.Windows.Forms.TreeView, _
                                     ByVal blnIsCanelled As Boolean, _
                                     ByVal blnCollect As Boolean)

        Dim objfoundnode As System.Windows.Forms.TreeNode
        Dim strSharedFolderTagText As String = String.Empty
        Dim strSharedFolderText As String = String.Empty
        Dim objFolderToScan As SharedFolderOptions
        Dim mblnIncludeSubFolders As Boolean = False
        Dim mintSubFolderLevel As Integer = 0
        Dim strShareName As String

        Try
            For Each objfoundnode In trvShareFolder.Nodes
                ' A top-level node feeds SelectedServers only when it is ticked, is not tagged
                ' "server" or "scanserver", and its tag is exactly "#SHARE#"; below the top level
                ' the prefix test is used instead.
                If (Not objfoundnode Is Nothing) And (objfoundnode.ImageKey = "checked1") And Not (objfoundnode.Tag = "server" Or objfoundnode.Tag = "scanserver") Then
                    strSharedFolderTagText = objfoundnode.Tag 'Condition checked by create Account audit and permission Revoke
                    If blnCollect AndAlso (Not String.IsNullOrEmpty(strSharedFolderTagText)) AndAlso (strSharedFolderTagText = "#SHARE#") Then 'Checked by Create Account Audit
                        objFolderToScan = New SharedFolderOptions
                        objFolderToScan.SharedFolderName = objfoundnode.Text
                        mblnIncludeSubFolders = objFolderToScan.IncludeSubFolders
                        mintSubFolderLevel = objFolderToScan.SubFolderLevel
                        ' VB Collection.Add raises an error on a duplicate key, so the lower-cased
                        ' text is checked first; "Share1" and "SHARE1" count as the same entry.
                        If Not SelectedServers.Contains(LCase(objfoundnode.Text)) Then
                            SelectedServers.Add(objFolderToScan, LCase(objfoundnode.Text))
                        End If
                        objFolderToScan = Nothing
                    End If
                End If

                If (objfoundnode.ImageKey = "checked1") And Not (objfoundnode.Tag = "server" Or objfoundnode.Tag = "scanserver") Then
                    strSharedFolderText = objfoundnode.Tag 'Condition checked by Permission Revoke Audit
                    ' blnIsCanelled only blocks the list rows; when blnCollect is True the same
                    ' call can still fill SelectedServers.
                    If Not blnIsCanelled AndAlso (Not String.IsNullOrEmpty(strSharedFolderText)) AndAlso strSharedFolderText.StartsWith("*$^&@") Then
                        strShareName = strSharedFolderText.Replace("*$^&@", "").Trim()
                        ' The row's server name is taken from two levels up, or from three when
                        ' that grandparent is tagged "WKC" or "DC". For a share "Data" whose
                        ' grandparent is tagged "DC" and whose great-grandparent reads "CORP", the
                        ' row gets "CORP".
                        If objfoundnode.Parent.Parent.Tag = "WKC" Or objfoundnode.Parent.Parent.Tag = "DC" Then 'Checked by Permission Revoke 
                            AddSharedFolderItem2(lvwFolders, objfoundnode.Text, objfoundnode.Parent.Parent.Parent.Text) 'Checked by Permission Revoke 
                        Else
                            AddSharedFolderItem2(lvwFolders, objfoundnode.Text, objfoundnode.Parent.Parent.Text) 'Checked by Permission Revoke 
                        End If
                    End If
                End If
                ' Each top-level node is descended into whether or not it is ticked, so ticked
                ' shares under unticked parents are still found.
                Call SearchSharesSubNodes(objfoundnode, blnIsCanelled, blnCollect)

            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "CollectSelectedShares")
        End Try

    End Sub

    ''' <summary>
    ''' Same steps as SearchSharesSubNodes except for the "WKC"/"DC" server lookup; its recursive
    ''' calls go to SearchSharesSubNodes, so only this one level uses that lookup.
    ''' </summary>
    Public Sub SearchSharesSubNodes34(ByRef PresentNode As TreeNode, _
                                    ByVal blnIsCancelled As Boolean, _
                                    ByVal blnCollect As Boolean)
        Dim nd As TreeNode
        Dim strSharedFolderTagText As String = String.Empty
        Dim strSharedFolderText As String = String.Empty
        Dim objFolderToScan As SharedFolderOptions
        Dim mblnIncludeSubFolders As Boolean = False
        Dim mintSubFolderLevel As Integer = 0

        Try
            If (Not PresentNode Is Nothing) And (PresentNode.ImageKey = "checked1") And _
            Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then

                strSharedFolderTagText = PresentNode.Tag 'Condition checked by create Account audit and permission Revoke
                If blnCollect AndAlso (Not String.IsNullOrEmpty(strSharedFolderTagText)) AndAlso strSharedFolderTagText.StartsWith("*$^&@") Then 'Checked by Create Account Audit
                    objFolderToScan = New SharedFolderOptions
                    objFolderToScan.SharedFolderName = PresentNode.Text
                    mblnIncludeSubFolders = objFolderToScan.IncludeSubFolders
                    mintSubFolderLevel = objFolderToScan.SubFolderLevel
                    If Not SelectedServers.Contains(LCase(PresentNode.Text)) Then
                        SelectedServers.Add(objFolderToScan, LCase(PresentNode.Text))
                    End If
                    objFolderToScan = Nothing
                End If
            End If

            If (PresentNode.ImageKey = "checked1") And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strSharedFolderText = PresentNode.Tag 'Condition checked by Permission Revoke Audit
            End If
            ' This test sits outside the ticked check, but strSharedFolderText stays empty unless
            ' the node is ticked and not a server node, so such nodes never add a row.
            If Not blnIsCancelled AndAlso (Not String.IsNullOrEmpty(strSharedFolderText)) AndAlso strSharedFolderText.StartsWith("*$^&@") Then
                If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Then 'Checked by Permission Revoke
                    AddSharedFolderItem2(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text) 'Checked by Permission Revoke
                Else
                    AddSharedFolderItem2(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text) 'Checked by Permission Revoke
                End If
            End If

            ' Each child is tested in this loop and then again as PresentNode in the recursive
            ' call below; the Contains guards keep SelectedServers at one entry per lower-cased
            ' name.
            If PresentNode.Nodes.Count > 0 Then
                For Each nd In PresentNode.Nodes
                    If Not nd Is Nothing Then
                        strSharedFolderTagText = String.Empty
                        strSharedFolderTagText = nd.Tag 'Condition checked by create Account audit and permission Revoke
                        ' Children are collected only when ticked and tagged with the share prefix.
                        If blnCollect AndAlso nd.ImageKey = "checked1" AndAlso (Not String.IsNullOrEmpty(strSharedFolderTagText)) AndAlso strSharedFolderTagText.StartsWith("*$^&@") Then 'Checked by Create Account Audit
                            objFolderToScan = New SharedFolderOptions
                            objFolderToScan.SharedFolderName = nd.Text
                            mblnIncludeSubFolders = objFolderToScan.IncludeSubFolders
                            mintSubFolderLevel = objFolderToScan.SubFolderLevel
                            If Not SelectedServers.Contains(LCase(nd.Text)) Then
                                SelectedServers.Add(objFolderToScan, LCase(nd.Text))
                            End If
                            objFolderToScan = Nothing
                        End If

                        ' Cleared for each child so that a tag left over from the previous child
                        ' cannot produce a row for one that is unticked or a server node.
                        strSharedFolderText = String.Empty
                        If (nd.ImageKey = "checked1") And Not (nd.Tag = "server" Or nd.Tag = "scanserver") Then
                            strSharedFolderText = nd.Tag 'Condition checked by Permission Revoke Audit
                            If Not blnIsCancelled AndAlso (Not String.IsNullOrEmpty(strSharedFolderText)) AndAlso strSharedFolderText.StartsWith("*$^&@") Then
                                If nd.Parent.Parent.Tag = "WKC" Or nd.Parent.Parent.Tag = "DC" Then 'Checked by Permission Revoke
                                    AddSharedFolderItem2(lvwFolders, nd.Text, nd.Parent.Parent.Parent.Text) 'Checked by Permission Revoke
                                Else
                                    AddSharedFolderItem2(lvwFolders, nd.Text, nd.Parent.Parent.Text) 'Checked by Permission Revoke
                                End If
                            End If
                        End If
                    End If
                    ' Recurses into every child whatever its tick state, so the walk reaches the
                    ' whole subtree.
                    Call SearchSharesSubNodes(nd, blnIsCancelled, blnCollect)
                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for a share walk. With blnCollect True it fills SelectedServers with new
    ''' SharedFolderOptions, and with blnIsCanelled True it adds no rows to lvwFolders. Top-level
    ''' nodes are tested here, each subtree goes through SearchSharesSubNodes, and the first folder
    ''' row is selected at the end. The Try wraps the whole loop, so an error ends the walk for the
    ''' remaining nodes and is only logged.
    ''' </summary>
    Public Sub CollectSelectedShares(ByRef trvShareFolder As System.Windows.Forms.TreeView, _
                                     ByVal blnIsCanelled As Boolean, _
                                     ByVal blnCollect As Boolean)

        Dim objfoundnode As System.Windows.Forms.TreeNode
        Dim strSharedFolderTagText As String = String.Empty
        Dim strSharedFolderText As String = String.Empty
        Dim objFolderToScan As SharedFolderOptions
        Dim mblnIncludeSubFolders As Boolean = False
        Dim mintSubFolderLevel As Integer = 0

        Try
            For Each objfoundnode In trvShareFolder.Nodes
                ' A top-level node must be tagged exactly "#SHARE#" to be collected, while the
                ' rows below test for the share prefix.
                If (Not objfoundnode Is Nothing) And (objfoundnode.ImageKey = "checked1") And Not (objfoundnode.Tag = "server" Or objfoundnode.Tag = "scanserver") Then
                    strSharedFolderTagText = objfoundnode.Tag 'Condition checked by create Account audit and permission Revoke
                    If blnCollect AndAlso (Not String.IsNullOrEmpty(strSharedFolderTagText)) AndAlso (strSharedFolderTagText = "#SHARE#") Then 'Checked by Create Account Audit
                        objFolderToScan = New SharedFolderOptions
                        objFolderToScan.SharedFolderName = objfoundnode.Text
                        mblnIncludeSubFolders = objFolderToScan.IncludeSubFolders
                        mintSubFolderLevel = objFolderToScan.SubFolderLevel
                        ' Keys are lower-cased node text, and the Contains check avoids the error
                        ' Collection.Add raises on a duplicate key.
                        If Not SelectedServers.Contains(LCase(objfoundnode.Text)) Then
                            SelectedServers.Add(objFolderToScan, LCase(objfoundnode.Text))
                        End If
                        objFolderToScan = Nothing
                    End If
                End If

                If (objfoundnode.ImageKey = "checked1") And Not (objfoundnode.Tag = "server" Or objfoundnode.Tag = "scanserver") Then
                    strSharedFolderText = objfoundnode.Tag 'Condition checked by Permission Revoke Audit
                    If Not blnIsCanelled AndAlso (Not String.IsNullOrEmpty(strSharedFolderText)) AndAlso strSharedFolderText.StartsWith("*$^&@") Then
                        ' The row's server column is the text of the node two levels above the
                        ' share.
                        AddSharedFolderItem2(lvwFolders, objfoundnode.Text, objfoundnode.Parent.Parent.Text) 'Checked by Permission Revoke
                    End If
                End If
                ' Every top-level node's subtree is walked, ticked or not.
                Call SearchSharesSubNodes(objfoundnode, blnIsCanelled, blnCollect)

            Next
            ' Leaves a current item in lvwFolders after a walk that added any row.
            If lvwFolders.Items.Count > 0 Then lvwFolders.Items(0).Selected = True
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "CollectSelectedShares")
        End Try

    End Sub

    ''' <summary>
    ''' Recursive step of the share walk, with the same flags as CollectSelectedShares. It tests
    ''' PresentNode, then each direct child, then recurses into each child, so a child is tested
    ''' once by its parent's loop and again at the top of its own call.
    ''' </summary>
    Public Sub SearchSharesSubNodes(ByRef PresentNode As TreeNode, _
                                    ByVal blnIsCancelled As Boolean, _
                                    ByVal blnCollect As Boolean)
        Dim nd As TreeNode
        Dim strSharedFolderTagText As String = String.Empty
        Dim strSharedFolderText As String = String.Empty
        Dim objFolderToScan As SharedFolderOptions
        Dim mblnIncludeSubFolders As Boolean = False
        Dim mintSubFolderLevel As Integer = 0

        Try
            ' The same collection rule as for children: the node must be ticked, must not be a
            ' server node, and its tag must start with the share prefix.
            If (Not PresentNode Is Nothing) And (PresentNode.ImageKey = "checked1") And _
            Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then

                strSharedFolderTagText = PresentNode.Tag 'Condition checked by create Account audit and permission Revoke
                If blnCollect AndAlso (Not String.IsNullOrEmpty(strSharedFolderTagText)) AndAlso strSharedFolderTagText.StartsWith("*$^&@") Then 'Checked by Create Account Audit
                    objFolderToScan = New SharedFolderOptions
                    objFolderToScan.SharedFolderName = PresentNode.Text
                    mblnIncludeSubFolders = objFolderToScan.IncludeSubFolders
                    mintSubFolderLevel = objFolderToScan.SubFolderLevel
                    If Not SelectedServers.Contains(LCase(PresentNode.Text)) Then
                        SelectedServers.Add(objFolderToScan, LCase(PresentNode.Text))
                    End If
                    objFolderToScan = Nothing
                End If
            End If

            If (PresentNode.ImageKey = "checked1") And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strSharedFolderText = PresentNode.Tag 'Condition checked by Permission Revoke Audit
            End If
            ' strSharedFolderText is set only for a ticked non-server node, so an empty value here
            ' means no row is added.
            If Not blnIsCancelled AndAlso (Not String.IsNullOrEmpty(strSharedFolderText)) AndAlso strSharedFolderText.StartsWith("*$^&@") Then
                ' The server name for the row is the grandparent's text; a node whose grandparent
                ' reads "FS01" gets "FS01".
                AddSharedFolderItem2(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text) 'Checked by Permission Revoke
            End If

            If PresentNode.Nodes.Count > 0 Then
                For Each nd In PresentNode.Nodes
                    If Not nd Is Nothing Then
                        strSharedFolderTagText = String.Empty
                        strSharedFolderTagText = nd.Tag 'Condition checked by create Account audit and permission Revoke
                        ' Children are collected only when ticked and tagged with the share prefix.
                        If blnCollect AndAlso nd.ImageKey = "checked1" AndAlso (Not String.IsNullOrEmpty(strSharedFolderTagText)) AndAlso strSharedFolderTagText.StartsWith("*$^&@") Then 'Checked by Create Account Audit
                            objFolderToScan = New SharedFolderOptions
                            objFolderToScan.SharedFolderName = nd.Text
                            mblnIncludeSubFolders = objFolderToScan.IncludeSubFolders
                            mintSubFolderLevel = objFolderToScan.SubFolderLevel
                            ' SelectedServers is created here on first use if it does not exist
                            ' yet; the other add sites in this file use it as they find it.
                            If SelectedServers Is Nothing Then SelectedServers = New Collection
                            If Not SelectedServers.Contains(LCase(nd.Text)) Then
                                SelectedServers.Add(objFolderToScan, LCase(nd.Text))
                            End If
                            objFolderToScan = Nothing
                        End If

                        ' Reset for each child so that one child's tag cannot carry over and add a
                        ' row for the next.
                        strSharedFolderText = String.Empty
                        If (nd.ImageKey = "checked1") And Not (nd.Tag = "server" Or nd.Tag = "scanserver") Then
                            strSharedFolderText = nd.Tag 'Condition checked by Permission Revoke Audit
                            ' With blnIsCancelled True no rows are added, although SelectedServers
                            ' can still be filled above.
                            If Not blnIsCancelled AndAlso (Not String.IsNullOrEmpty(strSharedFolderText)) AndAlso strSharedFolderText.StartsWith("*$^&@") Then
                                AddSharedFolderItem2(lvwFolders, nd.Text, nd.Parent.Parent.Text) 'Checked by Permission Revoke
                            End If
                        End If
                    End If
                    ' The recursion is what reaches grandchildren and deeper; its only limit is
                    ' the depth of the tree.
                    Call SearchSharesSubNodes(nd, blnIsCancelled, blnCollect)
                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SearchSharesSubNodes")
        End Try
    End Sub

#End Region

End Class
End Namespace
