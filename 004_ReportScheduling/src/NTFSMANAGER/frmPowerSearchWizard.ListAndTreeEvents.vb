' Fills the wizard's shared-folder list from a shares table, from a text file of UNC paths, or
' from a typed path, and keeps a keyed collection of per-folder options in step with the list
' rows. Each row's key is its lower-cased path, so the list item and the options entry can be
' found with the same key. Key handlers set or clear _isNavigating, and the tree click handlers
' read and clear it, so a click that comes right after keyboard navigation is ignored. The import
' button stores the chosen file in _importFilePath and shows a progress dialog controller that is
' given the form; Prepare then uses both to run ImportUNCFolderPathListFromFile. Editing a folder
' copies the selected row's columns into a SharedFolderOptions, shows the options form, and writes
' the result back to the row.
Option Explicit On

Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

#Region "Global Variable initializations"

    'Current Page number portion

    'Indicates whether a navigation key was pressed in the tree

    'File name passed to the import of the UNC folder path list

    'Power search criteria object
    Private _searchInfo As New SearchInfo
    Private _searchKeyword As String = String.Empty

    Private WithEvents objStatusUpdater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(True)

    Private _cancelRequested As Boolean = False
    Private _isSearchLoaded As Boolean = False
    Private _foldersLoaded As Boolean = False
    Private _basicPermissions As New List(Of String)
    Private _advancedPermissions As New List(Of String)
    Private _commonPermissions As New List(Of String)
    Private _folderNamesById As New Dictionary(Of Integer, String)
    Private _isFolderListDirty As Boolean = False
    Private _isAccountListDirty As Boolean = False
    Private _isGlobalGroup As Boolean = False
    Private _lastDomainName As String = String.Empty
    Private _accountDisplayNames As New Dictionary(Of String, String)
    Private _accountSettingsByName As New Dictionary(Of String, String)
    Private _levelSettingsById As New Dictionary(Of Integer, String)
    Private _selectedIndex As Integer = 0

    'Variable used to add progress message

#End Region

