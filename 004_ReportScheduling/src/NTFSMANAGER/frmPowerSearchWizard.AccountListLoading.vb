' Loads account names from the enumeration database into the wizard's selected-accounts list, and
' walks the share tree to gather marked share folders. The status updater's ProcessStart event
' drives the account loading: for each selected domain controller, then each selected workstation,
' it runs a query against the Access (MDB) or SQL Server back end chosen by
' ADConnectionManager.BackEndDatabase. Each loader reads rows until the recordset ends or
' _cancelRequested is set, and skips names already in lvwSelectedAccounts. The tree walkers add
' nodes whose Tag starts with the marker prefix to _collectedFolders, and add checked ones to
' lvwFolders.
Imports Pelvera.Windows.Application
Imports Pelvera.NTFSManager.Common
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

#Region " Variables "

#End Region

#Region " Properties "

#End Region
    
#Region " Events "

    ''' <summary>
    ''' Runs on the status updater's worker start, keyed by the process name passed to it;
    ''' cancelling and a progress percentage are turned off first, so the marquee runs until the
    ''' branch returns or _cancelRequested ends a loader early.
    ''' </summary>
    Private Sub OnStatusUpdaterProcessStart(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True
        Try
            ' Any other process name falls through the Select and does nothing.
            Select Case e.ProcessName
                Case "AddItems"
                    AddAllItems()
                Case "AddAllDCAccounts"
                    For Each StrItem As String In SelectedDC.Keys
                        ' IIf evaluates both of its arguments, so DbName and SingleSQLDbName are
                        ' both called on each pass, and only the result for the active back end is
                        ' passed on.
                        AddDCAllAccountsListToListView(StrItem, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")))
                    Next
                    ' Workstations load after all domain controllers, into the same list view, so
                    ' the duplicate check in the loaders also compares workstation accounts with
                    ' the domain controller accounts already added.
                    For Each StrItem As String In SelectedWk.Keys
                        AddAllWksAccountsListToListView(StrItem, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")))
                    Next StrItem
            End Select
        Catch ex As Exception
            ' Inside a Catch, Visual Basic fills Err from the caught exception, so Err.Number and
            ' Err.Description describe that exception; logging it ends the whole batch, with no
            ' retry.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "objStatusUpdater_ProcessStart")
        End Try
    End Sub

#End Region

#Region " Functions "

    Public Sub AddAllItems()
        Try
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddAllItems")
        End Try
    End Sub
    ''' <summary>
    ''' Visits only the direct children of the tree; deeper levels go to SearchSharesSubNodes for
    ''' each node, with the same cancel and collect flags.
    ''' </summary>
    Public Sub CollectSelectedShares1(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim TAG As String = String.Empty
        Dim STRTAG As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Try
            For Each SharedNode As TreeNode In trvShareFolder.Nodes
                If Not (SharedNode Is Nothing) Then
                    STRTAG = SharedNode.Tag
                    ' A node is recorded only when collecting is on and its Tag, converted to a
                    ' string, starts with the marker prefix; a node with no Tag turns into Nothing
                    ' and fails the IsNullOrEmpty test.
                    If blnCollect = True AndAlso (Not String.IsNullOrEmpty(STRTAG) AndAlso STRTAG.StartsWith("*$^&@")) Then
                        Dim ObjSearchSetup As New SharedFolderOptions
                        ObjSearchSetup.SharedFolderName = SharedNode.Text
                        blnIncludeSubFolders = ObjSearchSetup.IncludeSubFolders
                        intSubFolderLevel = ObjSearchSetup.SubFolderLevel
                        ' The key is the lower-cased node text, so two shares whose names differ
                        ' only in case are recorded once, and the first one seen wins.
                        If (_collectedFolders.Contains(LCase(SharedNode.Text)) = False) Then _collectedFolders.Add(ObjSearchSetup, LCase(SharedNode.Text))
                        ObjSearchSetup = Nothing
                    End If
                End If
                If SharedNode.Checked = True Then
                    TAG = SharedNode.Tag
                    If (blnIsCanelled = False AndAlso Not String.IsNullOrEmpty(TAG) AndAlso TAG.StartsWith("*$^&@")) Then
                        ' The grandparent node's text goes to AddFolderToListView with the share
                        ' name, so a checked marked node must sit at least two levels deep; if
                        ' Parent is Nothing here, the exception stops the loop and is logged.
                        Call AddFolderToListView(lvwFolders, SharedNode.Text, SharedNode.Parent.Parent.Text)
                    End If
                End If
                SearchSharesSubNodes(SharedNode, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Handles PresentNode itself, then each direct child the same way, then passes every child to
    ''' SearchSharesSubNodes to go deeper.
    ''' </summary>
    Public Sub SearchSharesSubNodes1(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim TAG As String = String.Empty
        Dim STRTAG As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Try
            If Not (PresentNode Is Nothing) Then
                STRTAG = PresentNode.Tag
                If blnCollect = True AndAlso (Not String.IsNullOrEmpty(STRTAG) AndAlso STRTAG.StartsWith("*$^&@")) Then
                    Dim ObjSearchSetup As New SharedFolderOptions
                    ObjSearchSetup.SharedFolderName = PresentNode.Text
                    blnIncludeSubFolders = ObjSearchSetup.IncludeSubFolders
                    intSubFolderLevel = ObjSearchSetup.SubFolderLevel
                    If (_collectedFolders.Contains(LCase(PresentNode.Text)) = False) Then _collectedFolders.Add(ObjSearchSetup, LCase(PresentNode.Text))
                    ObjSearchSetup = Nothing
                End If
            End If
            ' TAG keeps its empty start value unless the node is checked, so the test below can
            ' pass only for a checked, marked node, and cancelling suppresses the list view add.
            If PresentNode.Checked = True Then
                 TAG = PresentNode.Tag
            End If
            If (blnIsCancelled = False AndAlso Not String.IsNullOrEmpty(TAG) AndAlso TAG.StartsWith("*$^&@")) Then
                Call AddFolderToListView(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
            End If
            If (PresentNode.Nodes.Count > 0) Then
                For Each SharedNode As TreeNode In PresentNode.Nodes
                    If Not (SharedNode Is Nothing) Then
                        ' STRTAG and TAG are cleared for each child so a value left from the
                        ' parent or an earlier sibling cannot make an unmarked or unchecked child
                        ' pass.
                        STRTAG = String.Empty
                        STRTAG = SharedNode.Tag
                        If blnCollect = True AndAlso (Not String.IsNullOrEmpty(STRTAG) AndAlso STRTAG.StartsWith("*$^&@")) Then
                            Dim ObjSearchSetup As New SharedFolderOptions
                            ObjSearchSetup.SharedFolderName = SharedNode.Text
                            blnIncludeSubFolders = ObjSearchSetup.IncludeSubFolders
                            intSubFolderLevel = ObjSearchSetup.SubFolderLevel
                            If (_collectedFolders.Contains(LCase(SharedNode.Text)) = False) Then _collectedFolders.Add(ObjSearchSetup, LCase(SharedNode.Text))
                            ObjSearchSetup = Nothing
                        End If
                        TAG = String.Empty
                        If SharedNode.Checked = True Then
                            TAG = SharedNode.Tag
                            If (blnIsCancelled = False AndAlso Not String.IsNullOrEmpty(TAG) AndAlso TAG.StartsWith("*$^&@")) Then
                                Call AddFolderToListView(lvwFolders, SharedNode.Text, SharedNode.Parent.Parent.Text)
                            End If
                        End If
                    End If
                    ' Runs for each child, including one that failed the Nothing check, with the
                    ' same flags.
                    SearchSharesSubNodes(SharedNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a share folder row with its subfolder options as columns, once per lower-cased name; if
    ''' a row with that key already exists, nothing changes.
    ''' </summary>
    Private Sub AddCollectedSharedFolderToListview(ByRef objAddCollectedShareFolderListView As ListView, ByRef StrName As String, ByVal ShareMachineName As String)
        Try
            If Not (objAddCollectedShareFolderListView Is Nothing) Then
                Err.Clear()
                ' The string indexer of ListView.Items looks up by key and returns Nothing when no
                ' item has that key, which is how the duplicate check works.
                Dim lvwListItem As ListViewItem = objAddCollectedShareFolderListView.Items.Item(LCase(StrName))
                If (lvwListItem Is Nothing) Then
                    ' This Items.Add overload takes key, text and image key, so ShareMachineName
                    ' is the third argument, the image key.
                    lvwListItem = objAddCollectedShareFolderListView.Items.Add(LCase(StrName), StrName, ShareMachineName)
                    Dim blnIncludeSubFolders As Boolean
                    Dim intIncludeSubFolderLevel As Int16
                    Err.Clear()
                    Dim objSearchSetup As New SharedFolderOptions
                    objSearchSetup.SharedFolderName = StrName
                    blnIncludeSubFolders = objSearchSetup.IncludeSubFolders
                    intIncludeSubFolderLevel = objSearchSetup.SubFolderLevel
                    objSearchSetup = Nothing

                    ' A new item holds only its own text as sub item 0, so Count is 1 and the
                    ' Insert branches build the columns: column 1 is the include-subfolders flag
                    ' as text, "True" or "False".
                    If lvwListItem.SubItems.Count > 1 Then
                        lvwListItem.SubItems.Item(0).Text = blnIncludeSubFolders
                    Else
                        lvwListItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnIncludeSubFolders))
                    End If

                    ' A level of 0 is shown as "All"; any other level is shown as its number. For
                    ' example, with IncludeSubFolders True and level 0 the row is name, "True",
                    ' "All"; with level 3 it is name, "True", "3".
                    If intIncludeSubFolderLevel = 0 Then
                        If lvwListItem.SubItems.Count > 2 Then
                            lvwListItem.SubItems.Item(1).Text = "All"
                        Else
                            lvwListItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If lvwListItem.SubItems.Count > 2 Then
                            lvwListItem.SubItems.Item(1).Text = intIncludeSubFolderLevel
                        Else
                            lvwListItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, intIncludeSubFolderLevel))
                        End If
                    End If
                    ' New rows start checked; an existing row keeps its checked state because it
                    ' is not touched.
                    lvwListItem.Checked = True
                End If
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub

    Private Sub OnLoadDomainAccountsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cmdRemove.Click
        Try
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cmdLoadDomainAccounts_Click")
        End Try
    End Sub

    Private Sub OnLoadLocalAccountsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cmdStartSearch.Click
        Try
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cmdLoadLocalAccounts_Click")
        End Try
    End Sub
#Region "Add All Comp Local Accounts"
    ''' <summary>
    ''' Adds the accounts enumerated for one workstation to lvwSelectedAccounts; the row filter is
    ''' the server name with a leading double backslash.
    ''' </summary>
    Public Sub AddAllWksAccountsListToListView(ByRef ServerName As String, ByRef strDBName As String)
        ' With On Error Resume Next, a failing statement is skipped rather than ending the method,
        ' so a bad row or a failed open carries on to the next statement instead of reaching the
        ' log.
        On Error Resume Next
        Dim strSQL As String
        strSQL = String.Empty
        Dim Conn As Object
        Dim RS As Object
        Conn = Nothing
        RS = Nothing
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' For a ServerName of "WS01" the filter compares [ServerName] with "\\WS01", wrapped
            ' by mGlob.Quotes; if the back end is neither MDB nor SQL, no query is built and
            ' neither branch below runs.
            strSQL = String.Concat("Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]= ", mGlob.Quotes("\\" & ServerName))
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            strSQL = String.Concat("Select [Account Name],[Account Type],[ServerName] from [", strDBName, "].dbo.[EnumerationtblAllAccounts] where [ServerName]= ", mGlob.Quotes("\\" & ServerName))
        End If
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' The ADO objects are late-bound through CreateObject, so the property and method
            ' calls on Conn and RS below are resolved at run time.
            Conn = CreateObject("ADODB.Connection")
            RS = CreateObject("ADODB.Recordset")
            If mGlob.OpenConnection(Conn, strDBName) = True Then
                If (mGlob.OpenRecordSet(RS, strSQL, Conn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockBatchOptimistic) = True) Then
                    While Not RS.EOF
                        ' _cancelRequested is checked once per row, so a cancel stops loading
                        ' before the next row and keeps the rows already added.
                        If _cancelRequested = True Then Exit While
                        Dim StrAccountName As String = RS("Account Name").value.ToString
                        ' Only rows for which ListItemPresent returns False are added, so running
                        ' several servers one after another does not repeat a name already listed.
                        If DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, StrAccountName) = False Then
                            AddAccountListItem(lvwSelectedAccounts, RS("Account Name").value.ToString, RS("Account Type").value.ToString, RS("ServerName").value.ToString)
                            ' Selects the item just appended, taking it to be the last entry in
                            ' Items.
                            lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True

                        End If
                        RS.MoveNext()
                    End While
                End If
            End If
            ' On the MDB path the connection is closed even when opening it failed.
            mGlob.CloseConnection(Conn)
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ' On the SQL path the helpers create the connection and recordset themselves, and the
            ' connection is closed only if it opened.
            If mGlob.OpenDBConnectionEx(Conn, strDBName) = True Then
                If (mGlob.OpenRecordsetEx(Conn, RS, strSQL) = True) Then
                    While Not RS.EOF
                        If _cancelRequested = True Then Exit While
                        Dim StrAccountName As String = RS("Account Name").Value.ToString
                        If DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, StrAccountName) = False Then
                            AddAccountListItem(lvwSelectedAccounts, RS("Account Name").Value.ToString, RS("Account Type").Value.ToString, RS("ServerName").Value.ToString)
                            lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                        End If
                        RS.MoveNext()
                    End While
                End If
                mGlob.CloseDBConnectionEx(Conn)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the workstation loader, reading the domain controller account tables instead,
    ''' filtered on "\\" plus the given server name.
    ''' </summary>
    Public Sub AddDCAllAccountsListToListView(ByRef strServerName As String, ByRef strDBName As String)
        On Error Resume Next
        Dim strSQL As String = String.Empty
        Dim Conn As Object, RS As Object
        Conn = Nothing
        RS = Nothing

        ' The MDB table is tblDCAllAccounts; on SQL Server the query names
        ' EnumerationtblDCAllAccounts in the database passed as strDBName.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            strSQL = String.Concat("Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = ", mGlob.Quotes("\\" & strServerName))
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            strSQL = String.Concat("Select [Account Name],[Account Type],[ServerName] from [", strDBName, "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] = ", mGlob.Quotes("\\" & strServerName))
        End If

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Conn = CreateObject("ADODB.Connection")
            RS = CreateObject("ADODB.Recordset")
            If mGlob.OpenConnection(Conn, strDBName) = True Then
                If (mGlob.OpenRecordSet(RS, strSQL, Conn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockBatchOptimistic) = True) Then
                    While Not RS.EOF
                        If _cancelRequested = True Then Exit While
                        Dim StrAccountName As String = RS("Account Name").value.ToString
                        If DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, StrAccountName) = False Then
                            AddAccountListItem(lvwSelectedAccounts, RS("Account Name").value.ToString, RS("Account Type").value.ToString, RS("ServerName").value.ToString)
                            lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                        End If
                        RS.MoveNext()
                    End While
                End If
            End If
            mGlob.CloseConnection(Conn)
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If mGlob.OpenDBConnectionEx(Conn, strDBName) = True Then
                If (mGlob.OpenRecordsetEx(Conn, RS, strSQL) = True) Then
                    While Not RS.EOF
                        If _cancelRequested = True Then Exit While
                        Dim StrAccountName As String = RS("Account Name").Value.ToString
                        If DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, StrAccountName) = False Then
                            AddAccountListItem(lvwSelectedAccounts, RS("Account Name").Value.ToString, RS("Account Type").Value.ToString, RS("ServerName").Value.ToString)
                            lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                        End If
                        RS.MoveNext()
                    End While
                End If
                mGlob.CloseDBConnectionEx(Conn)
            End If
        End If
    End Sub

#End Region
    ''' <summary>
    ''' Appends one account row keyed and labelled by the account name, with the account type in
    ''' column 1 and the ServerName value from the query kept in that sub item's Tag.
    ''' </summary>
    Private Sub AddAccountListItem(ByRef lsvListView As ListView, ByVal AccountName As String, ByVal AccountType As String, ByVal ItemText As String)
        Dim lvwListItem As ListViewItem = lsvListView.Items.Add(AccountName, AccountName, "")
        ' A newly added item has only sub item 0, so the Else branch runs and inserts the type
        ' column at index 1.
        If lvwListItem.SubItems.Count > 1 Then
            lvwListItem.SubItems.Item(0).Text = AccountType
            lvwListItem.SubItems.Item(0).Tag = ItemText
        Else
            Dim objSubItem As New ListViewItem.ListViewSubItem()
            objSubItem.Text = AccountType
            objSubItem.Tag = ItemText
            ' For example, the values "Administrators", "Group" and "\\SRV01" give a row showing
            ' Administrators and Group, with "\\SRV01" held in column 1's Tag.
            lvwListItem.SubItems.Insert(1, objSubItem)
        End If
    End Sub
#End Region

    
End Class
End Namespace
