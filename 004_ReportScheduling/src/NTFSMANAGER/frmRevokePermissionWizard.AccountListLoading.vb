' Gathers marked share folders from a tree view into SelectedServers and the folders list view,
' and fills the selected-accounts list view with account rows read from an MDB or SQL back end.
' The tree walk starts at the top-level nodes and recurses through their children. A node counts
' as a share only when its Tag starts with the fixed prefix "*$^&@". Such a node is registered
' when collection is requested, and listed when it is checked and the run is not cancelled. The
' account loaders share the _cancelRequested flag and the ListItemPresent check. Account rows
' added here keep their type in column 1, with the server name in that subitem's Tag, which is the
' layout CopyMissingAccounts reads back.
Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmRevokePermissionWizard
    Inherits Form

#Region "Variable Declaration"

#End Region

    ''' <summary>
    ''' Walks only the top-level nodes here and hands each one to SearchSharesSubNodes for its
    ''' subtree. blnCollect controls registration in SelectedServers, and blnIsCanelled suppresses
    ''' adding checked shares to lvwFolders.
    ''' </summary>
    Public Sub CollectSelectedShares1(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Try
            Dim nodeLoop As TreeNode
            Dim strSharedFolderName As String = String.Empty
            Dim strServerName As String = String.Empty
            Dim booIncludeSubFolder As Boolean = False
            Dim btSubFolderLevel As Integer = 0
            Dim oSubFolderSahreInfo As SharedFolderOptions
            For Each nodeLoop In trvShareFolder.Nodes
                If Not nodeLoop Is Nothing Then
                    strServerName = nodeLoop.Tag
                    If blnCollect Then
                        ' Only nodes whose Tag carries the marker prefix are shares; server or
                        ' plain folder nodes fall through. The options object takes just the
                        ' folder name, and its IncludeSubFolders and SubFolderLevel are read back
                        ' but not used further.
                        If Not String.IsNullOrEmpty(strServerName) AndAlso strServerName.StartsWith("*$^&@") Then
                            oSubFolderSahreInfo = New SharedFolderOptions
                            oSubFolderSahreInfo.SharedFolderName = nodeLoop.Text
                            booIncludeSubFolder = oSubFolderSahreInfo.IncludeSubFolders
                            btSubFolderLevel = oSubFolderSahreInfo.SubFolderLevel
                            ' SelectedServers is keyed by the lower-cased node text, so "Data" and
                            ' "DATA" count as one share and the Contains check stops a second Add
                            ' with the same key.
                            If Not SelectedServers.Contains(LCase(nodeLoop.Text)) Then
                                SelectedServers.Add(oSubFolderSahreInfo, LCase(nodeLoop.Text))
                            End If
                            oSubFolderSahreInfo = Nothing
                        End If
                    End If
                End If

                If nodeLoop.Checked Then
                    strSharedFolderName = nodeLoop.Tag
                    ' A checked share is listed only while not cancelled. Its server name is the
                    ' text of the node two levels up, so a marked checked node must sit at least
                    ' at depth two. Otherwise reading Parent.Parent throws, the Catch logs it, and
                    ' the rest of the walk is abandoned.
                    If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(strSharedFolderName) AndAlso strSharedFolderName.StartsWith("*$^&@") Then
                        AddSharedFolderItem2(lvwFolders, nodeLoop.Text, nodeLoop.Parent.Parent.Text)
                    End If
                End If
                ' Recursion happens for every top-level node, whether or not it is checked or
                ' marked, so marked shares deeper in the tree are still reached.
                SearchSharesSubNodes(nodeLoop, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same register-and-list steps to PresentNode and then to each direct child. Each
    ''' child is then passed to SearchSharesSubNodes for its own subtree. Any exception ends this
    ''' node's processing and is logged under the SearchSharesSubNodes name.
    ''' </summary>
    Public Sub SearchSharesSubNodes1(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Try
            Dim SubNode As TreeNode
            Dim strSharedFolderName As String = String.Empty
            Dim strServerName As String = String.Empty
            Dim booIncludeSubFolder As Boolean = False
            Dim btSubFolderLevel As Integer = 0
            If Not PresentNode Is Nothing Then
                strServerName = PresentNode.Tag
                If blnCollect Then
                    If Not String.IsNullOrEmpty(strServerName) AndAlso strServerName.StartsWith("*$^&@") Then
                        Dim oSubFolderSahreInfo As New SharedFolderOptions
                        oSubFolderSahreInfo.SharedFolderName = PresentNode.Text
                        booIncludeSubFolder = oSubFolderSahreInfo.IncludeSubFolders
                        btSubFolderLevel = oSubFolderSahreInfo.SubFolderLevel
                        If Not SelectedServers.Contains(LCase(PresentNode.Text)) Then
                            SelectedServers.Add(oSubFolderSahreInfo, LCase(PresentNode.Text))
                        End If
                        oSubFolderSahreInfo = Nothing
                    End If
                End If
            End If
            ' Uses the same marker and grandparent rule as the top-level walk: a checked, marked
            ' node is listed with the text two levels up as its server name.
            If PresentNode.Checked Then
                strSharedFolderName = PresentNode.Tag
                If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strSharedFolderName) AndAlso strSharedFolderName.StartsWith("*$^&@") Then
                    AddSharedFolderItem2(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
                End If
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each SubNode In PresentNode.Nodes
                    If Not SubNode Is Nothing Then
                        ' The Tag and share-name variables are reset per child so a value from the
                        ' previous sibling cannot leak into this child's checks.
                        strServerName = String.Empty
                        strServerName = SubNode.Tag
                        If blnCollect Then
                            If Not String.IsNullOrEmpty(strServerName) AndAlso strServerName.StartsWith("*$^&@") Then
                                Dim oSubFolderSahreInfo As New SharedFolderOptions
                                oSubFolderSahreInfo.SharedFolderName = SubNode.Text
                                booIncludeSubFolder = oSubFolderSahreInfo.IncludeSubFolders
                                btSubFolderLevel = oSubFolderSahreInfo.SubFolderLevel
                                If Not SelectedServers.Contains(LCase(SubNode.Text)) Then
                                    SelectedServers.Add(oSubFolderSahreInfo, LCase(SubNode.Text))
                                End If
                                oSubFolderSahreInfo = Nothing
                            End If
                        End If
                        strSharedFolderName = String.Empty
                        If SubNode.Checked Then
                            strSharedFolderName = SubNode.Tag
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strSharedFolderName) AndAlso strSharedFolderName.StartsWith("*$^&@") Then
                                AddSharedFolderItem2(lvwFolders, SubNode.Text, SubNode.Parent.Parent.Text)
                            End If
                        End If
                    End If
                    ' A child may be handled both in this loop and again as PresentNode further
                    ' down. The Contains check keeps SelectedServers from receiving a duplicate
                    ' key when that happens.
                    SearchSharesSubNodes(SubNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a share row to the folder list only if no item already has the lower-cased folder name
    ''' as its key. The resulting row holds the name, the include-subfolders flag in column 1 and
    ''' the level in column 2.
    ''' </summary>
    Private Sub AddSharedFolderItem(ByRef lvwFolder As ListView, ByRef strSharedFolder As String, ByVal strServerName As String)
        Try
            If Not lvwFolder Is Nothing Then
                Dim objListItem As ListViewItem
                Err.Clear()
                ' The string indexer returns Nothing when no item has this key, and that is the
                ' signal to create a new row.
                objListItem = lvwFolder.Items.Item(LCase(strSharedFolder))
                If objListItem Is Nothing Then
                    ' Key is the lower-cased name, display text keeps the original case, and the
                    ' server name is passed as the image key.
                    objListItem = lvwFolder.Items.Add(LCase(strSharedFolder), strSharedFolder, strServerName)
                    Dim blnIncludeSubFolder As Boolean = False
                    Dim btSubFolderLevel As Short = 0
                    Err.Clear()
                    Dim oSubFolderSahreInfo As New SharedFolderOptions
                    oSubFolderSahreInfo.SharedFolderName = strSharedFolder
                    blnIncludeSubFolder = oSubFolderSahreInfo.IncludeSubFolders
                    btSubFolderLevel = oSubFolderSahreInfo.SubFolderLevel
                    oSubFolderSahreInfo = Nothing
                    ' A freshly added item has one subitem (its own text), so this check is false
                    ' and the flag is inserted as column 1.
                    If objListItem.SubItems.Count > 1 Then
                        objListItem.SubItems(0).Text = blnIncludeSubFolder
                    Else
                        objListItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnIncludeSubFolder))
                    End If
                    ' A level of 0 is shown as "All"; any other level is shown as its number, e.g.
                    ' 3 displays "3". The column is inserted at index 2 because only two subitems
                    ' exist at this point.
                    If btSubFolderLevel = 0 Then
                        If objListItem.SubItems.Count > 2 Then
                            objListItem.SubItems(1).Text = "All"
                        Else
                            objListItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If objListItem.SubItems.Count > 2 Then
                            objListItem.SubItems(1).Text = CInt(btSubFolderLevel)
                        Else
                            objListItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, CInt(btSubFolderLevel)))
                        End If
                    End If
                    ' New share rows start checked.
                    objListItem.Checked = True
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, _
                           Err.Description, _
                           "NTFSMANAGER-Main-frmRevokePermissionWizard", _
                           "AddCollectedSharedFolderToListview")
        End Try
    End Sub

    Private Sub LoadDomainAccountsButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddAccountButton.Click
        Try
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, _
                           Err.Description, _
                           "NTFSMANAGER-Main-frmRevokePermissionWizard", _
                           "cmdLoadDomainAccounts_Click")
        End Try
    End Sub

    Private Sub LoadLocalAccountsButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextButton.Click
        Try
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, _
                           Err.Description, _
                           "NTFSMANAGER-Main-frmRevokePermissionWizard", _
                           "cmdLoadLocalAccounts_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Loads one server's accounts from the all-accounts table into lvwSelectedAccounts. The server
    ''' filter is the name prefixed with "\\", so "SRV1" matches rows whose ServerName is \\SRV1. If
    ''' the back end is neither MDB nor SQL, the query stays empty and nothing runs.
    ''' </summary>
    Public Sub AddAllWksAccountsListToListView(ByRef ServerName As String, ByRef strDBName As String)
        ' With On Error Resume Next, a failing statement is skipped and execution continues with
        ' the next one, so errors are not logged here.
        On Error Resume Next
        Dim objcnnMain As Object
        Dim objRecordset As Object
        Dim strQry As String = String.Empty
        objcnnMain = Nothing
        objRecordset = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            strQry = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]= " & mGlob.Quotes("\\" & ServerName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ' SQL back ends qualify the table with the database name and use the
            ' Enumeration-prefixed table, while MDB uses the plain table inside the file opened by
            ' OpenConnection.
            strQry = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName]= " & mGlob.Quotes("\\" & ServerName)
        End If
        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            objcnnMain = CreateObject("ADODB.Connection")
            objRecordset = CreateObject("ADODB.Recordset")
            If mGlob.OpenConnection(objcnnMain, strDBName) Then
                ' MDB uses a forward-only cursor, which fits the single pass from first row to EOF
                ' below.
                If mGlob.OpenRecordSet(objRecordset, strQry, objcnnMain, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockBatchOptimistic) Then
                    Dim strAccountName As String
                    While (Not objRecordset.EOF)
                        ' _cancelRequested is checked before each row, so a cancel stops loading
                        ' after the current row and keeps the rows already added.
                        If _cancelRequested Then
                            Exit While
                        End If
                        strAccountName = objRecordset.Fields("Account Name").value.ToString
                        ' Rows whose account name is already in the list are skipped, so reloading
                        ' the same server or loading several servers adds each name once.
                        If Not DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, strAccountName) Then
                            AddAccountItem(lvwSelectedAccounts, objRecordset.Fields("Account Name").value.ToString(), objRecordset.Fields("Account Type").value.ToString, objRecordset.Fields("ServerName").value.ToString())
                            ' The item just added is at the end, so its index is Count - 1, and it
                            ' is selected so newly loaded accounts show as selected.
                            lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                        End If
                        objRecordset.MoveNext()
                    End While
                End If
            End If
            ' On the MDB path the connection is closed even when opening it failed. On the SQL
            ' path below, closing happens only after a successful open.
            mGlob.CloseConnection(objcnnMain)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If mGlob.OpenDBConnectionEx(objcnnMain, strDBName) Then
                If mGlob.OpenRecordsetEx(objcnnMain, objRecordset, strQry) Then
                    Dim strAccountName As String
                    While (Not objRecordset.EOF)
                        If _cancelRequested Then
                            Exit While
                        End If
                        strAccountName = objRecordset.Fields("Account Name").value.ToString
                        If Not DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, strAccountName) Then
                            AddAccountItem(lvwSelectedAccounts, objRecordset.Fields("Account Name").value.ToString(), objRecordset.Fields("Account Type").value.ToString, objRecordset.Fields("ServerName").value.ToString())
                            lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                        End If
                        objRecordset.MoveNext()
                    End While
                End If
                mGlob.CloseDBConnectionEx(objcnnMain)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same loading flow as the all-accounts loader, but it reads the DC accounts table for this
    ''' server. It keeps the same "\\" server filter, cancel check, duplicate skip and selection of
    ''' each added row.
    ''' </summary>
    Public Sub AddDCAllAccountsListToListView(ByRef strServerName As String, ByRef strDBName As String)
        On Error Resume Next
        Dim objcnnMain As Object
        Dim objRecordset As Object
        Dim strQry As String = String.Empty
        objcnnMain = Nothing
        objRecordset = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            strQry = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = " & mGlob.Quotes("\\" & strServerName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            strQry = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] = " & mGlob.Quotes("\\" & strServerName)
        End If
        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            objcnnMain = CreateObject("ADODB.Connection")
            objRecordset = CreateObject("ADODB.Recordset")
            If mGlob.OpenConnection(objcnnMain, strDBName) Then
                If mGlob.OpenRecordSet(objRecordset, strQry, objcnnMain, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockBatchOptimistic) Then
                    Dim strAccountName As String
                    While (Not objRecordset.EOF)
                        If _cancelRequested Then
                            Exit While
                        End If
                        strAccountName = objRecordset.Fields("Account Name").value.ToString
                        If Not DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, strAccountName) Then
                            AddAccountItem(lvwSelectedAccounts, objRecordset.Fields("Account Name").value.ToString(), objRecordset.Fields("Account Type").value.ToString, objRecordset.Fields("ServerName").value.ToString())
                            lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                        End If
                        objRecordset.MoveNext()
                    End While
                End If
            End If
            mGlob.CloseConnection(objcnnMain)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If mGlob.OpenDBConnectionEx(objcnnMain, strDBName) Then
                If mGlob.OpenRecordsetEx(objcnnMain, objRecordset, strQry) Then
                    Dim strAccountName As String
                    While (Not objRecordset.EOF)
                        If _cancelRequested Then
                            Exit While
                        End If
                        strAccountName = objRecordset.Fields("Account Name").value.ToString
                        If Not DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, strAccountName) Then
                            AddAccountItem(lvwSelectedAccounts, objRecordset.Fields("Account Name").value.ToString(), objRecordset.Fields("Account Type").value.ToString, objRecordset.Fields("ServerName").value.ToString())
                            lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                        End If
                        objRecordset.MoveNext()
                    End While
                End If
                mGlob.CloseDBConnectionEx(objcnnMain)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The account name is both the item key and its text, with an empty image key.
    ''' </summary>
    Private Sub AddAccountItem(ByRef lvwAccounts As ListView, ByVal strName As String, ByVal strType As String, ByVal strServerName As String)
        Dim objListItem As ListViewItem = lvwAccounts.Items.Add(strName, strName, "")
        ' A new item has one subitem, so the else branch inserts column 1 holding the type, with
        ' the server name kept in that subitem's Tag rather than in a visible column.
        If objListItem.SubItems.Count > 1 Then
            objListItem.SubItems(0).Text = strType
            objListItem.SubItems(0).Tag = strServerName
        Else
            Dim oNewSubItem As New ListViewItem.ListViewSubItem
            oNewSubItem.Text = strType
            oNewSubItem.Tag = strServerName
            objListItem.SubItems.Insert(1, oNewSubItem)
        End If
    End Sub

    ''' <summary>
    ''' Copies each account from the enumeration list into the output list unless an item with the
    ''' same text is already there. The type text and the server-name Tag are carried over from
    ''' column 1. The source rows must have a column 1, as rows built by AddAccountItem do;
    ''' otherwise the exception ends the copy and is logged.
    ''' </summary>
    Private Sub CopyMissingAccounts(ByRef lvwEnumAccounts As ListView, ByRef OutLvwAccounts As ListView)
        Dim objSelected As New ListViewItem
        Dim objItem As ListViewItem
        Dim strCopiedServerName As String = String.Empty
        Dim strCopiedProcessType As String = String.Empty
        Try
            For Each objItem In lvwEnumAccounts.Items
                If Not DomainTreeHelpers.ListItemPresent(OutLvwAccounts, objItem.Text) Then
                    ' A newly added item has only one subitem, so the else branch runs and column
                    ' 1 is built from the source row's column 1.
                    objSelected = OutLvwAccounts.Items.Add(objItem.Text, objItem.Text, "")
                    If objSelected.SubItems.Count > 2 Then
                        strCopiedProcessType = objItem.SubItems(1).Text
                        strCopiedServerName = objItem.SubItems(1).Tag
                        objSelected.SubItems(0).Text = strCopiedProcessType
                        objSelected.SubItems(0).Tag = strCopiedServerName
                    Else
                        Dim oNewSubItem As New ListViewItem.ListViewSubItem
                        strCopiedProcessType = objItem.SubItems(1).Text
                        oNewSubItem.Text = strCopiedProcessType
                        oNewSubItem.Tag = objItem.SubItems(1).Tag
                        objSelected.SubItems.Insert(1, oNewSubItem)
                    End If
                End If
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "AllSelectedEnumAccounts")
        End Try
    End Sub

    ''' <summary>
    ''' Removes each selected account and then selects the row that now occupies the removed index,
    ''' or the last row if the removed one was last. For example, removing index 4 of 5 leaves 4
    ''' rows, so index 3 is selected. Removing index 1 of 5 selects the row that moved up into index
    ''' 1.
    ''' </summary>
    Private Sub RemoveSelectedAccountsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackButton.Click
        Dim litem As ListViewItem
        Dim lPrevIndex As Integer = 0
        Try
            If lvwSelectedAccounts.Items.Count > 0 Then
                If lvwSelectedAccounts.SelectedItems.Count > 0 Then
                    For Each litem In lvwSelectedAccounts.SelectedItems
                        ' The index is saved before removal because the item no longer has a valid
                        ' index once it leaves the list.
                        lPrevIndex = litem.Index
                        RemoveListItemAt(lvwSelectedAccounts, litem.Index)
                        If lvwSelectedAccounts.Items.Count > 0 Then
                            If lvwSelectedAccounts.Items.Count > lPrevIndex Then
                                lvwSelectedAccounts.Items(lPrevIndex).Selected = True
                            Else
                                lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                            End If
                        End If
                    Next
                Else
                    ' With nothing selected, the last row is selected instead of removing
                    ' anything.
                    If lvwSelectedAccounts.Items.Count > 0 Then
                        lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "cmdRemoveAccounts.Click")
        End Try
    End Sub

End Class
End Namespace