#Region "Activeway objects helpers"

    ''' <summary>
    ''' Adds the shares of the selected servers stored in the database to the folders list.
    ''' </summary>
    ''' <param name="objListView"></param>
    ''' <param name="sServerName"></param>
    ''' <param name="sDBPath"></param>
    ''' <param name="colFolderPaths"></param>
    ''' <param name="strTableName"></param>
    ''' <remarks></remarks>
    Private Sub LoadSharedFoldersFromDatabase(ByRef objListView As ListView, _
                                ByRef sServerName As String, _
                                ByRef sDBPath As String, _
                                ByRef colFolderPaths As Collection, _
                                ByVal strTableName As String)
        ' Any failure while connecting, querying or reading rows falls through to the next
        ' statement, so a failed open leaves blnConnected False and the database steps are
        ' skipped.
        On Error Resume Next
        Dim blnConnected As Boolean
        Dim objSharesConn As Object = Nothing
        Dim objSharesRS As Object = Nothing
        blnConnected = False
        Dim blnSharesExists As Boolean = False
        ' The result is put straight after "in" in the query, so it has to be a bracketed list of
        ' server names; an empty result skips all database work.
        Dim strServerList As String = PrepareSelectedServersList(sServerName)

        If Not mGlob.ISEmpty(strServerList) Then
            ' The Access path creates an ADODB connection before opening it; the SQL path passes
            ' the still-empty object to OpenDBConnectionEx.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objSharesConn = CreateObject("ADODB.Connection")
                blnConnected = mGlob.OpenConnection(objSharesConn, sDBPath)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnConnected = mGlob.OpenDBConnectionEx(objSharesConn, sDBPath)
            End If

            If blnConnected Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objSharesRS = CreateObject("ADODB.Recordset")
                    blnSharesExists = mGlob.OpenRecordSet(objSharesRS, "Select * from [tblShares] where [ServerName] in " & strServerList, objSharesConn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    ' On SQL the table name is prefixed, so a prefix of "X_" queries
                    ' [X_tblShares], while the Access path uses [tblShares] as it is.
                    blnSharesExists = mGlob.OpenRecordsetEx(objSharesConn, objSharesRS, "Select * from [" & strTableName & "tblShares] where [ServerName] in " & strServerList)
                End If

                If blnSharesExists Then
                    'get list of shares.
                    Do While Not objSharesRS.EOF
                        ' Each row's Share Path becomes a list item, and its DomainName value is
                        ' used as the item's image key; AddFolderItem ignores paths that are
                        ' already listed.
                        AddFolderItem(lvwFolders, objSharesRS("Share Path").Value, colFolderPaths, objSharesRS("DomainName").value)
                        objSharesRS.MoveNext()
                    Loop

                    ' The recordset and connection are closed with the helper that matches the
                    ' back end that opened them.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(objSharesRS, True)
                    Else
                        mGlob.CloseRecordsetEx(objSharesRS)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objSharesConn)
                Else
                    mGlob.CloseDBConnectionEx(objSharesConn)
                End If
            End If
        End If

        ' The first row is selected whether or not any rows were added by this call, so a list
        ' that already had rows also gets a selection.
        If lvwFolders.Items.Count > 0 Then
            lvwFolders.Items(0).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Enables/Disables control actions as per sharedfolders availability
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateButtonStates()
        ' All folder-related controls depend only on whether the list has rows.
        cmdEditFolderSettings.Enabled = lvwFolders.Items.Count > 0
        chkSelectAllFolders.Enabled = lvwFolders.Items.Count > 0
        chkHideIdenticalPermissions.Enabled = lvwFolders.Items.Count > 0
        _chkIncludeSubfolders.Enabled = lvwFolders.Items.Count > 0
        ' cmdCancel serves as the wizard's Next button (OnBackClick gives it the caption "&Next");
        ' the same expression is repeated in the check handlers so the two stay in agreement.
        cmdCancel.Enabled = (lvwFolders.Items.Count > 0) Or DomainTreeHelpers.IsAnySharedFolderSelectedInListview(lvwFolders)
        _cmdSaveReport.Enabled = lvwFolders.Items.Count > 0
    End Sub

#End Region

    'Adds the shared folder item to the listview
    Private Sub AddFolderItem(ByRef objListView As ListView, _
                              ByRef sSharePath As String, _
                              ByRef colFolderPaths As Collection, _
                              ByVal strObjectPickerImageRes As String)
        ' Errors are passed over, so a failed add leaves the list and the collection as far as
        ' they got.
        On Error Resume Next

        If Not objListView Is Nothing Then

            Err.Clear()
            Dim IncludeSubFolderFlag As Boolean
            Dim SubFolderLevel As Short

            ' Looking up by the lower-cased path returns Nothing when the key is absent, so
            ' "\\Srv\Share" and "\\srv\share" count as the same folder.
            Dim oItem As System.Windows.Forms.ListViewItem = objListView.Items(LCase(sSharePath)) 'returns item or nothing

            If oItem Is Nothing Then
                ' The key is lower-cased, the displayed text keeps the original casing, and the
                ' fourth argument is used as the image key.
                oItem = objListView.Items.Add(LCase(sSharePath), sSharePath, strObjectPickerImageRes)
                Err.Clear()

                'create class instance, represents the information currently associated with a listview item
                Dim sfi As New SharedFolderOptions
                sfi.SharedFolderName = sSharePath
                ' A new SharedFolderOptions supplies the default flag and level shown in the row's
                ' extra columns.
                IncludeSubFolderFlag = sfi.IncludeSubFolders
                SubFolderLevel = sfi.SubFolderLevel

                'add name of shared folder
                colFolderPaths.Add(sfi, LCase(sSharePath))

                sfi = Nothing

                'add includesubfolder column item
                If oItem.SubItems.Count > 1 Then
                    oItem.SubItems(0).Text = CStr(IncludeSubFolderFlag)
                Else
                    oItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, CStr(IncludeSubFolderFlag)))
                End If

                ' Level 0 is shown as "All", any other level as its number (level 2 shows "2");
                ' EditSelectedFolder reverses this mapping.
                If SubFolderLevel = 0 Then
                    If oItem.SubItems.Count > 2 Then
                        oItem.SubItems(1).Text = "All"
                    Else
                        oItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                    End If
                Else
                    If oItem.SubItems.Count > 2 Then
                        oItem.SubItems(1).Text = CStr(SubFolderLevel)
                    Else
                        oItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, CStr(SubFolderLevel)))
                    End If
                End If

            End If

        End If
    End Sub

    Private Sub ResetSearchState()
    End Sub

    ''' <summary>
    ''' When the expanded node's first child has the image key "torch", a search message is shown
    ''' and cleared again.
    ''' </summary>
    Private Sub OnDomainNodeSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        Dim tvwnode As System.Windows.Forms.TreeNode = e.Node
        If tvwnode.FirstNode IsNot Nothing AndAlso tvwnode.FirstNode.ImageKey = "torch" Then
            My.Forms.MainForm.MessageLabel.Text = "Searching servers in '" & tvwnode.Text & "' domain..."
            ' DoEvents lets the label repaint with the message before it is cleared on the next
            ' line.
            System.Windows.Forms.Application.DoEvents()
            My.Forms.MainForm.MessageLabel.Text = ""
        End If
    End Sub

    Private Sub OnKeyDownNavigation(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim KeyCode As Short = e.KeyCode
        Dim Shift As Short = e.KeyData \ 65536
        ' Key codes 35 to 40 are End, Home, Left, Up, Right and Down; any other key clears the
        ' flag.
        Select Case KeyCode
            Case 35 To 40
                ' Read by the tree click handlers, which drop the next click and clear the flag.
                _isNavigating = True
            Case Else
                _isNavigating = False
        End Select
    End Sub

    Private Sub OnKeyPressFilter(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = Asc(e.KeyChar)
        ' Enter (13) and Space (32) are suppressed and the navigation flag is cleared; other
        ' characters pass through unchanged.
        If KeyAscii = 13 Or KeyAscii = 32 Then
            KeyAscii = 0
            _isNavigating = False
        End If

        ' Writing back Chr(0) and setting Handled stops the control from processing the suppressed
        ' key.
        e.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            e.Handled = True
        End If

    End Sub

    Private Sub OnTreeNodeClickToggle(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs)
        Dim Node As System.Windows.Forms.TreeNode = e.Node
        On Error Resume Next

        ' The first click after a navigation key only consumes the flag and does not toggle the
        ' node.
        If _isNavigating Then
            _isNavigating = False
            Exit Sub
        End If

        ' Only nodes whose image key is "checked" or "unchecked" toggle; an "unchecked" node
        ' becomes "checked" and the reverse.
        If Node.ImageKey <> "unchecked" And Node.ImageKey <> "checked" Then
            Exit Sub
        End If
        Node.ImageKey = CStr(IIf(Node.ImageKey = "unchecked", "checked", "unchecked"))
        ' Keeping the selected image equal to the image key stops the icon from changing when the
        ' node is selected.
        Node.SelectedImageKey = Node.ImageKey

        If Node.ImageKey = "unchecked" Then
            Exit Sub
        End If
        If Node.ImageKey = "checked" Then
        End If
    End Sub

    ''' <summary>
    ''' Same behaviour as OnDomainNodeSelected: the search message is shown only while DoEvents
    ''' repaints, then cleared.
    ''' </summary>
    Private Sub OnTreeAfterSelectStatus(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        Dim tvwnode As System.Windows.Forms.TreeNode = e.Node
        If tvwnode.FirstNode IsNot Nothing AndAlso tvwnode.FirstNode.ImageKey = "torch" Then
            My.Forms.MainForm.MessageLabel.Text = "Searching servers in '" & tvwnode.Text & "' domain..."
            System.Windows.Forms.Application.DoEvents()
            My.Forms.MainForm.MessageLabel.Text = ""
        End If
    End Sub

    Private Sub OnKeyDownClearSkip(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim KeyCode As Short = e.KeyCode
        Dim Shift As Short = e.KeyData \ 65536
        ' Every key clears the flag, so a tree wired to this handler never has its next click
        ' skipped.
        _isNavigating = False
    End Sub

    Private Sub OnKeyPressClearSkip(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = Asc(e.KeyChar)
        ' Enter and Space are suppressed the same way as in OnKeyPressFilter.
        If KeyAscii = 13 Or KeyAscii = 32 Then
            KeyAscii = 0
            _isNavigating = False
        End If
        e.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub OnTreeNodeClickCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs)
        Dim Node As System.Windows.Forms.TreeNode = e.Node
        On Error Resume Next

        ' A click that follows keyboard navigation only consumes the flag.
        If _isNavigating Then
            _isNavigating = False
            Exit Sub
        End If
        Err.Clear()
        Err.Clear()

        If Node.ImageKey = "greencomputer" Then
        End If
    End Sub

    'Enables the Add button when a folder path is entered
    Private Sub OnFolderPathChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFolderPath.TextChanged
        ' Trim keeps the Add button disabled for text made only of spaces.
        cmdAddFolder.Enabled = Len(Trim(txtFolderPath.Text)) <> 0
    End Sub

    Private Sub OnFolderPathKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFolderPath.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = 13 Then
            ' Enter runs the same add routine as the button, with cmdAddFolder passed as the
            ' sender.
            AddFolderFromTextBox(cmdAddFolder, New System.EventArgs())
        End If
        ' KeyAscii is never set to zero here, so Enter still reaches the text box after the add.
        e.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub OnPlaceholderEvent(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

#Region "LIST VIEW FUNCTIONS"

    Private Sub OnFolderColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwFolders.ColumnClick
        ' Tag records which order to use on the next click: the first click (Tag empty) and every
        ' odd click use an Ascending comparer, and every even click uses None; assigning
        ' ListViewItemSorter re-sorts the list.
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

    'Opens the folder options form when a folder is double-clicked
    Private Sub OnEditFolderClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles lvwFolders.DoubleClick
        ' Double-clicking an empty list does nothing; with rows but no selection,
        ' EditSelectedFolder shows a prompt.
        If lvwFolders.Items.Count > 0 Then
            EditSelectedFolder(cmdEditFolderSettings, New System.EventArgs())
        End If
    End Sub

    Private Sub EditSelectedFolder(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditFolderSettings.Click
        Dim sfi As SharedFolderOptions
        If lvwFolders.SelectedItems.Count > 0 Then
            sfi = New SharedFolderOptions
            sfi.SharedFolderName = lvwFolders.SelectedItems.Item(0).Text
            ' Column 1 holds "True" or "False" as written by AddFolderItem, so CBool parses it
            ' back.
            sfi.IncludeSubFolders = CBool(lvwFolders.SelectedItems.Item(0).SubItems(1).Text)
            ' "All" and "Not Applicable" both map to level 0; any other text is parsed as a
            ' number, so "3" gives level 3.
            If lvwFolders.SelectedItems.Item(0).SubItems(2).Text = "All" Or lvwFolders.SelectedItems.Item(0).SubItems(2).Text = "Not Applicable" Then
                sfi.SubFolderLevel = 0
            Else
                sfi.SubFolderLevel = CShort(lvwFolders.SelectedItems.Item(0).SubItems(2).Text)
            End If

            'Pass the collection and the source listview to the folder options
            sfi.SharedFoldersListCollection = _collectedFolders
            sfi.SourceSharedFoldersListview = lvwFolders
            FolderOptionsForm.gSharedFolderInfo = sfi
            ' Shown modally, so the write-back below reads the values the form left in sfi.
            FolderOptionsForm.ShowDialog()

            'Check the traverse folder options value
            lvwFolders.SelectedItems.Item(0).SubItems(1).Text = CStr(sfi.IncludeSubFolders)
            ' If traversal is off the column shows "All" whatever the level; otherwise it shows
            ' the level number.
            If sfi.TraverseFolders = False Then
                lvwFolders.SelectedItems.Item(0).SubItems(2).Text = "All"
            Else
                lvwFolders.SelectedItems.Item(0).SubItems(2).Text = CStr(sfi.SubFolderLevel)
            End If

            ' Takes back the collection the options form may have changed.
            _collectedFolders = sfi.SharedFoldersListCollection
            FolderOptionsForm = Nothing
            sfi = Nothing
        Else
            System.Windows.Forms.MessageBox.Show("Select a folder in the list", "NTFS Security Manager", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub OnFolderItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvwFolders.ItemChecked
        Dim Item As System.Windows.Forms.ListViewItem = e.Item
        ' Checking or unchecking any row recomputes the Next button with the same rule as
        ' UpdateButtonStates.
        cmdCancel.Enabled = (lvwFolders.Items.Count > 0) Or DomainTreeHelpers.IsAnySharedFolderSelectedInListview(lvwFolders)
    End Sub

    'This function sorts the list items when the column header is clicked
    Private Sub OnAccountColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs)
        Dim ColHdr As System.Windows.Forms.ColumnHeader
        ColHdr = lvwSelectedAccounts.Columns.Item(e.Column)

        ' The list's own Sorting property holds the state; when Sorting is None neither branch
        ' runs, so the click has no effect.
        If lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Ascending Then
            lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Descending
            lvwSelectedAccounts.ListViewItemSorter = New ListViewItemComparer(e.Column, System.Windows.Forms.SortOrder.Ascending)
        ElseIf lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Descending Then
            lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Ascending
            lvwSelectedAccounts.ListViewItemSorter = New ListViewItemComparer(e.Column, System.Windows.Forms.SortOrder.None)
        End If
    End Sub

#End Region

    'Adds a copy of the item to the listview
    Private Sub AddListItemToListView(ByRef TheListView As System.Windows.Forms.ListView, ByRef TheListViewItem As System.Windows.Forms.ListViewItem)
        Dim objItem As System.Windows.Forms.ListViewItem

        ' The copy keeps the source's key and text and gets an empty image key.
        objItem = TheListView.Items.Add(TheListViewItem.Name, TheListViewItem.Text, "")

        ' The new item has only its text sub-item, so the Insert branch copies the source's second
        ' column.
        If objItem.SubItems.Count > 1 Then
            objItem.SubItems(0).Text = TheListViewItem.SubItems(0).Text
        Else
            objItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, TheListViewItem.SubItems(1).Text))
        End If
    End Sub

    'Adds the values of the grid row to the listview
    Private Sub AddGridRowToListView(ByRef TheListView As System.Windows.Forms.ListView, ByRef TheListViewItem As System.Windows.Forms.DataGridViewRow)
        Dim objItem As System.Windows.Forms.ListViewItem

        ' Cell 0 is both the key and the text, and cell 1 fills the second column; a cell whose
        ' value is Nothing raises on ToString.
        objItem = TheListView.Items.Add(TheListViewItem.Cells(0).Value.ToString, TheListViewItem.Cells(0).Value.ToString, "")

        If objItem.SubItems.Count > 1 Then
            objItem.SubItems(0).Text = TheListViewItem.Cells(1).Value.ToString
        Else
            objItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, TheListViewItem.Cells(1).Value.ToString))
        End If
    End Sub

    Private Sub OnAccountSelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i As Long
        i = 0
        ResetSearchState()
        ' Next is enabled only while at least one account is listed.
        cmdCancel.Enabled = lvwSelectedAccounts.Items.Count > 0
    End Sub

    'Removes the items currently selected on the Selected accounts listview
    Private Sub OnRemoveSelectedAccount(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If lvwSelectedAccounts.Items.Count > 0 Then
            If lvwSelectedAccounts.SelectedItems.Count > 0 Then
                ' Only the first selected item is removed, even if several are selected.
                RemoveListViewItemAt(lvwSelectedAccounts, lvwSelectedAccounts.SelectedItems(0).Index)
                If lvwSelectedAccounts.Items.Count > 0 Then
                    ' After a removal the last remaining row is selected, so removing index 0 of
                    ' three rows selects the new index 1.
                    lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                End If
            End If
        End If

        ResetSearchState()
    End Sub

    Private Sub OnBackClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' cmdOK acts as the Back button; either branch lowers _currentStep2 by one.
        If _currentStep2 = _currentStep Then
            _currentStep2 = _currentStep2 - 1
        Else
            _currentStep2 = _currentStep2 - 1
        End If
        ' At step 1 there is nothing earlier to go back to, so Back is disabled.
        If _currentStep2 = 1 Then
            cmdOK.Enabled = False
        End If
        ' Going back always restores the Next caption and enables it before the frames are
        ' switched.
        cmdCancel.Text = "&Next"
        cmdCancel.Enabled = True
        ToggleFrames()

    End Sub

    Private Sub OnImportFolderListClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdImportFolderUNCPathFromFile.Click
        On Error GoTo errhandler

        ' Clearing the file name stops a previously chosen path from being preselected in the
        ' dialog.
        My.Forms.MainForm.dlgOpen.FileName = ""
        My.Forms.MainForm.dlgOpen.Filter = "Text Documents (*.txt)|*.txt"
        If My.Forms.MainForm.dlgOpen.ShowDialog() = Windows.Forms.DialogResult.OK Then
            _importFilePath = My.Forms.MainForm.dlgOpen.FileName
            If Not mGlob.ISEmpty(_importFilePath) Then

                ' A new controller is made for each import and given this form as its data
                ' collector; Prepare reads mobjProcessingDialog and _importFilePath.
                mobjProcessingDialog = New ReportScheduling.ProgressDialogController()
                mobjProcessingDialog.DialogCaption = "Importing..."
                mobjProcessingDialog.DataCollectorObject = Me
                mobjProcessingDialog.ProgressDialog = My.Forms.ProgressDialogForm
                mobjProcessingDialog.ShowDialog()
            End If
        Else
            ' Cancelling the dialog leaves the list unchanged.
            Exit Sub
        End If

        Exit Sub
errhandler:
        ' Errors are only logged; no message is shown to the user here.
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cmdImportFolderUNCPathFromFile_Click")
    End Sub

    Private Sub RemoveListViewItemAt(ByRef objListView As ListView, ByRef lngItemIndex As Integer)
        ' An index outside the list raises ArgumentOutOfRangeException.
        objListView.Items.RemoveAt(lngItemIndex)
    End Sub

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' Set after InitializeComponent returns, so it keeps its default while the designer code
        ' runs.
        _isInitialized2 = True
    End Sub

    'Checks or unchecks all folders in the list
    Private Sub OnSelectAllFoldersChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSelectAllFolders.CheckStateChanged
        ' Checking the box checks every row and unchecking it clears every row.
        DomainTreeHelpers.ModifyListItemCheckState(lvwFolders, chkSelectAllFolders.CheckState = Windows.Forms.CheckState.Checked)
        cmdCancel.Enabled = (lvwFolders.Items.Count > 0) Or DomainTreeHelpers.IsAnySharedFolderSelectedInListview(lvwFolders)
    End Sub

#Region "Enumeration"

    Public Sub Prepare()
        Dim blnResult As Boolean

        ' Without a controller no import runs, blnResult stays False and the failure message is
        ' shown.
        If Not mobjProcessingDialog Is Nothing Then
            ' The import cannot be cancelled once it starts.
            mobjProcessingDialog.ShowCancelButton(False)
            mobjProcessingDialog.SetReportDescription("Processing """ & _importFilePath & """. Please wait...")
            blnResult = ImportUNCFolderPathListFromFile(_importFilePath)
            mobjProcessingDialog.CloseDialog()
        End If

        ' Refreshes the buttons from the new row count before the result message appears.
        UpdateButtonStates()

        If blnResult = True Then
            MsgBox("Imported successfully.", vbInformation + vbOKOnly, "NTFS Security Manager")
        Else
            MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", vbExclamation, "NTFS Security Manager")
        End If
    End Sub

    ''' <summary>
    ''' Returns True once at least one valid, existing path has been added or re-checked; it also
    ''' returns False after any error or when no line qualifies.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
        On Error GoTo errhandler

        ImportUNCFolderPathListFromFile = False

        Dim intFileNumber As Short
        Dim strData As String = ""

        If Not mGlob.ISEmpty(strFilePathName) Then

            Cursor.Current = Cursors.WaitCursor

            intFileNumber = FreeFile()
            ' The file is read in sequential input mode and closed at Ending on both the normal
            ' and the error path.
            FileOpen(intFileNumber, strFilePathName, OpenMode.Input)
            While EOF(intFileNumber) = False
                'Read the next line of the text file
                Input(intFileNumber, strData)

                strData = Trim(strData)

                'Remove Slashes at the end of the line
                If Strings.Right(strData, 1) = "\" Then strData = Mid(strData, 1, Len(strData) - 1)

                ' Lines that are not valid UNC paths are skipped without affecting the return
                ' value.
                If DomainTreeHelpers.IsValidUNCPath(Trim(strData)) Then
                    If Not mobjProcessingDialog Is Nothing Then
                        mobjProcessingDialog.SetReportItemDescription(strData)
                    End If

                    'Find out domain name of the computer
                    Dim strComputerName As String = String.Empty
                    Dim strNetBIOSDoaminName As String = String.Empty
                    Dim strDomainName As String = String.Empty
                    Dim objADCon As Object = Nothing

                    'get the computer name from the UNC path
                    mGlob.GetComputerNameFromUncPath(strData, strComputerName)

                    ' The computer name taken from the path is looked up, and strNetBIOSDoaminName
                    ' and strDomainName are passed to be filled in.
                    Call mGlob.GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32(), strNetBIOSDoaminName, strDomainName, objADCon)

                    If Not mGlob.ISEmpty(strNetBIOSDoaminName) And Not mGlob.ISEmpty(strDomainName) Then
                        Dim strDomainData As String = String.Empty

                        ' The image key is "D", the NetBIOS name, a backslash and the domain name,
                        ' for example "DSALES\sales.local".
                        strDomainData = "D" & strNetBIOSDoaminName & "\" & strDomainName

                        ' Paths that exist neither as a directory nor as a file are skipped.
                        If System.IO.Directory.Exists(strData) Or System.IO.File.Exists(strData) Then
                            Call AddFolderItem(lvwFolders, strData, _collectedFolders, strDomainData)
                        Else
                            GoTo Iterate
                        End If
                    Else
                        If System.IO.Directory.Exists(strData) Or System.IO.File.Exists(strData) Then
                            ' When the domain lookup gives no names, the folder is still added,
                            ' with an empty image key.
                            Call AddFolderItem(lvwFolders, strData, _collectedFolders, "")
                        Else
                            GoTo Iterate
                        End If
                    End If

                    ' The row is found with the same lower-cased key AddFolderItem uses, so a path
                    ' that was already listed is also checked.
                    lvwFolders.Items.Item(LCase(Trim(strData))).Checked = True

                    ImportUNCFolderPathListFromFile = True
                End If
