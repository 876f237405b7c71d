' Handles the shared-folder step of the copy-permissions wizard. RunShareSelection fills the
' shared search settings, shows the share selection dialog modally, and then walks the checked
' nodes of its enterprise tree. CollectSelectedShares visits the top-level nodes and passes each
' one to SearchSharesSubNodes, which recurses through the children. Together they add checked
' shares to SearchCollection, keyed by lower-cased name, and add folders to the source or target
' permissions list, depending on the selected tab. Unless input came from the program, one of two
' Process…Input methods then loads the host names stored for the report and enumerates shares when
' NeedsReportRefresh asks for it.
Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when CloseButton is clicked. Because of On Error Resume Next, a failing statement is
    ''' skipped and the following steps still run, so a failure partway through can leave the list
    ''' views or the collection partly updated.
    ''' </summary>
    Private Sub RunShareSelection(ByVal sender As Object, ByVal e As EventArgs) Handles CloseButton.Click
        On Error Resume Next
        Dim blnCollect As Boolean
        Dim dlgResult As DialogResult
        mGlob.IsInputAlreadyGiven = True
        ' Clearing _isUpdating here re-arms the one-time evaluation-limit message in
        ' AddCollectedShareToListView for this selection run.
        _isUpdating = False
        _searchInfo.IsPermissionsReport = True
        _searchInfo.ReportID = _permissionManagerInfo.ReportKey
        _searchInfo.EnableApplyToOption = False
        _searchInfo.OperationMode = True
        _searchInfo.ReportName = _permissionManagerInfo.ReportKey
        _searchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
        ' The listed report keys give enum object type "1" and every other key gives "2". For
        ' example, "Report211" yields "1" and "Report223" yields "2".
        If _permissionManagerInfo.ReportKey = "Report213" Or _permissionManagerInfo.ReportKey = "Report222" Or _permissionManagerInfo.ReportKey = "Report211" Or _permissionManagerInfo.ReportKey = "Report213" Or _permissionManagerInfo.ReportKey = "Report214" Then
            _searchInfo.EnumObjectType = CStr(1)
        Else
            _searchInfo.EnumObjectType = CStr(2)
        End If
        ' The dialog gets the same SearchInfo object configured above, so its settings must be
        ' complete before ShowDialog.
        My.Forms.ShareSelectionForm.gobjReportInfo = _searchInfo
        dlgResult = My.Forms.ShareSelectionForm.ShowDialog()
        ' Assigning Nothing to a My.Forms default instance disposes the form, so the next access
        ' builds a fresh dialog with an empty tree.
        If dlgResult = DialogResult.Cancel Then
            My.Forms.ShareSelectionForm = Nothing
            Exit Sub
        End If
        blnCollect = False
        ' Shares are gathered into SearchCollection only while it is empty. For example, after a
        ' first run leaves three entries, later runs pass False and only update the list views.
        If SearchCollection.Count = 0 Then
            blnCollect = True
        Else
            blnCollect = False
        End If
        ' The tree must be read here, before the next line disposes the form that owns it.
        CollectSelectedShares(My.Forms.ShareSelectionForm.tvwEnterprise, False, blnCollect)
        My.Forms.ShareSelectionForm = Nothing
        If Not IsInputFromProgram Then
            ' These four keys route to the per-user path, which only acts above 220. All other
            ' keys route to the server path, which only acts below 220.
            If _permissionManagerInfo.ReportKey = "Report222" Or _permissionManagerInfo.ReportKey = "Report223" Or _permissionManagerInfo.ReportKey = "Report224" Or _permissionManagerInfo.ReportKey = "Report225" Then
                ProcessSpecicUserShareInput()
            Else
                ProcessServerShareInput()
            End If
        End If
        ' Button and option states are refreshed last so they reflect the rows just added.
        UpdateSourceOptionsState()
        UpdateAddRemoveButtons()
    End Sub

    ''' <summary>
    ''' Scans only the root nodes of the given tree and delegates every subtree to
    ''' SearchSharesSubNodes. Passing blnIsCanelled as True suppresses list-view updates, and
    ''' blnCollect controls whether checked shares enter SearchCollection.
    ''' </summary>
    Public Sub CollectSelectedShares(ByRef trvShareFolder As TreeView, blnIsCanelled As Boolean, blnCollect As Boolean)
        Dim objSharedNode As TreeNode
        Dim objShares As SharedFolderOptions
        Dim strSerInShares As String = String.Empty
        Dim strHostName As String = String.Empty
        Dim blnIncludeSubFolder As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Try
            For Each objSharedNode In trvShareFolder.Nodes
                ' A node qualifies only when its image key is "checked1" and its tag is neither
                ' "server" nor "scanserver".
                If Not objSharedNode Is Nothing And objSharedNode.ImageKey = "checked1" And (Not (objSharedNode.Tag = "server" Or objSharedNode.Tag = "scanserver")) Then
                    strSerInShares = objSharedNode.Tag
                    ' At the root level a node is collected only when its tag is exactly
                    ' "#SHARE#". Deeper levels instead test for the tag prefix.
                    If blnCollect AndAlso Not String.IsNullOrEmpty(strSerInShares) AndAlso strSerInShares = "#SHARE#" Then
                        objShares = New SharedFolderOptions
                        objShares.SharedFolderName = objSharedNode.Text
                        blnIncludeSubFolder = objShares.IncludeSubFolders
                        intSubFolderLevel = objShares.SubFolderLevel
                        ' The lower-cased text is the collection key, so "Data" and "DATA" map to
                        ' one entry and a repeated share is not added twice.
                        If Not SearchCollection.Contains(LCase(objSharedNode.Text)) Then SearchCollection.Add(objShares, LCase(objSharedNode.Text))
                        objShares = Nothing
                    End If
                End If
                If objSharedNode.ImageKey = "checked1" And (Not (objSharedNode.Tag = "server" Or objSharedNode.Tag = "scanserver")) Then
                    strHostName = objSharedNode.Tag
                    If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(strHostName) AndAlso strHostName.StartsWith("*$^&@") Then
                        ' The tab caption decides the target list: "1" fills the source list and
                        ' "2" the target list. Any other caption adds nothing. The host text is
                        ' taken from the node's grandparent.
                        Select Case CInt(MainTabs.SelectedTab.Text)
                            Case "1"
                                _activeListView = SourcePermissionsList
                                AddFolderToListView(_activeListView, objSharedNode.Text, objSharedNode.Parent.Parent.Text)
                            Case "2"
                                _activeListView = TargetPermissionsList
                                AddFolderToListView(_activeListView, objSharedNode.Text, objSharedNode.Parent.Parent.Text)
                        End Select
                    End If
                End If
                ' Recursion happens for every root node, checked or not, so checked shares beneath
                ' an unchecked server are still found.
                SearchSharesSubNodes(objSharedNode, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            ' The logged number and description come from the VB Err object rather than from ex.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Ensures SearchCollection exists, then, for report numbers above 220, gathers the stored host
    ''' names and enumerates their shares if a refresh is needed.
    ''' </summary>
    Public Sub ProcessSpecicUserShareInput()
        If SearchCollection Is Nothing Then
            SearchCollection = New Collection
        End If


        ' Stripping "Report" and converting the rest gives the numeric id, so "Report222" becomes
        ' 222. A non-numeric remainder makes the conversion throw.
        Dim intReportID As Short = Replace(REPORT_ID, "Report", "")
        If intReportID > 220 Then


            Dim lstSharedFolders As New List(Of String)
            ' The stored hosts are looked up under TempReportName until a search is loaded, and
            ' under SearchReportName afterward.
            If Not IsSearchLoaded Then
                LoadHostsFromDatabase(TempReportName, lstSharedFolders)
            Else
                LoadHostsFromDatabase(SearchReportName, lstSharedFolders)
            End If


            Cursor.Current = Cursors.WaitCursor
            ' The enumerator database name is picked per back end: a file name for MDB, and a SQL
            ' database name otherwise. Shares are enumerated only when NeedsReportRefresh returns
            ' True for these hosts.
            If NeedsReportRefresh(lstSharedFolders, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupHelpers.GObj_DataHandler.GetTableResName("Enumerator")) Then
                EnumerateSharesFromPaths(lstSharedFolders)
            End If
            Cursor.Current = Cursors.Default
        End If
    End Sub


    ''' <summary>
    ''' Server counterpart of ProcessSpecicUserShareInput, acting only for report numbers below 220.
    ''' An id of exactly 220 is handled by neither method, so nothing is loaded for it.
    ''' </summary>
    Public Sub ProcessServerShareInput()
        Dim intReportID As Short = Replace(REPORT_ID, "Report", "")
        ' Collecting the hosts which is checked in ENterprise.
        If intReportID < 220 Then
            Dim lstSharedFolders As New List(Of String)
            ' Unlike the per-user path, the task name here is REPORT_ID itself.
            LoadHostsFromDatabase(REPORT_ID, lstSharedFolders)
            Cursor.Current = Cursors.WaitCursor
            If NeedsReportRefresh(lstSharedFolders, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupHelpers.GObj_DataHandler.GetTableResName("Enumerator")) Then
                EnumerateSharesFromPaths(lstSharedFolders)
            End If
            Cursor.Current = Cursors.Default
        End If
    End Sub


    ''' <summary>
    ''' Same row-adding logic as AddFolderToListView, but an evaluation licence caps the list at
    ''' five rows.
    ''' </summary>
    Private Sub AddCollectedShareToListView(ByRef lstSearchLists As ListView, ByRef strFolder As String, strHost As String)
        Dim lstLicenseItem As ListViewItem
        Dim blnIncludeSubfolder As Boolean
        Dim intSubFolderLevel As Short
        Try
            ' _isBusy is True only for the evaluation licence type, which sends the work to the
            ' capped branch below.
            If mGlob.gVssEvalType = mGlob.VSSEvalType.VssEvalTypeEval Then
                _isBusy = True
            Else
                _isBusy = False
            End If

            If Not lstSearchLists Is Nothing Then
                Err.Clear()
                ' Looking up an item by a key that is absent returns Nothing, so a folder already
                ' listed under its lower-cased key is left untouched.
                lstLicenseItem = lstSearchLists.Items.Item(LCase(strFolder))
                If lstLicenseItem Is Nothing Then
                    If Not _isBusy Then
                        ' The three-string Add overload takes key, text and image key, so the host
                        ' string is stored as the item's image key.
                        lstLicenseItem = lstSearchLists.Items.Add(LCase(strFolder), strFolder, strHost)
                        Err.Clear()
                        Dim objTempShare As New SharedFolderOptions
                        objTempShare.SharedFolderName = strFolder
                        blnIncludeSubfolder = objTempShare.IncludeSubFolders
                        intSubFolderLevel = objTempShare.SubFolderLevel
                        objTempShare = Nothing
                        ' A newly added item holds only its own text as subitem 0, so the Insert
                        ' branches run. They put the subfolder flag in column 1 and the level in
                        ' column 2.
                        If lstLicenseItem.SubItems.Count > 1 Then
                            lstLicenseItem.SubItems(0).Text = blnIncludeSubfolder
                        Else
                            lstLicenseItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnIncludeSubfolder))
                        End If
                        ' A level of 0 is shown as "All", and any other level as its number. For
                        ' example, a level of 3 shows "3".
                        If intSubFolderLevel = 0 Then
                            If lstLicenseItem.SubItems.Count > 2 Then
                                lstLicenseItem.SubItems(1).Text = "All"
                            Else
                                lstLicenseItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                            End If
                        Else
                            If lstLicenseItem.SubItems.Count > 2 Then
                                lstLicenseItem.SubItems(1).Text = intSubFolderLevel
                            Else
                                lstLicenseItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, intSubFolderLevel))
                            End If
                        End If
                    Else
                        ' New rows are accepted while fewer than five exist. With five rows
                        ' already listed, the next folder falls through to the message branch.
                        If lstSearchLists.Items.Count < 5 Then
                            lstLicenseItem = lstSearchLists.Items.Add(LCase(strFolder), strFolder, strHost)
                            Err.Clear()
                            Dim objTempShare As New SharedFolderOptions
                            objTempShare.SharedFolderName = strFolder
                            blnIncludeSubfolder = objTempShare.IncludeSubFolders
                            intSubFolderLevel = objTempShare.SubFolderLevel
                            objTempShare = Nothing
                            If lstLicenseItem.SubItems.Count > 1 Then
                                lstLicenseItem.SubItems(0).Text = blnIncludeSubfolder
                            Else
                                lstLicenseItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnIncludeSubfolder))
                            End If
                            If intSubFolderLevel = 0 Then
                                If lstLicenseItem.SubItems.Count > 2 Then
                                    lstLicenseItem.SubItems(1).Text = "All"
                                Else
                                    lstLicenseItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                                End If
                            Else
                                If lstLicenseItem.SubItems.Count > 2 Then
                                    lstLicenseItem.SubItems(1).Text = intSubFolderLevel
                                Else
                                    lstLicenseItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, intSubFolderLevel))
                                End If
                            End If
                        Else
                            ' The message appears once per selection run because _isUpdating stays
                            ' True until RunShareSelection resets it. For example, adding two more
                            ' folders to a full list shows one message, and the second folder is
                            ' skipped silently.
                            If _isUpdating = False Then
                                _isUpdating = True
                                MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.Information, "NTFS Security Manager")
                                Exit Sub
                            End If
                        End If
                    End If

                End If

            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Adds one row per folder, keyed by the lower-cased folder name. Existing keys are skipped, so
    ''' calling this repeatedly for the same share is harmless.
    ''' </summary>
    Private Sub AddFolderToListView(ByRef lstSearchLists As ListView, ByRef strFolder As String, strHost As String)
        Dim lstLicenseItem As ListViewItem
        Dim blnIncludeSubfolder As Boolean
        Dim intSubFolderLevel As Short
        Try
            If Not lstSearchLists Is Nothing Then
                Err.Clear()
                ' A missing key yields Nothing here, which is the only case in which a row is
                ' created.
                lstLicenseItem = lstSearchLists.Items.Item(LCase(strFolder))
                If lstLicenseItem Is Nothing Then
                    lstLicenseItem = lstSearchLists.Items.Add(LCase(strFolder), strFolder, strHost)
                    Err.Clear()
                    Dim objTempShare As New SharedFolderOptions
                    objTempShare.SharedFolderName = strFolder
                    blnIncludeSubfolder = objTempShare.IncludeSubFolders
                    intSubFolderLevel = objTempShare.SubFolderLevel
                    objTempShare = Nothing
                    If lstLicenseItem.SubItems.Count > 1 Then
                        lstLicenseItem.SubItems(0).Text = blnIncludeSubfolder
                    Else
                        lstLicenseItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnIncludeSubfolder))
                    End If
                    ' Same column rule as above: level 0 is displayed as "All", and otherwise the
                    ' level number is shown.
                    If intSubFolderLevel = 0 Then
                        If lstLicenseItem.SubItems.Count > 2 Then
                            lstLicenseItem.SubItems(1).Text = "All"
                        Else
                            lstLicenseItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If lstLicenseItem.SubItems.Count > 2 Then
                            lstLicenseItem.SubItems(1).Text = intSubFolderLevel
                        Else
                            lstLicenseItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, intSubFolderLevel))
                        End If
                    End If
                End If

            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "AddFolderToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Recursive worker for one node. It handles the node itself, then handles each child directly,
    ''' then recurses into each child. A child is therefore processed twice, but the keyed
    ''' collection and the keyed list lookup keep duplicates out.
    ''' </summary>
    Public Sub SearchSharesSubNodes(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim objShares As SharedFolderOptions
        Dim strSerInShares As String = String.Empty
        Dim strHostName As String = String.Empty
        Dim blnIncludeSubFolder As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Try
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" And (Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver")) Then
                strSerInShares = PresentNode.Tag
                ' Below the root level, collection depends on the tag starting with the prefix
                ' literal rather than on it equalling "#SHARE#".
                If blnCollect AndAlso Not String.IsNullOrEmpty(strSerInShares) AndAlso strSerInShares.StartsWith("*$^&@") Then
                    objShares = New SharedFolderOptions
                    objShares.SharedFolderName = PresentNode.Text
                    blnIncludeSubFolder = objShares.IncludeSubFolders
                    intSubFolderLevel = objShares.SubFolderLevel
                    If Not SearchCollection.Contains(LCase(PresentNode.Text)) Then SearchCollection.Add(objShares, LCase(PresentNode.Text))
                    objShares = Nothing
                End If
            End If
            If PresentNode.ImageKey = "checked1" And (Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver")) Then
                strHostName = PresentNode.Tag
            End If
            ' strHostName stays empty unless the node passed the checked-and-not-server test, so
            ' unchecked nodes never reach a list view.
            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strHostName) AndAlso strHostName.StartsWith("*$^&@") Then
                Select Case CInt(MainTabs.SelectedTab.Text)
                    Case "1"
                        _activeListView = SourcePermissionsList
                        AddFolderToListView(_activeListView, PresentNode.Text, PresentNode.Parent.Parent.Text)
                    Case "2"
                        _activeListView = TargetPermissionsList
                        AddFolderToListView(_activeListView, PresentNode.Text, PresentNode.Parent.Parent.Text)
                End Select
            End If

            ' Leaf nodes skip the child loop and return from here.
            If PresentNode.Nodes.Count > 0 Then
                Dim objNextSharedNode As TreeNode
                For Each objNextSharedNode In PresentNode.Nodes
                    If Not objNextSharedNode Is Nothing Then
                        strSerInShares = String.Empty
                        strSerInShares = objNextSharedNode.Tag
                        If blnCollect AndAlso objNextSharedNode.ImageKey = "checked1" AndAlso Not String.IsNullOrEmpty(strSerInShares) AndAlso strSerInShares.StartsWith("*$^&@") Then
                            objShares = New SharedFolderOptions
                            objShares.SharedFolderName = objNextSharedNode.Text
                            blnIncludeSubFolder = objShares.IncludeSubFolders
                            intSubFolderLevel = objShares.SubFolderLevel
                            ' The collection is created on demand, because this path can run
                            ' before ProcessSpecicUserShareInput has created it.
                            If SearchCollection Is Nothing Then SearchCollection = New Collection
                            If Not SearchCollection.Contains(LCase(objNextSharedNode.Text)) Then SearchCollection.Add(objShares, LCase(objNextSharedNode.Text))
                            objShares = Nothing
                        End If
                        ' strHostName is reset for each child so an earlier child's tag cannot
                        ' make an unchecked sibling qualify.
                        strHostName = String.Empty
                        If objNextSharedNode.ImageKey = "checked1" And (Not (objNextSharedNode.Tag = "server" Or objNextSharedNode.Tag = "scanserver")) Then
                            strHostName = objNextSharedNode.Tag
                        End If
                        If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strHostName) AndAlso strHostName.StartsWith("*$^&@") Then
                            Select Case CInt(MainTabs.SelectedTab.Text)
                                Case "1"
                                    _activeListView = SourcePermissionsList
                                    AddFolderToListView(_activeListView, objNextSharedNode.Text, objNextSharedNode.Parent.Parent.Text)
                                Case "2"
                                    _activeListView = TargetPermissionsList
                                    AddFolderToListView(_activeListView, objNextSharedNode.Text, objNextSharedNode.Parent.Parent.Text)
                            End Select
                        End If
                    End If
                    ' The recursive call runs even for a child that was Nothing or unchecked, so
                    ' checked descendants deeper down are still reached.
                    SearchSharesSubNodes(objNextSharedNode, blnIsCancelled, blnCollect)
                Next
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Appends to lstFile the distinct, non-empty host names stored for strTaskName. Existing
    ''' entries in the list are kept. With the MDB back end it uses late-bound ADODB objects, and
    ''' with SQL it uses the connection helpers plus a table-name prefix.
    ''' </summary>
    Private Sub LoadHostsFromDatabase(ByVal strTaskName As String, ByRef lstFile As List(Of String))
        Dim blnOpenConnection As Boolean
        Dim objOLDB As Object = Nothing
        Dim objRSDB As Object = Nothing
        blnOpenConnection = False
        Dim blnOpenRecordset As Boolean = False
        Dim strResName As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objOLDB = CreateObject("ADODB.Connection")
            ' If the back end is neither MDB nor SQL, no connection is opened and the list is
            ' returned unchanged.
            blnOpenConnection = mGlob.OpenConnection(objOLDB, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnOpenConnection = mGlob.OpenDBConnectionEx(objOLDB, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            strResName = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
        End If
        If blnOpenConnection Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objRSDB = CreateObject("ADODB.Recordset")
                ' The task name passes through mGlob.Quotes before it is placed in the filter, and
                ' the recordset is forward-only and read-only, matching a single pass.
                blnOpenRecordset = mGlob.OpenRecordSet(objRSDB, "Select * from tblHostsListForObjectEnum where [TaskName] = " & mGlob.Quotes(strTaskName), objOLDB, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' For SQL, the resource prefix from GetTableResName is prepended inside the
                ' bracketed table name.
                blnOpenRecordset = mGlob.OpenRecordsetEx(objOLDB, objRSDB, "Select * from [" & strResName & "tblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(strTaskName))
            End If
            If blnOpenRecordset Then
                Dim strTempSharedFolder As String
                ' Rows are read until EOF, taking the "Host Name" field. A host that is empty or
                ' already in the list is skipped, so each host appears once.
                Do Until objRSDB.eof
                    strTempSharedFolder = String.Empty
                    strTempSharedFolder = objRSDB("Host Name").value
                    If Not mGlob.ISEmpty(strTempSharedFolder) Then
                        If Not lstFile.Contains(strTempSharedFolder) Then lstFile.Add(strTempSharedFolder)
                    End If
                    objRSDB.MoveNext()
                Loop
                ' The recordset is closed before the connection, using the close helper that
                ' matches the back end that opened it.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(objRSDB, True)
                Else
                    mGlob.CloseRecordsetEx(objRSDB)
                End If
            End If
            ' The connection is closed even when the recordset failed to open.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(objOLDB)
            Else
                mGlob.CloseDBConnectionEx(objOLDB)
            End If
        End If

    End Sub

End Class
End Namespace
