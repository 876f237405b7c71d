' Backs the shared-folder and account steps of the revoke-permission wizard. Server names, either
' passed in or read from the task's saved hosts, are split into domain and server, credentials are
' looked up for each one, and all of them go to an Enumerator that collects shared folders. Stored
' shares for the chosen servers are then read from tblShares into lvwFolders, with a keyed
' Collection of SharedFolderOptions kept alongside each row. The tree and key handlers share the
' _isSearching flag: a navigation key sets it, and the next node click then only clears it. Other
' handlers manage button enabling, column sorting, stepping back through the wizard and importing
' folder paths from a text file.
Imports NTFSManagerAnalyser
Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmRevokePermissionWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds a comma-separated list of single-quoted account types for the flags that are set. For
    ''' example, users plus global groups gives "'User','Global Group'" once the trailing comma is
    ''' cut.
    ''' </summary>
    Private Sub BuildAccountTypeFilter(ByVal taskName As String, ByRef targetListView As ListView, ByRef databaseName As String, ByRef tablePrefix As String, ByVal includeUsers As Boolean, ByVal includeLocalGroups As Boolean, ByVal includeGlobalGroups As Boolean)
        On Error Resume Next
        Dim accountTypes As String = ""
        If includeUsers Then
            accountTypes &= "'User',"
        End If
        If includeLocalGroups Then
            accountTypes &= "'Local Group',"
        End If
        If includeGlobalGroups Then
            accountTypes &= "'Global Group',"
        End If
        ' Each appended name ends in a comma, so one character is trimmed. The empty check keeps
        ' Left from getting a negative length when no type was chosen.
        If Not mGlob.ISEmpty(accountTypes) Then
            accountTypes = Strings.Left(accountTypes, Len(accountTypes) - 1)
        End If
        ReservedHook()
    End Sub

    ''' <summary>
    ''' Looks up credentials for each server in the list and hands them all to a new Enumerator to
    ''' collect shared folders. Passing Nothing skips both the table check and the collection. An
    ''' empty list still runs both, with no credentials.
    ''' </summary>
    Private Sub EnumerateSharedFolders(ByVal serverNames As List(Of String))
        Dim enumerator As Enumerator
        Dim credentials As List(Of DomainUserNameandPasswordInfo)
        Dim servers() As String = Nothing
        credentials = New List(Of DomainUserNameandPasswordInfo)
        ' Both values are set on the shared handler before the Enumerator receives it, so the
        ' handler carries them during the collection below.
        StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        enumerator = New Enumerator()
        enumerator.GObj_DataHandler = StartupHelpers.GObj_DataHandler
        If serverNames IsNot Nothing Then
            Dim index As Integer
            Dim domainName As String
            Dim serverName As String
            Dim credential As DomainUserNameandPasswordInfo
            Dim fullName As String
            ' The array is sized only for a non-empty list. With zero entries the loop never runs,
            ' so the Nothing array is never indexed.
            If serverNames.Count > 0 Then servers = New String(serverNames.Count - 1) {}
            For index = 0 To serverNames.Count - 1
                serverName = String.Empty
                serverName = serverNames(index).ToString()
                fullName = String.Empty
                fullName = serverName
                ' InStr gives the 1-based position of the first backslash. For "CORP\FS01" that is
                ' 5, so the server is Mid from 6, "FS01", and the domain below is the first 4
                ' characters, "CORP". Without a backslash the server is the whole entry and the
                ' domain stays empty.
                If InStr(serverName, "\") <> 0 Then serverName = Mid(serverName, InStr(serverName, "\") + 1)
                servers(index) = serverName
                domainName = String.Empty
                If InStr(fullName, "\") <> 0 Then domainName = Mid(fullName, 1, InStr(fullName, "\") - 1)
                credential = New DomainUserNameandPasswordInfo()
                ' Credentials are looked up per server with the form's window handle and the
                ' parsed domain; an empty domain is passed as is.
                credential = DomainTreeHelpers.GetComputerDomainNameUserNamePasswordList(serverName, Me.Handle.ToInt32(), domainName)
                credentials.Add(credential)
            Next
            ' The enumerator's tables are checked through the method that matches the configured
            ' back end, MDB or SQL, before any folders are collected.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            ' Collection runs once, after every server's credentials are gathered. No error
            ' handler is set here, so an exception in any lookup leaves the method before
            ' collection starts.
            enumerator.CollectFolderWithDictionary(credentials, False)
        End If
        enumerator = Nothing
        servers = Nothing
    End Sub

    ''' <summary>
    ''' Reads the hosts saved for the given task under the shares enumeration type from the
    ''' Permission Manager database. It then collects shared folders on them the same way
    ''' EnumerateSharedFolders does for a passed list.
    ''' </summary>
    Private Sub LoadRevokeHostsFromDatabase(ByRef taskName As String)
        Dim isEndOfRecords As Boolean
        Dim isConnected As Boolean
        Dim index As Short
        Dim connection As Object
        Dim enumerator As Enumerator
        Dim recordset As Object
        Dim isRecordsetOpen As Boolean
        Dim credentials As List(Of DomainUserNameandPasswordInfo)
        Dim hostName As String, tablePrefix As String
        Dim servers() As String = Nothing
        connection = Nothing
        recordset = Nothing
        credentials = New List(Of DomainUserNameandPasswordInfo)
        isConnected = False
        isRecordsetOpen = False
        tablePrefix = String.Empty
        Dim domainName As String
        Dim credential As DomainUserNameandPasswordInfo
        Dim fullHostName As String
        ' MDB back ends open an ADO connection object directly. SQL back ends open through the Ex
        ' helper and also need the table prefix, which goes in front of the table name in the
        ' query.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            connection = CreateObject("ADODB.Connection")
            isConnected = mGlob.OpenConnection(connection, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            isConnected = mGlob.OpenDBConnectionEx(connection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            tablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("Permission Manager")
        End If
        enumerator = New Enumerator()
        If isConnected Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                recordset = CreateObject("ADODB.Recordset")
                ' 3 is ADO's adUseClient, a client-side cursor, which makes RecordCount available
                ' for sizing the server array below. The SQL branch asks for the same cursor
                ' location by name.
                recordset.CursorLocation = 3
                isRecordsetOpen = mGlob.OpenRecordSet(recordset, "Select * from [tblRevokeHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(taskName) & " And [Enum Object Type] = " & mGlob.Quotes("Reports-Enumeration-Shares"), connection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                isRecordsetOpen = mGlob.OpenRecordsetExWithLocation(connection, recordset, "Select * from [" & tablePrefix & "tblRevokeHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(taskName) & " And [Enum Object Type] = " & mGlob.Quotes("Reports-Enumeration-Shares"), mGlob.CursorLocationEnum.adUseClient)
            End If
            ' isEndOfRecords is assigned only once the query has opened. When it opens with no
            ' rows, the handler setup, the table check and the final collection are all skipped.
            If isRecordsetOpen Then
                isEndOfRecords = CBool(recordset.EOF)
                If Not isEndOfRecords Then
                    StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
                    StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
                    enumerator.GObj_DataHandler = StartupHelpers.GObj_DataHandler
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
                    End If
                    ' RecordCount - 1 is the upper bound, so 3 rows give indexes 0 to 2, filled by
                    ' the loop as index counts up from -1.
                    servers = New String(CInt(recordset.recordcount - 1)) {}
                End If
                index = -1
                Do While Not recordset.EOF
                    fullHostName = String.Empty
                    hostName = CStr(recordset("Host Name").Value)
                    fullHostName = hostName
                    ' Host names are split at the first backslash, as in EnumerateSharedFolders:
                    ' "CORP\FS01" gives host "FS01" and domain "CORP".
                    If InStr(hostName, "\") <> 0 Then hostName = Mid(hostName, InStr(hostName, "\") + 1)
                    index += 1
                    servers(index) = hostName
                    domainName = String.Empty
                    If InStr(fullHostName, "\") <> 0 Then domainName = Mid(fullHostName, 1, InStr(fullHostName, "\") - 1)
                    credential = New DomainUserNameandPasswordInfo()
                    credential = DomainTreeHelpers.GetComputerDomainNameUserNamePasswordList(hostName, Me.Handle.ToInt32(), domainName)
                    credentials.Add(credential)
                    recordset.MoveNext()
                Loop
                ' The recordset is closed before its connection, each through the helper for the
                ' back end that opened it.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(recordset, True)
                Else
                    mGlob.CloseRecordsetEx(recordset)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(connection)
            Else
                mGlob.CloseDBConnectionEx(connection)
            End If
        End If
        ' Collection comes after the connection is closed, so the database is not held open while
        ' folders are gathered.
        If Not isEndOfRecords Then enumerator.CollectFolderWithDictionary(credentials, False)
        enumerator = Nothing
        servers = Nothing
    End Sub

    ''' <summary>
    ''' Fills lvwFolders with the stored shares of the selected servers, records each new share's
    ''' options in sharedFolders, then selects the first row. Under On Error Resume Next, a failing
    ''' statement is skipped and the next line runs.
    ''' </summary>
    Private Sub LoadSharesFromDatabase(ByRef targetListView As ListView, ByRef selectedServers As String, ByRef databaseName As String, ByRef sharedFolders As Collection, ByVal tablePrefix As String)
        On Error Resume Next
        Dim isConnected As Boolean
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        isConnected = False
        Dim isRecordsetOpen As Boolean = False
        ' The prepared list is appended right after IN in the query, so it must already be a
        ' complete SQL value list. When it comes back empty no database is opened, but the
        ' first-row selection at the end still runs.
        Dim serverList As String = PrepareSelectedServersListForShareEnum(selectedServers)
        If Not mGlob.ISEmpty(serverList) Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                connection = CreateObject("ADODB.Connection")
                isConnected = mGlob.OpenConnection(connection, databaseName)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                isConnected = mGlob.OpenDBConnectionEx(connection, databaseName)
            End If
            If isConnected Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    recordset = CreateObject("ADODB.Recordset")
                    isRecordsetOpen = mGlob.OpenRecordSet(recordset, "Select * from [tblShares] where [ServerName] in " & serverList, connection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    isRecordsetOpen = mGlob.OpenRecordsetEx(connection, recordset, "Select * from [" & tablePrefix & "tblShares] where [ServerName] in " & serverList)
                End If
                If isRecordsetOpen Then
                    Do While Not recordset.EOF
                        ' Each row's Share Path becomes the folder and its DomainName is passed as
                        ' the image key. AddFolderToList skips paths already in the list.
                        AddFolderToList(lvwFolders, recordset("Share Path").Value, sharedFolders, recordset("DomainName").value)
                        recordset.MoveNext()
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(recordset, True)
                    Else
                        mGlob.CloseRecordsetEx(recordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(connection)
                Else
                    mGlob.CloseDBConnectionEx(connection)
                End If
            End If
        End If
        ' Selecting the first row gives the list a current item after loading, whether or not this
        ' call added any rows.
        If lvwFolders.Items.Count > 0 Then
            lvwFolders.Items(0).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Enables cmdCancel when the folder list has rows or a selected shared folder, and ClearButton
    ''' only when it has rows. Or evaluates both sides, so the helper is always called.
    ''' </summary>
    Private Sub UpdateButtonStates()
        cmdCancel.Enabled = lvwFolders.Items.Count > 0 Or DomainTreeHelpers.IsAnySharedFolderSelectedInListview(lvwFolders)
        ClearButton.Enabled = lvwFolders.Items.Count > 0
    End Sub

    ''' <summary>
    ''' Adds one shared-folder row keyed by its lower-cased path, so paths that differ only in case
    ''' count as one. A new SharedFolderOptions is stored under the same key in sharedFolders; keys
    ''' already present are left alone.
    ''' </summary>
    Private Sub AddFolderToList(ByRef targetListView As ListView, ByRef folderPath As String, ByRef sharedFolders As Collection, ByVal imageKey As String)
        On Error Resume Next
        ' The evaluation flag is refreshed from the global evaluation type on every call, so a
        ' change to that setting takes effect on the next add.
        If mGlob.gVssEvalType = mGlob.VSSEvalType.VssEvalTypeEval Then
            _isEvaluation = True
        Else
            _isEvaluation = False
        End If
        If targetListView IsNot Nothing Then
            Err.Clear()
            Dim includeSubFolders As Boolean
            Dim subFolderLevel As Short
            ' Looking up by key returns Nothing when no row has that key, and only in that case is
            ' a row added.
            Dim item As ListViewItem = targetListView.Items(LCase(folderPath))
            If item Is Nothing Then
                Dim folderOptions As SharedFolderOptions
                If Not _isEvaluation Then
                    item = targetListView.Items.Add(LCase(folderPath), folderPath, imageKey)
                    Err.Clear()
                    folderOptions = New SharedFolderOptions()
                    folderOptions.SharedFolderName = folderPath
                    ' The new options object's default subfolder flag and depth are read to fill
                    ' the row's two extra columns. After that the object is kept only in the
                    ' collection.
                    includeSubFolders = folderOptions.IncludeSubFolders
                    subFolderLevel = folderOptions.SubFolderLevel
                    sharedFolders.Add(folderOptions, LCase(folderPath))
                    folderOptions = Nothing
                    ' A freshly added row has just its own text as subitem 0, so the Insert branch
                    ' puts the subfolder flag in column 1.
                    If item.SubItems.Count > 1 Then
                        item.SubItems(0).Text = CStr(includeSubFolders)
                    Else
                        item.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, CStr(includeSubFolders)))
                    End If
                    ' A depth of 0 is shown as "All"; any other depth is shown as its number, for
                    ' example 2 shows "2".
                    If subFolderLevel = 0 Then
                        If item.SubItems.Count > 2 Then
                            item.SubItems(1).Text = "All"
                        Else
                            item.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If item.SubItems.Count > 2 Then
                            item.SubItems(1).Text = CStr(subFolderLevel)
                        Else
                            item.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, CStr(subFolderLevel)))
                        End If
                    End If
                Else
                    ' Every row already in the list counts toward the limit of five, not only rows
                    ' added by this call. A sixth or later path is not added.
                    If targetListView.Items.Count < 5 Then
                        item = targetListView.Items.Add(LCase(folderPath), folderPath, imageKey)
                        Err.Clear()
                        folderOptions = New SharedFolderOptions()
                        folderOptions.SharedFolderName = folderPath
                        includeSubFolders = folderOptions.IncludeSubFolders
                        subFolderLevel = folderOptions.SubFolderLevel
                        sharedFolders.Add(folderOptions, LCase(folderPath))
                        folderOptions = Nothing
                        If item.SubItems.Count > 1 Then
                            item.SubItems(0).Text = CStr(includeSubFolders)
                        Else
                            item.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, CStr(includeSubFolders)))
                        End If
                        If subFolderLevel = 0 Then
                            If item.SubItems.Count > 2 Then
                                item.SubItems(1).Text = "All"
                            Else
                                item.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                            End If
                        Else
                            If item.SubItems.Count > 2 Then
                                item.SubItems(1).Text = CStr(subFolderLevel)
                            Else
                                item.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, CStr(subFolderLevel)))
                            End If
                        End If
                    Else
                        ' The notice appears only while the flag is False, and showing it sets the
                        ' flag, so repeated rejected adds do not repeat the message.
                        If Not _evaluationLimitShown Then
                            _evaluationLimitShown = True
                            MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.Information, "NTFS Security Manager")
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub ReservedHook()
    End Sub

    Private Sub OnFolderTreeSelectShowStatus(ByVal sender As Object, ByVal e As TreeViewEventArgs)
        Dim node As TreeNode = e.Node
        ' A node with no child shows nothing; a first child with the "torch" image gets a status
        ' message.
        If node.FirstNode IsNot Nothing AndAlso node.FirstNode.ImageKey = "torch" Then
            ' DoEvents lets the label paint its text before the next line clears it, so the
            ' message is visible only while this handler runs.
            My.Forms.MainForm.MessageLabel.Text = "Searching servers in '" & node.Text & "' domain..."
            Application.DoEvents()
            My.Forms.MainForm.MessageLabel.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Key codes 35 to 40 are End, Home and the four arrow keys. They set _isSearching, which makes
    ''' the next node-click handler return without acting; any other key clears it.
    ''' </summary>
    Private Sub OnNavigationKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Dim keyCode As Short = CShort(e.KeyCode)
        Dim shift As Short = CShort(e.KeyData \ 65536)
        Select Case keyCode
            Case 35 To 40
                _isSearching = True
            Case Else
                _isSearching = False
        End Select
    End Sub

    ''' <summary>
    ''' Enter (13) and Space (32) are swallowed: the character becomes Chr(0), the event is marked
    ''' handled and the search flag is cleared. Other keys pass through unchanged.
    ''' </summary>
    Private Sub OnKeyPressSpaceEnter(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        Dim keyAscii As Short = CShort(Asc(e.KeyChar))
        If keyAscii = 13 Or keyAscii = 32 Then
            keyAscii = 0
            _isSearching = False
        End If
        e.KeyChar = Chr(keyAscii)
        If keyAscii = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Flips a node's image between "unchecked" and "checked"; nodes with any other image are
    ''' ignored. A click that follows a navigation key only clears the _isSearching flag.
    ''' </summary>
    Private Sub OnTreeNodeMouseClickToggle(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs)
        Dim node As TreeNode = e.Node
        On Error Resume Next
        If _isSearching Then
            _isSearching = False
            Exit Sub
        End If
        If node.ImageKey <> "unchecked" And node.ImageKey <> "checked" Then
            Exit Sub
        End If
        node.ImageKey = CStr(IIf(node.ImageKey = "unchecked", "checked", "unchecked"))
        ' SelectedImageKey follows ImageKey so that a selected node shows the same check state.
        node.SelectedImageKey = node.ImageKey
        If node.ImageKey = "unchecked" Then
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Only a node whose first child carries the "torch" image shows the search message, which is
    ''' cleared once DoEvents returns.
    ''' </summary>
    Private Sub OnTreeSelectShowSearchStatus(ByVal sender As Object, ByVal e As TreeViewEventArgs)
        Dim node As TreeNode = e.Node
        If node.FirstNode IsNot Nothing AndAlso node.FirstNode.ImageKey = "torch" Then
            My.Forms.MainForm.MessageLabel.Text = "Searching servers in '" & node.Text & "' domain..."
            Application.DoEvents()
            My.Forms.MainForm.MessageLabel.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Releasing any key clears _isSearching, so the flag set on key down lasts only while the
    ''' navigation key is held.
    ''' </summary>
    Private Sub OnNavigationKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        Dim keyCode As Short = CShort(e.KeyCode)
        Dim shift As Short = CShort(e.KeyData \ 65536)
        _isSearching = False
    End Sub

    ''' <summary>
    ''' Swallows Enter and Space and clears the search flag, the same way OnKeyPressSpaceEnter does.
    ''' </summary>
    Private Sub OnKeyPressSpaceEnterReset(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        Dim keyAscii As Short = CShort(Asc(e.KeyChar))
        If keyAscii = 13 Or keyAscii = 32 Then
            keyAscii = 0
            _isSearching = False
        End If
        e.KeyChar = Chr(keyAscii)
        If keyAscii = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Acts only to clear the _isSearching flag left by a navigation key.
    ''' </summary>
    Private Sub OnTreeNodeMouseClickGreenComputer(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs)
        Dim node As TreeNode = e.Node
        On Error Resume Next
        If _isSearching Then
            _isSearching = False
            Exit Sub
        End If
        Err.Clear()
        Err.Clear()
    End Sub

    Private Sub OnFolderPathTextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtFolderPath.TextChanged
        ' Trim makes a path of only spaces count as empty, so the add button stays disabled for
        ' it.
        cmdAddFolder.Enabled = Len(Trim(txtFolderPath.Text)) <> 0
    End Sub

    Private Sub OnFolderPathKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtFolderPath.KeyPress
        Dim keyAscii As Short = CShort(Asc(e.KeyChar))
        ' Enter runs the same add routine as the add button. keyAscii is never zeroed here, so the
        ' key is not marked handled.
        If keyAscii = 13 Then AddSharedFolder(cmdAddFolder, New EventArgs())
        e.KeyChar = Chr(keyAscii)
        If keyAscii = 0 Then e.Handled = True
    End Sub

    Private Sub OnPlaceholderLoad(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    ''' <summary>
    ''' Tag holds the state for the next click. A click with Tag Ascending, or with Tag holding
    ''' neither order as on the first click, builds the comparer with Ascending. A click with Tag
    ''' Descending builds it with None, so successive clicks alternate between the two.
    ''' </summary>
    Private Sub OnFolderColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles lvwFolders.ColumnClick
        If lvwFolders.Tag = SortOrder.Ascending Then
            lvwFolders.Tag = SortOrder.Descending
            lvwFolders.ListViewItemSorter = New ListViewItemComparer(e.Column, SortOrder.Ascending)
        ElseIf lvwFolders.Tag = SortOrder.Descending Then
            lvwFolders.Tag = SortOrder.Ascending
            lvwFolders.ListViewItemSorter = New ListViewItemComparer(e.Column, SortOrder.None)
        Else
            lvwFolders.Tag = SortOrder.Descending
            lvwFolders.ListViewItemSorter = New ListViewItemComparer(e.Column, SortOrder.Ascending)
        End If
    End Sub

    Private Sub OnFolderItemChecked(ByVal sender As Object, ByVal e As ItemCheckedEventArgs) Handles lvwFolders.ItemChecked
        Dim item As ListViewItem = e.Item
        cmdCancel.Enabled = lvwFolders.Items.Count > 0 Or DomainTreeHelpers.IsAnySharedFolderSelectedInListview(lvwFolders)
    End Sub

    ''' <summary>
    ''' Acts only when Sorting is already Ascending or Descending. Each click swaps Sorting and
    ''' builds the comparer with Ascending or None; with Sorting at None the click does nothing.
    ''' </summary>
    Private Sub OnSelectedAccountsColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs)
        Dim column As ColumnHeader = lvwSelectedAccounts.Columns(e.Column)
        If lvwSelectedAccounts.Sorting = SortOrder.Ascending Then
            lvwSelectedAccounts.Sorting = SortOrder.Descending
            lvwSelectedAccounts.ListViewItemSorter = New ListViewItemComparer(e.Column, SortOrder.Ascending)
        ElseIf lvwSelectedAccounts.Sorting = SortOrder.Descending Then
            lvwSelectedAccounts.Sorting = SortOrder.Ascending
            lvwSelectedAccounts.ListViewItemSorter = New ListViewItemComparer(e.Column, SortOrder.None)
        End If
    End Sub

    Private Sub AddListItemToList(ByRef targetListView As ListView, ByRef sourceItem As ListViewItem)
        ' The copy keeps the source item's key, text and second column, with no image.
        Dim newItem As ListViewItem = targetListView.Items.Add(sourceItem.Name, sourceItem.Text, "")
        If newItem.SubItems.Count > 1 Then
            newItem.SubItems(0).Text = sourceItem.SubItems(0).Text
        Else
            newItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, sourceItem.SubItems(1).Text))
        End If
    End Sub

    Private Sub AddDataGridRowToList(ByRef targetListView As ListView, ByRef row As DataGridViewRow)
        ' Both cells must hold non-Nothing values, since ToString is called on each. Cell 0
        ' supplies the key and text, and cell 1 the second column.
        Dim newItem As ListViewItem = targetListView.Items.Add(row.Cells(0).Value.ToString(), row.Cells(0).Value.ToString(), "")
        If newItem.SubItems.Count > 1 Then
            newItem.SubItems(0).Text = row.Cells(1).Value.ToString()
        Else
            newItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, row.Cells(1).Value.ToString()))
        End If
    End Sub

    Private Sub OnSelectedAccountsChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim count As Long = 0
        ReservedHook()
        cmdCancel.Enabled = lvwSelectedAccounts.Items.Count > 0
    End Sub

    ''' <summary>
    ''' Removes the first selected account, then selects the last remaining row so the list keeps a
    ''' current item.
    ''' </summary>
    Private Sub OnRemoveAccountClick(ByVal sender As Object, ByVal e As EventArgs)
        If lvwSelectedAccounts.Items.Count > 0 Then
            If lvwSelectedAccounts.SelectedItems.Count > 0 Then
                RemoveListItemAt(lvwSelectedAccounts, lvwSelectedAccounts.SelectedItems(0).Index)
                If lvwSelectedAccounts.Items.Count > 0 Then lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
            End If
        End If
        ReservedHook()
    End Sub

    Private Sub OnBackClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ' In RevokeMode 0, going back from the last step jumps three steps, for example from 6 to
        ' 3 when the last step is 6. Otherwise, and in every other mode, it goes back one step.
        ' Next is then re-enabled and ToggleFrames runs with the new step.
        If RevokeMode = 0 Then
            If _currentStep = _lastStep Then
                _currentStep = CShort(_currentStep - 3)
            Else
                _currentStep = CShort(_currentStep - 1)
            End If
        Else
            If _currentStep = _lastStep Then
                _currentStep = CShort(_currentStep - 1)
            Else
                _currentStep = CShort(_currentStep - 1)
            End If
        End If
        cmdCancel.Text = "&Next"
        cmdCancel.Enabled = True
        ToggleFrames()
    End Sub

    Private Sub OnImportFolderFromFileClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdImportFolderUNCPathFromFile.Click
        ' Any error is written to the log with its number and description, and the handler ends
        ' without showing a message.
        On Error GoTo ErrorHandler
        My.Forms.MainForm.dlgOpen.FileName = ""
        My.Forms.MainForm.dlgOpen.Filter = "Text Documents (*.txt)|*.txt"
        If My.Forms.MainForm.dlgOpen.ShowDialog() = DialogResult.OK Then
            ' The chosen path is kept in a field, and this form is given to the progress dialog
            ' controller as its data collector. Cancelling the file dialog exits with nothing
            ' changed.
            _importFilePath = My.Forms.MainForm.dlgOpen.FileName
            If Not mGlob.ISEmpty(_importFilePath) Then
                mobjProcessingDialog = New ReportScheduling.ProgressDialogController()
                mobjProcessingDialog.DialogCaption = "Importing..."
                mobjProcessingDialog.DataCollectorObject = Me
                mobjProcessingDialog.ProgressDialog = My.Forms.ProgressDialogForm
                mobjProcessingDialog.ShowDialog()
            End If
        Else
            Exit Sub
        End If
        Exit Sub
ErrorHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "cmdImportFolderUNCPathFromFile_Click")
    End Sub

End Class
End Namespace