Iterate:
            End While
        End If
Ending:
        ' The file number is non-zero once FreeFile has run, which is how the cleanup knows a file
        ' may be open.
        If intFileNumber Then FileClose(intFileNumber)

        Cursor.Current = Cursors.Default

        Exit Function

errhandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "ImportUNCFolderPathListFromFile")
        ImportUNCFolderPathListFromFile = False
        ' Resuming at Ending closes the file and restores the cursor after the error has been
        ' logged.
        Resume Ending
    End Function

#End Region

    'Loads the host names saved for the task into the list
    Private Sub LoadHostNamesFromDatabase(ByVal strTaskName As String, ByRef lstHostNames As List(Of String))
        Dim blnConnected As Boolean
        Dim objConn As Object = Nothing
        Dim objRS As Object = Nothing
        blnConnected = False
        Dim blnRecordsExist As Boolean = False
        Dim strTableName As String = String.Empty

        ' The database name is looked up by the fixed name "Power Search"; only the SQL path also
        ' needs a table-name prefix.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConn = CreateObject("ADODB.Connection")
            blnConnected = mGlob.OpenConnection(objConn, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnConnected = mGlob.OpenDBConnectionEx(objConn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            strTableName = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
        End If

        If blnConnected Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objRS = CreateObject("ADODB.Recordset")
                ' The task name goes through mGlob.Quotes before it is placed in the query.
                blnRecordsExist = mGlob.OpenRecordSet(objRS, "Select * from tblHostsListForObjectEnum where [TaskName] = " & mGlob.Quotes(strTaskName), objConn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnRecordsExist = mGlob.OpenRecordsetEx(objConn, objRS, "Select * from [" & strTableName & "tblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(strTaskName))
            End If

            If blnRecordsExist Then
                Do While Not objRS.eof
                    Dim strHostName As String = String.Empty
                    strHostName = objRS("Host Name").value
                    ' Empty host names are skipped, and Contains keeps duplicates out of the list;
                    ' the comparison is case-sensitive, so "HOST1" and "host1" are both kept.
                    If Not mGlob.ISEmpty(strHostName) Then
                        If Not lstHostNames.Contains(strHostName) Then lstHostNames.Add(strHostName)
                    End If
                    objRS.MoveNext()
                Loop

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(objRS, True)
                Else
                    mGlob.CloseRecordsetEx(objRS)
                End If
            End If

            ' The connection is closed with the helper that matches the back end, whether or not
            ' any rows were found.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(objConn)
            Else
                mGlob.CloseDBConnectionEx(objConn)
            End If
        End If
    End Sub

End Class
End Namespace
