' Fills and edits the wizard's selected-accounts list view from several sources: account rows read
' from a back-end database, names typed into the search box, and accounts picked in a separate
' browse dialog. The database can be an Access MDB reached through late-bound ADODB, or SQL Server
' reached through the mGlob helpers. Both database loaders build a query filtered on a UNC-style
' server name and walk the recordset forward. They skip names already listed and stop early once
' the shared _cancelRequested flag is set. Each row becomes an item whose text is the account
' name, plus a subitem at index 1 holding the account type, with the server name in that subitem's
' Tag; MergeListItems reads the same layout.
Imports Pelvera.NTFSManager.Common
Imports NTFSMANAGER.NTFSManagerCommon
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports ReportScheduling

Namespace NTFSMANAGER

    Partial Public Class frmGrantPermissionWizard
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Loads the accounts from tblAllAccounts, or from EnumerationtblAllAccounts in the named
        ''' SQL database, whose ServerName equals "\\" plus ServerName. Under On Error Resume Next a
        ''' failing statement is skipped and execution carries on, so no error reaches the caller.
        ''' When an open helper returns False, the list is left unchanged.
        ''' </summary>
        Public Sub AddAllWksAccountsListToListView(ByRef ServerName As String, ByRef strDBName As String)
            On Error Resume Next
            Dim strSql As String = String.Empty
            Dim objConn As Object = Nothing
            Dim objRS As Object = Nothing
            ' The query text depends on the back end: the MDB form names a local table, and the
            ' SQL form qualifies the table with the bracketed database name and the dbo schema. If
            ' BackEndDatabase matches neither option, strSql stays empty and neither branch below
            ' runs.
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                ' Example: ServerName "FS01" gives the filter [ServerName]= '\\FS01'; any single
                ' quote in the name is doubled by SqlTextLiteral.
                strSql = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]= " & SqlTextLiteral("\\" + ServerName)
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                strSql = "Select [Account Name],[Account Type],[ServerName] from " & SqlBracketName(strDBName) & ".dbo.[EnumerationtblAllAccounts] where [ServerName]= " & SqlTextLiteral("\\" + ServerName)
            End If
            ' On the MDB path the connection and recordset are created late-bound, and the
            ' recordset is opened forward-only, so rows are read once and in order.
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                objConn = CreateObject("ADODB.Connection")
                objRS = CreateObject("ADODB.Recordset")
                If (mGlob.OpenConnection(objConn, strDBName) = True) Then
                    If (mGlob.OpenRecordSet(objRS, strSql, objConn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockBatchOptimistic) = True) Then
                        ' Each row's account is added at most once, because names already in
                        ' lvwSelectedAccounts are skipped, and every newly added row is selected.
                        ' _cancelRequested is checked before each row, so a cancel stops the loop
                        ' without reading further.
                        Do While objRS.EOF = False
                            If (Me._cancelRequested = True) Then
                                Exit Do
                            End If
                            If DomainTreeHelpers.ListItemPresent(Me.lvwSelectedAccounts, objRS("Account Name").value.ToString()) = False Then
                                Me.AddAccountItem(Me.lvwSelectedAccounts, CStr(objRS("Account Name").value), CStr(objRS("Account Type").value), CStr(objRS("ServerName").value))
                                ' The item just added is the last one, so Count - 1 addresses it.
                                Me.lvwSelectedAccounts.Items(Me.lvwSelectedAccounts.Items.Count - 1).Selected = True
                            End If
                            objRS.MoveNext()
                        Loop
                    End If
                End If
                ' Called whether or not the open calls succeeded.
                mGlob.CloseConnection(objConn)
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                ' On the SQL path the mGlob Ex helpers open the connection and recordset. The
                ' connection is closed only when it was actually opened.
                If (mGlob.OpenDBConnectionEx(objConn, strDBName) = True) Then
                    If (mGlob.OpenRecordsetEx(objConn, objRS, strSql) = True) Then
                        ' Same per-row handling and cancel check as the MDB loop above.
                        Do While objRS.EOF = False
                            If (Me._cancelRequested = True) Then
                                Exit Do
                            End If
                            If DomainTreeHelpers.ListItemPresent(Me.lvwSelectedAccounts, objRS("Account Name").value.ToString()) = False Then
                                Me.AddAccountItem(Me.lvwSelectedAccounts, CStr(objRS("Account Name").value), CStr(objRS("Account Type").value), CStr(objRS("ServerName").value))
                                Me.lvwSelectedAccounts.Items(Me.lvwSelectedAccounts.Items.Count - 1).Selected = True
                            End If
                            objRS.MoveNext()
                        Loop
                    End If
                    mGlob.CloseDBConnectionEx(objConn)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same flow, duplicate check, cancel check and row layout as
        ''' AddAllWksAccountsListToListView, but it reads the domain-controller tables:
        ''' tblDCAllAccounts, or EnumerationtblDCAllAccounts in the named SQL database.
        ''' </summary>
        Public Sub AddDCAllAccountsListToListView(ByRef strServerName As String, ByRef strDBName As String)
            On Error Resume Next
            Dim strSql As String = String.Empty
            Dim objConn As Object = Nothing
            Dim objRS As Object = Nothing
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                strSql = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = " + SqlTextLiteral("\\" + strServerName)
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                strSql = "Select [Account Name],[Account Type],[ServerName] from " & SqlBracketName(strDBName) & ".dbo.[EnumerationtblDCAllAccounts] where [ServerName] = " + SqlTextLiteral("\\" + strServerName)
            End If
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                objConn = CreateObject("ADODB.Connection")
                objRS = CreateObject("ADODB.Recordset")
                If (mGlob.OpenConnection(objConn, strDBName) = True) Then
                    If (mGlob.OpenRecordSet(objRS, strSql, objConn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockBatchOptimistic) = True) Then
                        Do While objRS.EOF = False
                            If (Me._cancelRequested = True) Then
                                Exit Do
                            End If
                            If DomainTreeHelpers.ListItemPresent(Me.lvwSelectedAccounts, objRS("Account Name").value.ToString()) = False Then
                                Me.AddAccountItem(Me.lvwSelectedAccounts, CStr(objRS("Account Name").value), CStr(objRS("Account Type").value), CStr(objRS("ServerName").value))
                                Me.lvwSelectedAccounts.Items(Me.lvwSelectedAccounts.Items.Count - 1).Selected = True
                            End If
                            objRS.MoveNext()
                        Loop
                    End If
                End If
                mGlob.CloseConnection(objConn)
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                If (mGlob.OpenDBConnectionEx(objConn, strDBName) = True) Then
                    If (mGlob.OpenRecordsetEx(objConn, objRS, strSql) = True) Then
                        Do While objRS.EOF = False
                            If (Me._cancelRequested = True) Then
                                Exit Do
                            End If
                            If DomainTreeHelpers.ListItemPresent(Me.lvwSelectedAccounts, objRS("Account Name").value.ToString()) = False Then
                                Me.AddAccountItem(Me.lvwSelectedAccounts, CStr(objRS("Account Name").value), CStr(objRS("Account Type").value), CStr(objRS("ServerName").value))
                                Me.lvwSelectedAccounts.Items(Me.lvwSelectedAccounts.Items.Count - 1).Selected = True
                            End If
                            objRS.MoveNext()
                        Loop
                    End If
                    mGlob.CloseDBConnectionEx(objConn)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Makes a single-quoted SQL string literal by doubling each embedded quote, so a'b becomes
        ''' 'a''b'.
        ''' </summary>
        Private Shared Function SqlTextLiteral(ByVal value As String) As String
            Return "'" & Replace(value, "'", "''") & "'"
        End Function

        ''' <summary>
        ''' Brackets an identifier and doubles any closing bracket so it cannot end the name early,
        ''' so Sales]DB becomes [Sales]]DB].
        ''' </summary>
        Private Shared Function SqlBracketName(ByVal value As String) As String
            Return "[" & Replace(value, "]", "]]") & "]"
        End Function

        ''' <summary>
        ''' Adds an item keyed and captioned by strCaption, with strCaption1 as the visible second
        ''' column and strCaption2 in that subitem's Tag. A freshly added ListViewItem has only
        ''' SubItems(0), which is the item's own text. So for a new item the Else branch runs and
        ''' inserts the column at index 1.
        ''' </summary>
        Private Sub AddAccountItem(ByRef objLstView As ListView, ByVal strCaption As String, ByVal strCaption1 As String, ByVal strCaption2 As String)
            Dim objItem As ListViewItem
            ' Items.Add(key, text, imageKey); the empty image key leaves the item without an
            ' image.
            objItem = objLstView.Items.Add(strCaption, strCaption, "")
            If objItem.SubItems.Count > 1 Then
                objItem.SubItems(0).Text = strCaption1
                objItem.SubItems(0).Tag = strCaption2
            Else
                Dim objSubItem As New ListViewItem.ListViewSubItem
                objSubItem.Text = strCaption1
                objSubItem.Tag = strCaption2
                objItem.SubItems.Insert(1, objSubItem)
            End If
        End Sub

        ''' <summary>
        ''' Copies each item of ObjSelectedList whose text is not already in objTargetList, carrying
        ''' over subitem 1's text and Tag. Each source item must have a subitem at index 1, the
        ''' layout AddAccountItem creates. Otherwise the index access throws, the Catch logs it, and
        ''' the remaining items are not copied.
        ''' </summary>
        Private Sub MergeListItems(ByRef ObjSelectedList As ListView, ByRef objTargetList As ListView)
            Dim tmpViewItem As New ListViewItem
            Dim strType As String
            Dim strServerName As String
            strType = String.Empty
            strServerName = String.Empty
            Try
                Dim objTmpItem As ListViewItem
                For Each objTmpItem In ObjSelectedList.Items
                    If (DomainTreeHelpers.ListItemPresent(objTargetList, objTmpItem.Text) = False) Then
                        tmpViewItem = objTargetList.Items.Add(objTmpItem.Text, objTmpItem.Text, "")
                        ' A newly added item has one subitem, so this normally takes the Else
                        ' branch.
                        If tmpViewItem.SubItems.Count > 2 Then
                            strType = objTmpItem.SubItems(1).Text
                            strServerName = CStr(objTmpItem.SubItems(1).Tag)
                            tmpViewItem.SubItems(0).Text = strType
                            tmpViewItem.SubItems(0).Tag = strServerName
                        Else
                            Dim objSubItem As New ListViewItem.ListViewSubItem
                            strType = objTmpItem.SubItems(1).Text
                            objSubItem.Text = strType
                            objSubItem.Tag = objTmpItem.SubItems(1).Tag
                            tmpViewItem.SubItems.Insert(1, objSubItem)
                        End If
                    End If
                Next
            Catch ex As Exception
                ' In a Catch block VB fills the Err object from the exception, so Err.Number and
                ' Err.Description describe it.
                mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "AllSelectedEnumAccounts")
            End Try
        End Sub

        ''' <summary>
        ''' Handles _cmdDeselectAll.Click: passes each selected account to RemoveListViewItemAt,
        ''' then selects the item now at that index, or the last item if the index is past the end.
        ''' Example: with 5 items, removing index 4 leaves a count of 4, which is not above 4, so
        ''' index 3 is selected. Removing index 1 instead selects the item that moved up into index
        ''' 1.
        ''' </summary>
        Private Sub OnRemoveAccountsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cmdDeselectAll.Click
            Dim Slectedindex As Integer = 0
            Try
                If (lvwSelectedAccounts.Items.Count > 0) Then
                    If (lvwSelectedAccounts.SelectedItems.Count > 0) Then
                        For Each item As ListViewItem In lvwSelectedAccounts.SelectedItems
                            Slectedindex = item.Index
                            RemoveListViewItemAt(lvwSelectedAccounts, item.Index)
                            If (lvwSelectedAccounts.Items.Count > 0) Then
                                If (lvwSelectedAccounts.Items.Count > Slectedindex) Then
                                    lvwSelectedAccounts.Items.Item(Slectedindex).Selected = True
                                Else
                                    lvwSelectedAccounts.Items.Item(lvwSelectedAccounts.Items.Count - 1).Selected = True
                                End If
                            End If
                        Next
                    Else
                        ' When there are items but nothing is selected, the last item gets
                        ' selected instead.
                        If (lvwSelectedAccounts.Items.Count > 0) Then
                            lvwSelectedAccounts.Items.Item(lvwSelectedAccounts.Items.Count - 1).Selected = True
                        End If
                    End If
                End If
            Catch ex As Exception
                mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "cmdRemoveAccounts.Click")
            End Try
        End Sub

        ''' <summary>
        ''' Handles _cmdMoveUp.Click: adds the trimmed text of _txtAccountSearch as a new account.
        ''' "Everyone" in any casing is accepted as is; any other name must pass
        ''' mGlob.IsValidAccountName. bFlag starts False, so empty or blank input falls through to
        ''' the format warning.
        ''' </summary>
        Private Sub OnAddAccountClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cmdMoveUp.Click
            Dim bFlag As Boolean
            Dim strAccountName As String
            Dim strServerName As String = String.Empty
            Dim strTmpName As String
            strAccountName = Trim(_txtAccountSearch.Text)
            If Not String.IsNullOrEmpty(strAccountName) Then
                If (Not String.Equals("Everyone", strAccountName, StringComparison.InvariantCultureIgnoreCase)) Then
                    bFlag = mGlob.IsValidAccountName(strAccountName)
                Else
                    bFlag = True
                End If
            End If
            If (bFlag = True) Then
                If DomainTreeHelpers.ListItemPresent(Me.lvwSelectedAccounts, strAccountName) = False Then
                    ' The key is stored in lower case while the caption keeps the casing as typed.
                    strTmpName = LCase(strAccountName)
                    Me.lvwSelectedAccounts.Items.Add(strTmpName, strAccountName, "")
                    ' The box is cleared only after a successful add, so a rejected or duplicate
                    ' name stays there to be corrected.
                    Me._txtAccountSearch.Text = String.Empty
                Else
                    MessageBox.Show(mGlob.Quotes(strAccountName) & " already exists in the list.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Else
                MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            ' After every attempt the first item is selected, and focus returns to the search box
            ' if it is enabled.
            If (Me.lvwSelectedAccounts.Items.Count > 0) Then
                Me.lvwSelectedAccounts.Items(0).Selected = True
            Else
            End If
            If (Me._txtAccountSearch.Enabled = True) Then
                Me._txtAccountSearch.Focus()
            End If
        End Sub

#Region "TEMPLATE RELATED FUNCTIONS"
        ''' <summary>
        ''' Passes the account-type combo to DomainTreeHelpers.CreateAccountProfile. The sub has no
        ''' Handles clause, so it runs only if attached with AddHandler.
        ''' </summary>
        Private Sub OnCreateProfileClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
            DomainTreeHelpers.CreateAccountProfile(Me._cboAccountType)
        End Sub

        Private Sub OnEditProfileClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim strProfileName As String = String.Empty
            Dim strDBName As String = String.Empty
            Try
                If (Me._cboAccountType.Items.Count > 0) Then
                    If (Me._cboAccountType.SelectedIndex >= 0) Then
                        ' Entries whose item data is -1 are ignored; for any other entry its text
                        ' is used as the profile name. GetItemData and GetItemString are the VB6
                        ' compatibility helpers for a combo entry's data value and text.
                        If (GetItemData(Me._cboAccountType, Me._cboAccountType.SelectedIndex) <> -1) Then
                            strProfileName = GetItemString(Me._cboAccountType, Me._cboAccountType.SelectedIndex)
                            DomainTreeHelpers.EditAccountProfile(strProfileName)
                        End If
                    End If
                End If
            Catch ex As Exception
                mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "cmdEditUserProf_Click")
            End Try
        End Sub

        ''' <summary>
        ''' Handles _cmdRemoveSelected.Click: shows the account-browse dialog modally and, on OK,
        ''' collects the users checked in its tvwUserListServers tree. The collecting has to happen
        ''' before Dispose because the tree belongs to the dialog. ResetSelection runs however the
        ''' dialog closed.
        ''' </summary>
        Private Sub OnBrowseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _cmdRemoveSelected.Click
            Dim DiaResult As System.Windows.Forms.DialogResult
            Dim frmAccLoadDlg As New NTFSManagerDomainScanner.frmAccLoadDlg
            DiaResult = New System.Windows.Forms.DialogResult
            Try
                DiaResult = frmAccLoadDlg.ShowDialog
                If DiaResult = Windows.Forms.DialogResult.OK Then
                    CollectSelectedUsers(frmAccLoadDlg.tvwUserListServers, False, False)
                End If
                frmAccLoadDlg.Dispose()
                frmAccLoadDlg = Nothing
                ResetSelection()
            Catch ex As Exception
                mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "cmdBrowse_Click_Click")
            End Try
        End Sub

        ''' <summary>
        ''' Walks the top-level nodes of trvShareFolder. Only nodes whose ImageKey is "checked1" and
        ''' whose Tag is neither "server" nor "scanserver" are acted on here. Every node is then
        ''' passed to SearchSharesSubNodes with the same flags.
        ''' </summary>
        Public Sub CollectSelectedShares34(ByRef trvShareFolder As System.Windows.Forms.TreeView, blnIsCanelled As Boolean, blnCollect As Boolean)
            Dim ntnSelected As TreeNode
            Dim strNodeKey As String = String.Empty
            Dim strSharename As String = String.Empty
            Dim blnSeachSubFolders As Boolean = False
            Dim intSearchLevel As Int32 = 0

            Try
                For Each ntnSelected In trvShareFolder.Nodes
                    If ntnSelected IsNot Nothing And ntnSelected.ImageKey = "checked1" And Not (ntnSelected.Tag = "server" Or ntnSelected.Tag = "scanserver") Then
                        strSharename = CStr(ntnSelected.Tag)
                        ' With blnCollect set, a node tagged "#SHARE#" is stored in _sharedFolders
                        ' as a SharedFolderOptions keyed by its lower-cased text. The Contains
                        ' check stops a second node with the same name, in any casing, from
                        ' raising the duplicate-key error that Collection.Add throws.
                        If blnCollect AndAlso Not String.IsNullOrEmpty(strSharename) AndAlso strSharename = "#SHARE#" Then
                            Dim objSharedFolderInfo As New SharedFolderOptions()
                            objSharedFolderInfo.SharedFolderName = ntnSelected.Text
                            blnSeachSubFolders = objSharedFolderInfo.IncludeSubFolders
                            intSearchLevel = objSharedFolderInfo.SubFolderLevel
                            If (Not _sharedFolders.Contains(LCase(ntnSelected.Text))) Then
                                _sharedFolders.Add(objSharedFolderInfo, LCase(ntnSelected.Text))
                            End If
                            objSharedFolderInfo = Nothing
                        End If
                    End If

                    If ntnSelected.ImageKey = "checked1" And Not (ntnSelected.Tag = "server" Or ntnSelected.Tag = "scanserver") Then
                        strNodeKey = CStr(ntnSelected.Tag)
                        ' Unless cancelled, a node whose Tag starts with the "*$^&@" marker is
                        ' added to lvwFolders with a label taken from an ancestor. That label is
                        ' the great-grandparent's text when the grandparent is tagged "WKC" or
                        ' "DC", and the grandparent's text otherwise. Such a node needs those
                        ' ancestors; if a parent is missing, the exception ends the walk and is
                        ' logged.
                        If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(strNodeKey) AndAlso strNodeKey.StartsWith("*$^&@") Then
                            Dim strSearchPath As String = strNodeKey.Replace("*$^&@", "").Trim()
                            If ntnSelected.Parent.Parent.Tag = "WKC" Or ntnSelected.Parent.Parent.Tag = "DC" Then
                                AddSharedFolderToListviewWithLimit(lvwFolders, ntnSelected.Text, ntnSelected.Parent.Parent.Parent.Text)
                            Else
                                AddSharedFolderToListviewWithLimit(lvwFolders, ntnSelected.Text, ntnSelected.Parent.Parent.Text)
                            End If
                        End If
                    End If
                    ' Child nodes are searched for every top-level node, whether or not it matched
                    ' the checks above.
                    SearchSharesSubNodes(ntnSelected, blnIsCanelled, blnCollect)
                Next
            Catch ex As Exception
                mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "CollectSelectedShares")
            End Try
        End Sub

#End Region


        ''' <summary>
        ''' Handles _cmdRemoveAccount.Click: shows an info tooltip on _txtAccountSearch describing
        ''' the accepted builtin, domain and local account-name formats.
        ''' </summary>
        Private Sub OnSpecifyAccountsHelp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cmdRemoveAccount.Click
            ShowToolTip("Enter user or group account names for which you" & vbCrLf & "would like to Grant permissions on files/folders. " + vbCrLf + vbCrLf + _
                                "Example. " + vbCrLf + "For Builtin account, BUILTIN\Administrators" + vbCrLf + "For domain account, <Domain Name>\<account Name>" + vbCrLf + "For Local account, <Server Name>\<Account name>", Me._txtAccountSearch, "Specify User/Group Accounts", System.Windows.Forms.ToolTipIcon.Info)
        End Sub

    End Class
End Namespace
