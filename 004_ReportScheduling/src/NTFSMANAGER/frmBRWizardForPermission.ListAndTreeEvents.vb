' Event handlers and helpers for a permission-report wizard. Ticking a server or share in a source
' tree view mirrors it into tvwSelected under a "shares" or "dc" node, and later steps read those
' nodes back. EnumerateShares enumerates the shares of the chosen servers into the Enumerator
' store. PopulateFoldersFromDatabase reads that store's tblShares rows back and fills lvwFolders
' through AddFolderItem, which also records a SharedFolderOptions per folder in a collection under
' the same lowercase key. Key handlers share _ignoreNextClick with the click handlers: navigation
' keys in the shares tree suppress the following click, and Enter or Space call the click handler
' directly. cmdCancel serves as the Next button and cmdOK as Back.
Imports NTFSManagerCommon
Imports NTFSManagerAnalyser
Imports ReportScheduling
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace NTFSMANAGER
Partial Public Class frmBRWizardForPermission
   Inherits System.Windows.Forms.Form

   ''' <summary>
   ''' For each child of the "shares" node, splits text such as "CORP\FS01" at its first backslash
   ''' into server "FS01" and domain "CORP", or into server "FS01" and an empty domain when there is
   ''' no backslash. It then looks up that server's credentials and passes the whole list to the
   ''' enumerator.
   ''' </summary>
   Private Sub EnumerateShares()
      Dim enumrator As Enumerator
      Dim Sharesfldrnode As TreeNode
      Dim shareNode As TreeNode
      Dim cnt As Short
      Dim arrSharesadDetails() As String = Nothing
      Dim objShareDetails As New List(Of DomainUserNameandPasswordInfo)
      ' Tags the shared data handler with its resource and tab names before the enumerator
      ' receives it below.
      StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
      StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
      enumrator = New Enumerator
      enumrator.GObj_DataHandler = StartupHelpers.GObj_DataHandler
      Dim objServerDetails As DomainUserNameandPasswordInfo
      Sharesfldrnode = tvwSelected.Nodes("shares")
      If Not (Sharesfldrnode Is Nothing) Then
         If (Sharesfldrnode.GetNodeCount(False) > 0) Then
            ' The array has one slot per child node, so cnt never runs past it. With no children
            ' it stays Nothing, and the loop does not run because FirstNode is Nothing.
            ReDim arrSharesadDetails(Sharesfldrnode.GetNodeCount(False) - 1)
         End If
         cnt = 0

         shareNode = Sharesfldrnode.FirstNode
         Do Until shareNode Is Nothing

            Dim tmpSelectedShare As String = String.Empty
            Dim objServerName As String
            Dim objDomainName As String

            objServerName = shareNode.Text
            tmpSelectedShare = shareNode.Text

            objServerDetails = New DomainUserNameandPasswordInfo


            ' InStr is 1-based: for "CORP\FS01" it returns 5, and Mid from position 6 yields
            ' "FS01".
            If InStr(objServerName, "\") <> 0 Then
               objServerName = Mid(objServerName, InStr(objServerName, "\") + 1)
            End If


            arrSharesadDetails(cnt) = objServerName

            objDomainName = String.Empty
            ' Mid(text, 1, 5 - 1) takes "CORP" from "CORP\FS01".
            If (InStr(tmpSelectedShare, "\", CompareMethod.Binary) <> 0) Then
               objDomainName = Mid(tmpSelectedShare, 1, InStr(tmpSelectedShare, "\", CompareMethod.Binary) - 1)
            End If

            ' The sibling advance happens before the lookup so the loop test sees the next node.
            ' Only local strings are used after this point.
            shareNode = shareNode.NextNode

            ' The object created above is replaced by whatever the lookup returns, and that result
            ' is what is added to the list.
            objServerDetails = DomainTreeHelpers.GetComputerDomainNameUserNamePasswordList(objServerName, Me.Handle.ToInt32, objDomainName)
            objShareDetails.Add(objServerDetails)

            cnt = cnt + 1
         Loop

         ' The Enumerator store is checked with the call that matches the backend before
         ' collection starts. Any other backend option skips the check.
         If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            Call StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
         ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
            Call StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
         End If

         enumrator.CollectFolderWithDictionary(objShareDetails, False)

      End If
      enumrator = Nothing


      Erase arrSharesadDetails

   End Sub
   ''' <summary>
   ''' Joins every shares node into an SQL IN list, queries tblShares in the Enumerator store named
   ''' by strComputerName, and adds each row to Me.lvwFolders. Nodes "CORP\FS01" and "FS02" give "("
   ''' &amp; Quotes("\\FS01") &amp; "," &amp; Quotes("\\FS02") &amp; ")".
   ''' </summary>
   Private Sub PopulateFoldersFromDatabase(ByRef lvwFolders As ListView, ByRef strComputerName As String, ByRef lstSharedFolders As Collection)

      ' With errors resumed, a failure in opening, querying or reading a column passes to the next
      ' statement, so the list may end up partly filled instead of raising.
      On Error Resume Next

      Dim conADO As Object, rstADO As Object
      conADO = Nothing
      rstADO = Nothing

      Dim tmpUser As String
      Dim isOpen As Boolean

      tmpUser = ""

      Dim computernode As TreeNode

      computernode = Me.tvwSelected.Nodes("shares")
      If Not (computernode Is Nothing) Then
         If (computernode.GetNodeCount(False) > 0) Then

            Dim tmpnode As TreeNode
            tmpnode = computernode.FirstNode

            Do Until tmpnode Is Nothing

               Dim currDomainname As String
               currDomainname = tmpnode.Text


               If InStr(currDomainname, "\") <> 0 Then
                  currDomainname = Mid(currDomainname, InStr(currDomainname, "\") + 1)
               End If

               tmpUser = tmpUser & mGlob.Quotes("\\" & currDomainname) & ","

               tmpnode = tmpnode.NextNode
            Loop
         End If
      End If


      ' With no share nodes nothing is queried, but the first-item selection below still runs.
      If Len(tmpUser) <> 0 Then

         ' Drops the trailing comma left by the loop and wraps the list in parentheses.
         tmpUser = "(" & Strings.Left(tmpUser, Len(tmpUser) - 1) & ")"

         conADO = CreateObject("ADODB.Connection")
         ' strComputerName is the Access file, or on SQL Server the database whose Enumeration
         ' tables the enumerator fills.
         If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            isOpen = mGlob.OpenConnection(conADO, strComputerName)
         Else
            isOpen = mGlob.OpenDBConnectionEx(conADO, strComputerName)
         End If
         If isOpen Then

            rstADO = CreateObject("ADODB.Recordset")

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
               isOpen = mGlob.OpenRecordSet(rstADO, "Select * from [tblShares] where [ServerName] in " & tmpUser, conADO, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            Else
               ' On SQL Server the table name carries the prefix returned by
               ' GetTableResName("Enumerator").
               isOpen = mGlob.OpenRecordsetEx(conADO, rstADO, "Select * from [" & StartupHelpers.GObj_DataHandler.GetTableResName("Enumerator") & "tblShares] where [ServerName] in " & tmpUser)
            End If
            If isOpen Then
               Do Until rstADO.EOF

                  ' The row's DomainName value becomes the item's image key and Tag in
                  ' AddFolderItem.
                  AddFolderItem(Me.lvwFolders, rstADO("Share Path").Value, _sharedFolderCollection, rstADO("DomainName").Value)
                  rstADO.MoveNext()
               Loop

               Call CloseRecordset(rstADO, True)
            End If

            Call CloseConnection(conADO)

         End If

      End If

      If Me.lvwFolders.Items.Count > 0 Then
         Me.lvwFolders.Items.Item(0).Selected = True
      End If
   End Sub
   ''' <summary>
   ''' Every folder control depends on the list having rows. Next also needs
   ''' IsAnySharedFolderSelectedInListview to agree, and since And does not short-circuit, that
   ''' helper runs even when the list is empty.
   ''' </summary>
   Private Sub UpdateFolderButtons()
      Me.cmdEditFolderSettings.Enabled = Me.lvwFolders.Items.Count > 0
      Me.chkSelectAllFolders.Enabled = Me.lvwFolders.Items.Count > 0
      Me.chkHideIdenticalPermissions.Enabled = lvwFolders.Items.Count > 0
      Me.chkIncludeMembership.Enabled = lvwFolders.Items.Count > 0
      Me.chkIncludeSID.Enabled = lvwFolders.Items.Count > 0

      Me.cmdCancel.Enabled = lvwFolders.Items.Count > 0 And IsAnySharedFolderSelectedInListview(Me.lvwFolders)

      Me.ShowFoldersButton.Enabled = Me.lvwFolders.Items.Count > 0
   End Sub
   ''' <summary>
   ''' Adds a folder row only once per lowercase path, so "\\FS01\Data" and "\\fs01\data" share one
   ''' row. The matching SharedFolderOptions is stored in lstFolderCol under the same key. Column 2
   ''' shows IncludeSubFolders, and column 3 shows SubFolderLevel, or "All" when it is 0.
   ''' </summary>
   Private Sub AddFolderItem(ByRef lvwFolders As ListView, ByRef fPath As String, ByRef lstFolderCol As Collection, ByVal serverName As String)

      On Error Resume Next

      Dim exists As Boolean

      If lvwFolders Is Nothing Then Exit Sub

      Err.Clear()

      Dim itmX As ListViewItem

      ' The key indexer returns Nothing when no item has this key, which is what tells a new path
      ' from one already listed.
      itmX = lvwFolders.Items(LCase(fPath))

      If itmX Is Nothing Then

         ' ListView.Items.Add(key, text, imageKey): the lowercase path is the key, the original
         ' path is the text, and serverName is the image key.
         itmX = lvwFolders.Items.Add(LCase(fPath), fPath, serverName)
         itmX.Tag = serverName

         Err.Clear()

         Dim objShrFldrInfo As New SharedFolderOptions


         objShrFldrInfo.SharedFolderName = fPath

         ' Reads the defaults of a new SharedFolderOptions so the row shows them before the user
         ' edits anything.
         exists = objShrFldrInfo.IncludeSubFolders
         Dim tmplevl As Short = objShrFldrInfo.SubFolderLevel

         ' If the collection already holds this key, Add raises an error. On Error Resume Next
         ' passes over it, and the earlier entry is kept.
         lstFolderCol.Add(objShrFldrInfo, LCase(fPath))

         objShrFldrInfo = Nothing

         ' A freshly added item has one subitem, its own text, so the Insert branch supplies
         ' column 2 here. The Boolean is shown as "True" or "False".
         If itmX.SubItems.Count > 1 Then
            itmX.SubItems(0).Text = exists
         Else

            itmX.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, exists))
         End If

         ' Level 0 is displayed as "All". ShowFolderOptions maps "All" back to 0.
         If tmplevl = 0 Then
            If itmX.SubItems.Count > 2 Then
               itmX.SubItems(1).Text = "All"
            Else

               itmX.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
            End If
         Else
            If itmX.SubItems.Count > 2 Then
               itmX.SubItems(1).Text = tmplevl
            Else

               itmX.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, tmplevl))
            End If
         End If
      End If

   End Sub
   ''' <summary>
   ''' The remove and Next buttons are enabled only while lvwSelectedAccounts has rows.
   ''' </summary>
   Private Sub UpdateAccountButtons()
      If Me.lvwSelectedAccounts.Items.Count > 0 Then
         Me.cmdRemoveAccntFromList.Enabled = True
      Else
         Me.cmdRemoveAccntFromList.Enabled = False
      End If

      If Me.lvwSelectedAccounts.Items.Count > 0 Then
         Me.cmdCancel.Enabled = True
      Else
         Me.cmdCancel.Enabled = False
      End If
   End Sub
   ''' <summary>
   ''' A first child drawn with the "torch" image triggers loading that domain's servers. They are
   ''' added with the "unchecked" image, which OnSharedFolderNodeClick toggles.
   ''' </summary>
   Private Sub OnSharedFolderNodeExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwSharedFolderListServers.AfterExpand

      Dim node As TreeNode

      node = e.Node

      If node.FirstNode.ImageKey = "torch" Then

         MainForm.MessageLabel.Text = "Searching servers in '" & node.Text & "' domain..."

         FillTreeWithComputersEX(tvwSharedFolderListServers, node, False, "unchecked", "", True)
         ' DoEvents lets pending window messages run before the status text is cleared.
         Application.DoEvents()
         MainForm.MessageLabel.Text = ""

      End If


   End Sub
   ''' <summary>
   ''' Home, End and the arrow keys set _ignoreNextClick so the NodeMouseClick that follows keyboard
   ''' navigation is skipped. Any other key clears it.
   ''' </summary>
   Private Sub OnSharedFolderTreeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwSharedFolderListServers.KeyDown

      Dim KeyCode As Short = e.KeyCode
      Dim Shift As Short = e.KeyData \ &H10000

      Select Case KeyCode
         Case Keys.End, Keys.Home, Keys.Left, Keys.Up, Keys.Right, Keys.Down
            Me._ignoreNextClick = True

         Case Else
            Me._ignoreNextClick = False
      End Select
   End Sub
   ''' <summary>
   ''' Keys.Return (13) and Keys.Space (32) equal the character codes of Enter and space, so
   ''' comparing the key character against them works.
   ''' </summary>
   Private Sub OnSharedFolderTreeKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tvwSharedFolderListServers.KeyPress

      Dim KeyAscii As Short = Asc(e.KeyChar)

      If KeyAscii = Keys.Return Or KeyAscii = Keys.Space Then

         ' Zeroing the code makes the handler write Chr(0) back and mark the key handled, so the
         ' tree does no default processing for it.
         KeyAscii = 0
         Me._ignoreNextClick = False
         ' Acts like a click on the selected node. The flag is cleared first so the click handler
         ' does not skip it.
         OnSharedFolderNodeClick(tvwSharedFolderListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwSharedFolderListServers.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))

      End If

      e.KeyChar = Chr(KeyAscii)

      If KeyAscii = 0 Then

         e.Handled = True

      End If
   End Sub
   ''' <summary>
   ''' Toggles a server node between "checked" and "unchecked". A checked node adds a child under
   ''' "shares" whose key and text are the node's Name. An unchecked node removes the first node
   ''' with that Name found anywhere in tvwSelected. Nodes with any other image, such as domains,
   ''' are ignored.
   ''' </summary>
   Private Sub OnSharedFolderNodeClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwSharedFolderListServers.NodeMouseClick

      Dim tmpnode As TreeNode
      tmpnode = e.Node
      On Error Resume Next


      ' Swallows the single click that follows keyboard navigation, then re-arms for later clicks.
      If Me._ignoreNextClick Then

         Me._ignoreNextClick = False

         Exit Sub
      End If

      If tmpnode.ImageKey <> "unchecked" And tmpnode.ImageKey <> "checked" Then
         Exit Sub
      End If

      tmpnode.ImageKey = IIf(tmpnode.ImageKey = "unchecked", "checked", "unchecked")
      ' The selected image is kept in step so a highlighted node still shows its checked state.
      tmpnode.SelectedImageKey = tmpnode.ImageKey

      If tmpnode.ImageKey = "unchecked" Then

         tvwSelected.Nodes.Remove(tvwSelected.Nodes.Find(tmpnode.Name, True)(0))

      ElseIf tmpnode.ImageKey = "checked" Then
         tvwSelected.Nodes("shares").Nodes.Add(tmpnode.Name, tmpnode.Name)

      End If

      ' Next is enabled only while at least one share is chosen.
      Me.cmdCancel.Enabled = tvwSelected.Nodes("shares").GetNodeCount(False) > 0


   End Sub
   ''' <summary>
   ''' Works like the shares-tree expand, but the servers are drawn with "greencomputer", the image
   ''' OnUserNodeClick accepts.
   ''' </summary>
   Private Sub OnUserNodeExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwUserListServers.AfterExpand

      Dim node As TreeNode

      node = e.Node


      If node.FirstNode.ImageKey = "torch" Then

         MainForm.MessageLabel.Text = "Searching servers in '" & node.Text & "' domain..."

         FillTreeWithComputersEX(tvwUserListServers, node, False, "greencomputer", "", True)

         Application.DoEvents()

         MainForm.MessageLabel.Text = ""

      End If

   End Sub
   ''' <summary>
   ''' Unlike the shares tree, every key here clears _ignoreNextClick, so keyboard navigation never
   ''' suppresses the following click.
   ''' </summary>
   Private Sub OnUserTreeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwUserListServers.KeyDown

      Dim KeyCode As Short = e.KeyCode
      Dim Shift As Short = e.KeyData \ &H10000

      Me._ignoreNextClick = False

   End Sub
   Private Sub OnUserTreeKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tvwUserListServers.KeyPress

      Dim KeyAscii As Short = Asc(e.KeyChar)

      If KeyAscii = Keys.Return Or KeyAscii = Keys.Space Then

         KeyAscii = 0
         Me._ignoreNextClick = False
         OnUserNodeClick(tvwUserListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwUserListServers.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))

      End If

      e.KeyChar = Chr(KeyAscii)

      If KeyAscii = 0 Then

         e.Handled = True

      End If
   End Sub
   ''' <summary>
   ''' MouseButtons.Left is &amp;H100000 and Right is &amp;H200000, so integer division gives 1 and
   ''' 2. _isCancelled becomes True only for a right-button press and False for any other button.
   ''' </summary>
   Private Sub OnMouseButtonTracked(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvwUserListServers.MouseDown

      Dim Button As Short = e.Button \ &H100000
      Dim Shift As Short = Control.ModifierKeys \ &H10000
      Dim X As Single = VB6.PixelsToTwipsX(e.X)
      Dim Y As Single = VB6.PixelsToTwipsY(e.Y)
      Me._isCancelled = (Button = 2)

   End Sub
   ''' <summary>
   ''' Keeps at most one domain controller. "dc" is emptied on each click, and the clicked node is
   ''' added back, keyed "DC" &amp; Name, only if it shows "greencomputer". Clicking a domain node
   ''' therefore leaves "dc" empty and disables Next. LoadAccountsForSelection reads this node.
   ''' </summary>
   Private Sub OnUserNodeClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwUserListServers.NodeMouseClick

      Dim tmpnode As TreeNode
      tmpnode = e.Node


      On Error Resume Next


      If Me._ignoreNextClick Then

         Me._ignoreNextClick = False

         Exit Sub
      End If

      Err.Clear()

      ClearChildNodes(tvwSelected, tvwSelected.Nodes("dc"))

      Err.Clear()
      If tmpnode.ImageKey = "greencomputer" Then
         tvwSelected.Nodes("dc").Nodes.Add("DC" & tmpnode.Name, tmpnode.Name)
      End If

      Me.cmdCancel.Enabled = tvwSelected.Nodes("dc").GetNodeCount(False) > 0


   End Sub
   Private Sub OnSharedFolderPathChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFolderPath.TextChanged

      ' A path of only spaces trims to length 0 and keeps Add disabled.
      Me.cmdAddFolder.Enabled = Len(Trim(Me.txtFolderPath.Text)) <> 0

   End Sub
   Private Sub OnFolderPathKeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFolderPath.KeyPress

      Dim KeyAscii As Short = Asc(e.KeyChar)

      ' Enter adds the folder as if Add had been clicked. KeyAscii is left unchanged, so the key
      ' is not marked handled.
      If KeyAscii = Keys.Return Then

         AddFolder(cmdAddFolder, New System.EventArgs())

      End If

      e.KeyChar = Chr(KeyAscii)

      If KeyAscii = 0 Then

         e.Handled = True

      End If
   End Sub
   ''' <summary>
   ''' Each click alternates the list's Sorting between Ascending and Descending and installs a
   ''' comparer for the clicked column. When Sorting is None, neither branch runs, and Sort reuses
   ''' the current sorter.
   ''' </summary>
   Private Sub OnAccountsListColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwAccountsList.ColumnClick

      Dim cMark As ColumnHeader
      cMark = lvwAccountsList.Columns.Item(e.Column)

      If lvwAccountsList.Sorting = System.Windows.Forms.SortOrder.Ascending Then

         lvwAccountsList.Sorting = System.Windows.Forms.SortOrder.Descending
         lvwAccountsList.ListViewItemSorter = New ListViewItemComparer(e.Column, System.Windows.Forms.SortOrder.Ascending)

      ElseIf lvwAccountsList.Sorting = System.Windows.Forms.SortOrder.Descending Then

         lvwAccountsList.Sorting = System.Windows.Forms.SortOrder.Ascending

         lvwAccountsList.ListViewItemSorter = New ListViewItemComparer(e.Column, System.Windows.Forms.SortOrder.None)

      End If

      lvwAccountsList.Sort()

   End Sub
   ''' <summary>
   ''' A double-click is routed to the handler of the add button.
   ''' </summary>
   Private Sub OnAddAccountButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwAccountsList.DoubleClick

      OnSelectedAccountsChanged(cmdAddAccntToList, New System.EventArgs())

   End Sub
   ''' <summary>
   ''' lvwFolders.Tag holds the last order because the list's own Sorting is not changed. On the
   ''' first click Tag is Nothing, so the Else branch runs. After that the sequence is Descending,
   ''' then Ascending, then Descending again. Assigning ListViewItemSorter re-sorts the list, so no
   ''' Sort call is needed.
   ''' </summary>
   Private Sub OnFoldersColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwFolders.ColumnClick

      If lvwFolders.Tag = System.Windows.Forms.SortOrder.Ascending Then

         lvwFolders.Tag = System.Windows.Forms.SortOrder.Descending
         lvwFolders.ListViewItemSorter = New ListViewItemComparer(e.Column, System.Windows.Forms.SortOrder.Ascending)
      ElseIf lvwFolders.Tag = System.Windows.Forms.SortOrder.Descending Then
         lvwFolders.Tag = System.Windows.Forms.SortOrder.Ascending
         lvwFolders.ListViewItemSorter = New ListViewItemComparer(e.Column, System.Windows.Forms.SortOrder.None)
      Else
         lvwFolders.Tag = System.Windows.Forms.SortOrder.Descending
         lvwFolders.ListViewItemSorter = New ListViewItemComparer(e.Column, System.Windows.Forms.SortOrder.Ascending)

      End If
   End Sub
   Private Sub OnFoldersDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwFolders.DoubleClick

      If Me.lvwFolders.Items.Count > 0 Then

         ' ShowFolderOptions itself checks whether a row is selected, so a double-click on empty
         ' space only shows its message.
         ShowFolderOptions(cmdEditFolderSettings, New System.EventArgs())
      End If

   End Sub
   ''' <summary>
   ''' Copies the first selected row into a SharedFolderOptions. Column 2 gives IncludeSubFolders
   ''' from its "True" or "False" text. Column 3 gives SubFolderLevel, with "All" or "Not
   ''' Applicable" mapped to 0. The options, the shared collection and the list view are handed to
   ''' the modal options dialog.
   ''' </summary>
   Private Sub ShowFolderOptions(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditFolderSettings.Click

      If Me.lvwFolders.SelectedItems.Count > 0 Then

         Dim objShrFldrInfo As SharedFolderOptions
         objShrFldrInfo = New SharedFolderOptions


         objShrFldrInfo.SharedFolderName = Me.lvwFolders.SelectedItems.Item(0).Text
         objShrFldrInfo.IncludeSubFolders = Me.lvwFolders.SelectedItems.Item(0).SubItems(1).Text

         If Me.lvwFolders.SelectedItems.Item(0).SubItems(2).Text = "All" Or Me.lvwFolders.SelectedItems.Item(0).SubItems(2).Text = "Not Applicable" Then
            objShrFldrInfo.SubFolderLevel = 0
         Else
            objShrFldrInfo.SubFolderLevel = Me.lvwFolders.SelectedItems.Item(0).SubItems(2).Text
         End If
         objShrFldrInfo.SharedFoldersListCollection = _sharedFolderCollection
         objShrFldrInfo.SourceSharedFoldersListview = Me.lvwFolders
         FolderOptionsForm.gSharedFolderInfo = objShrFldrInfo
         FolderOptionsForm.ShowDialog()

         FolderOptionsForm = Nothing

         objShrFldrInfo = Nothing


      Else
         MessageBox.Show("Select a folder in the list", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)

      End If
   End Sub
   Private Sub OnSharedFolderItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvwFolders.ItemChecked

      Dim lvitem As ListViewItem = e.Item

      ' Each check change re-evaluates whether Next can be enabled.
      Me.cmdCancel.Enabled = IsAnySharedFolderSelectedInListview(Me.lvwFolders)


   End Sub
   ''' <summary>
   ''' Same alternation as the accounts list. No Sort call follows, so the re-sort comes from
   ''' assigning ListViewItemSorter.
   ''' </summary>
   Private Sub OnSelectedAccountsColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwSelectedAccounts.ColumnClick

      Dim cMark As ColumnHeader = Me.lvwSelectedAccounts.Columns.Item(e.Column)

      If Me.lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Ascending Then

         Me.lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Descending

         Me.lvwSelectedAccounts.ListViewItemSorter = New ListViewItemComparer(e.Column, System.Windows.Forms.SortOrder.Ascending)

      ElseIf Me.lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Descending Then

         Me.lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Ascending
         Me.lvwSelectedAccounts.ListViewItemSorter = New ListViewItemComparer(e.Column, System.Windows.Forms.SortOrder.None)

      End If

   End Sub
   ''' <summary>
   ''' Copies the key, the text and the second column into tmplvw with an empty image key. A new
   ''' item has one subitem, so the Insert branch normally runs.
   ''' </summary>
   Private Sub AddListViewItemToList(ByRef tmplvw As ListView, ByRef tmpitm As ListViewItem)

      Dim NewitmX As ListViewItem


      ' The source's SubItems(1) is its second column, which becomes the new item's second column.
      NewitmX = tmplvw.Items.Add(tmpitm.Name, tmpitm.Text, "")

      If NewitmX.SubItems.Count > 1 Then
         NewitmX.SubItems(0).Text = tmpitm.SubItems(1).Text
      Else

         NewitmX.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, tmpitm.SubItems(1).Text))
      End If


   End Sub
   ''' <summary>
   ''' Cell 0 becomes both the key and the text, and cell 1 becomes the second column.
   ''' </summary>
   Private Sub AddGridRowToList(ByRef tmplvw As ListView, ByRef tmpitm As DataGridViewRow)

      Dim NewitmX As ListViewItem

      NewitmX = tmplvw.Items.Add(tmpitm.Cells(0).Value.ToString, tmpitm.Cells(0).Value.ToString, "")

      If NewitmX.SubItems.Count > 1 Then
         NewitmX.SubItems(0).Text = tmpitm.Cells(1).Value.ToString
      Else

         NewitmX.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, tmpitm.Cells(1).Value.ToString))
      End If
   End Sub
   ''' <summary>
   ''' Like AddGridRowToList, but cell 2 is also kept in the Tag of the second-column subitem.
   ''' </summary>
   Private Sub AddGridRowWithTag(ByRef tmplvw As ListView, ByRef tmpitm As DataGridViewRow)

      Dim NewitmX As ListViewItem

      NewitmX = tmplvw.Items.Add(tmpitm.Cells(0).Value.ToString, tmpitm.Cells(0).Value.ToString, "")

      If NewitmX.SubItems.Count > 1 Then
         NewitmX.SubItems(0).Text = tmpitm.Cells(1).Value.ToString
         NewitmX.SubItems(0).Tag = tmpitm.Cells(2).Value.ToString
      Else
         Dim objLVIS As New ListViewItem.ListViewSubItem

         objLVIS.Text = tmpitm.Cells(1).Value.ToString
         objLVIS.Tag = tmpitm.Cells(2).Value.ToString

         NewitmX.SubItems.Insert(1, objLVIS)
      End If
   End Sub
   ''' <summary>
   ''' Moves no items. It only refreshes the remove and Next buttons from the current count of
   ''' selected accounts.
   ''' </summary>
   Private Sub OnSelectedAccountsChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddAccntToList.Click

      UpdateAccountButtons()

      Me.cmdCancel.Enabled = Me.lvwSelectedAccounts.Items.Count > 0

   End Sub
   Private Sub OnRemoveAccountClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveAccntFromList.Click

      If Me.lvwSelectedAccounts.Items.Count > 0 Then
         If Me.lvwSelectedAccounts.SelectedItems.Count > 0 Then

            RemoveListItem(Me.lvwSelectedAccounts)
         End If
      End If

      UpdateAccountButtons()

      Me.cmdCancel.Enabled = Me.lvwSelectedAccounts.Items.Count > 0

   End Sub
   ''' <summary>
   ''' At least one account type must be ticked. In group mode with a DC chosen, the domain prefix
   ''' is stripped from the first "dc" node and user groups are enumerated. BuildAccountFilter then
   ''' runs inside that branch and again below. With no DC, only the later call runs, with an empty
   ''' computer name. In user mode the chosen profile's computers fill domainnamelist for
   ''' BuildAccountTypeFilter.
   ''' </summary>
   Private Sub LoadAccountsForSelection(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdShowAccounts.Click

      Dim ComputerName As String = String.Empty

      Dim domainnamelist As New List(Of String)

      If Me.chkUser.CheckState = CheckState.Unchecked And Me.chkGlobalGroup.CheckState = CheckState.Unchecked And Me.chkLocalGroup.CheckState = CheckState.Unchecked Then

         MsgBox("Select an account type", MsgBoxStyle.Exclamation, "NTFS Security Manager")
         Exit Sub
      End If

      If Me.GroupRadioButton.Checked Then

         If tvwSelected.Nodes("dc").GetNodeCount(False) > 0 Then
            ComputerName = tvwSelected.Nodes("dc").FirstNode.Text  'Getting the computer name

            If InStr(ComputerName, "\") <> 0 Then
               ComputerName = Mid(ComputerName, InStr(ComputerName, "\") + 1)
            End If
            EnumerateUserGroups()


            ' IIf evaluates both arguments, so DbName and SingleSQLDbName are both called, and the
            ' one matching the backend is passed.
            Call BuildAccountFilter(Me.lvwAccountsList, ComputerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")))
         End If
      ElseIf Me.UserRadioButton.Checked Then

         ' The placeholder entry, or no entry, loads nothing, leaving domainnamelist empty for
         ' BuildAccountTypeFilter below.
         If Me.ServerComboBox.SelectedItem IsNot Nothing AndAlso Me.ServerComboBox.SelectedItem.ToString() <> "--Select a Profile--" Then

            GetComputerListView(Me.ServerComboBox.SelectedItem.ToString(), domainnamelist)

            Dim lstUsersGroupSIDString As New List(Of String)
            ' Collects SID strings for the profile's hosts into lstUsersGroupSIDString. Reports
            ' are prepared only when it returns at least one.
            CheckReportStatusForHosts(domainnamelist, "Reports-Enumeration-UserGroups", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), lstUsersGroupSIDString)
            If lstUsersGroupSIDString.Count > 0 Then
               PrepareUserGroupReports(lstUsersGroupSIDString)
            End If

         End If
      End If

      If Me.GroupRadioButton.Checked Then
         Call BuildAccountFilter(Me.lvwAccountsList, ComputerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")))
      Else
         Call BuildAccountTypeFilter(Me.lvwAccountsList, domainnamelist, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")))
      End If

   End Sub
   ''' <summary>
   ''' Steps back one wizard page, relabels the buttons, and shows the matching frame. From the
   ''' action pane one step is hidden. Going from step 5 of 5 to step 4 shows "Step 3 of 4" there
   ''' and "Step 4 of 5" otherwise.
   ''' </summary>
   Private Sub OnBackClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

      If Me._currentStep = Me._totalSteps Then
         Me._currentStep = Me._currentStep - 1   'sets - 1 to label info so that step 5 (step 4 in wizard)
      Else
         Me._currentStep = Me._currentStep - 1
      End If

      lblInfo.Text = IIf(Me.IsInputFromActionPane, "Step " & Me._currentStep - 1 & " of " & Me._totalSteps - 1, "Step " & Me._currentStep & " of " & Me._totalSteps)

      ' cmdCancel acts as Next, so after any step back it is relabeled and enabled again.
      Me.cmdCancel.Text = "&Next"
      Me.cmdCancel.Enabled = True


      ToggleFrames()
   End Sub

End Class
End Namespace
