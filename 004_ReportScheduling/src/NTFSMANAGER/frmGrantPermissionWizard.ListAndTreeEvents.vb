' Handles the list and tree events of the grant-permission wizard form and imports UNC folder
' paths from a text file. The tree key handlers set or clear the shared _suppressCheckToggle flag,
' and the node mouse-click handlers read it, so moving through the tree with the keyboard does not
' flip a node's checked image. An import starts in OnImportFromFileClick, which stores
' _importFilePath and shows a progress dialog controller that is given this form as its data
' collector. Prepare uses that dialog and path to run ImportUNCFolderPathListFromFile, which
' resolves each path's domain and passes existing paths to AddSharedFolderItem, filling both
' lvwFolders and _sharedFolders. Two database helpers read host names for a task and check report
' status rows, against either an MDB or a SQL back end.
Imports System.IO

Imports System.ComponentModel

Imports System.Math

Imports Pelvera.Common.Utils.BackgroundTaskManager
Imports Pelvera.Common.Utils.Authorization
Imports Pelvera.NTFSManager.Common
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports Pelvera.Windows.Application.UI
Imports FennodexLic
Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmGrantPermissionWizard
    Inherits Form

    Private _isInitialized As Boolean = False

    Private WithEvents objStatusUpdater As ProcessStatusUpdater = New ProcessStatusUpdater(False)

    Private CurrentSearch As New SearchInfo
    Private _lastSelectedName As String = String.Empty
    Private _cancelRequested As Boolean = False
    ''' <summary>
    ''' Set once the evaluation five-folder message has been shown, so a long import shows it only
    ''' once. ImportUNCFolderPathListFromFile clears it at the start of each import, and Prepare
    ''' skips the success message while it is set.
    ''' </summary>
    Private IsAddingFolder As Boolean = False
    Private _isDirty As Boolean = False
    Private _foldersLoaded As Boolean = False
    Private SelectedServers As List(Of String) = New List(Of String)
    Private SelectedShares As List(Of String) = New List(Of String)
    Private SelectedAccounts As List(Of String) = New List(Of String)
    Private SelectedFolders As List(Of String) = New List(Of String)
    Private FolderIndex2 As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
    Private _isSearchCancelled As Boolean = False
    Private _isLoading As Boolean = False
    Private _isDirtyFlag As Boolean = False
    Private _currentDomain As String = String.Empty
    Private ServerProfiles As New Dictionary(Of String, String)
    Private ShareProfiles As New Dictionary(Of String, String)
    Private AccountIndex As New Dictionary(Of Integer, String)
    Private ItemCount As Integer = 0

    ''' <summary>
    ''' Adds one folder path to the list view and to colFolders under the same lower-cased key, with
    ''' columns for include-subfolders and subfolder level taken from a fresh SharedFolderOptions. A
    ''' path that is already listed is left alone.
    ''' </summary>
    Private Sub AddSharedFolderItem(ByRef objListView As ListView, ByRef strFolderPath As String, ByRef colFolders As Microsoft.VisualBasic.Collection, ByVal strImageKey As String)
        ' Any failure, such as a duplicate key in colFolders.Add, is passed over and execution
        ' goes on with the next statement, so the caller never sees an error from here.
        On Error Resume Next
        If gVssEvalType = VSSEvalType.VssEvalTypeEval Then
            _isEvaluationVersion = True
        Else
            _isEvaluationVersion = False
        End If

        If Not (objListView Is Nothing) Then
            Err.Clear()
            ' The key lookup returns Nothing when no item has that key. Because keys are
            ' lower-cased, "\\SRV\Share" and "\\srv\share" count as one folder.
            Dim objItem As ListViewItem = objListView.Items(LCase(strFolderPath))
            If objItem Is Nothing Then
                If _isEvaluationVersion = False Then
                    ' The key is lower-cased but the shown text keeps the caller's casing.
                    objItem = objListView.Items.Add(LCase(strFolderPath), strFolderPath, strImageKey)

                    Err.Clear()
                    Dim objFolder As New SharedFolderOptions
                    objFolder.SharedFolderName = strFolderPath
                    ' The option values are read before the object is stored, and only those
                    ' copies are shown in the columns.
                    Dim blnIncludeSubfolders As Boolean = objFolder.IncludeSubFolders
                    Dim intSubFolderLevel As Short = objFolder.SubFolderLevel
                    colFolders.Add(objFolder, LCase(strFolderPath))
                    objFolder = Nothing

                    ' A newly added item has only its own text as sub-item 0, so on that path the
                    ' new value is inserted at index 1.
                    If objItem.SubItems.Count > 1 Then
                        objItem.SubItems(0).Text = blnIncludeSubfolders
                    Else
                        objItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnIncludeSubfolders))
                    End If

                    ' A subfolder level of 0 is shown as "All". Any other level is shown as its
                    ' number.
                    If intSubFolderLevel = 0 Then
                        If objItem.SubItems.Count > 2 Then
                            objItem.SubItems(1).Text = "All"
                        Else
                            objItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If objItem.SubItems.Count > 2 Then
                            objItem.SubItems(1).Text = intSubFolderLevel
                        Else
                            objItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, intSubFolderLevel))
                        End If
                    End If
                Else
                    ' With the evaluation flag set, a path is added only while fewer than five
                    ' items are listed. With five items, Count is 5, the test fails, and the sixth
                    ' path is refused.
                    If objListView.Items.Count < 5 Then
                        objItem = objListView.Items.Add(LCase(strFolderPath), strFolderPath, strImageKey)

                        Err.Clear()
                        Dim objFolder As New SharedFolderOptions
                        objFolder.SharedFolderName = strFolderPath
                        Dim blnIncludeSubfolders As Boolean = objFolder.IncludeSubFolders
                        Dim intSubFolderLevel As Short = objFolder.SubFolderLevel
                        colFolders.Add(objFolder, LCase(strFolderPath))
                        objFolder = Nothing

                        If objItem.SubItems.Count > 1 Then
                            objItem.SubItems(0).Text = blnIncludeSubfolders
                        Else
                            objItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnIncludeSubfolders))
                        End If

                        If intSubFolderLevel = 0 Then
                            If objItem.SubItems.Count > 2 Then
                                objItem.SubItems(1).Text = "All"
                            Else
                                objItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                            End If
                        Else
                            If objItem.SubItems.Count > 2 Then
                                objItem.SubItems(1).Text = intSubFolderLevel
                            Else
                                objItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, intSubFolderLevel))
                            End If
                        End If
                    Else
                        ' The message appears only for the first refused path until IsAddingFolder
                        ' is cleared again.
                        If IsAddingFolder = False Then
                            IsAddingFolder = True
                            MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.Information, "NTFS Security Manager")
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub ResetSelection()
    End Sub

    ''' <summary>
    ''' A first child with the "torch" image marks a domain whose servers are not listed yet.
    ''' DoEvents lets the label paint its message before it is cleared again.
    ''' </summary>
    Private Sub OnDomainNodeSelected(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs)
        Dim objNode As TreeNode = eventArgs.Node
        If objNode.FirstNode IsNot Nothing AndAlso objNode.FirstNode.ImageKey = "torch" Then
            MainForm.MessageLabel.Text = "Searching servers in '" & objNode.Text & "' domain..."
            Application.DoEvents()
            MainForm.MessageLabel.Text = ""
        End If
    End Sub

    Private Sub OnTreeKeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs)
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        ' Key codes 35 to 40 are End, Home and the four arrow keys. They mark the next node click
        ' as navigation, so it does not toggle a check.
        Select Case KeyCode
            Case 35 To 40
                _suppressCheckToggle = True
            Case Else
                _suppressCheckToggle = False
        End Select
    End Sub

    Private Sub HandleTreeKeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        ' Enter (13) and Space (32) are turned into Chr(0) and marked handled, so the tree never
        ' receives them. The suppression flag is cleared as well.
        If KeyAscii = 13 Or KeyAscii = 32 Then
            KeyAscii = 0
            _suppressCheckToggle = False
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub OnTreeNodeMouseClick(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs)
        Dim objNode As TreeNode = eventArgs.Node
        On Error Resume Next
        ' A pending suppression is used up by exactly one click, which then does nothing.
        If _suppressCheckToggle Then
            _suppressCheckToggle = False
            Exit Sub
        End If
        ' Only nodes showing the "checked" or "unchecked" image take part in toggling. Every other
        ' node ignores the click.
        If Not (objNode.ImageKey = "unchecked") And Not (objNode.ImageKey = "checked") Then
            Exit Sub
        End If
        ' Swaps the image between the two states. The selected image is set to match so the icon
        ' stays the same while the node is selected.
        objNode.ImageKey = IIf(objNode.ImageKey = "unchecked", "checked", "unchecked")
        objNode.SelectedImageKey = objNode.ImageKey
        If objNode.ImageKey = "unchecked" Then
            Exit Sub
        End If
        If objNode.ImageKey = "checked" Then
        End If
    End Sub

    Private Sub OnTreeNodeAfterSelect(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs)
        Dim objNode As TreeNode = eventArgs.Node
        If objNode.FirstNode IsNot Nothing AndAlso objNode.FirstNode.ImageKey = "torch" Then
            MainForm.MessageLabel.Text = "Searching servers in '" & objNode.Text & "' domain..."
            Application.DoEvents()
            MainForm.MessageLabel.Text = ""
        End If
    End Sub

    Private Sub OnTreeKeyUp(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs)
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        ' Releasing any key clears the flag, so suppression lasts only until the key is released
        ' or one click uses it up.
        _suppressCheckToggle = False
    End Sub

    Private Sub HandleSpaceKeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        ' Same Enter/Space swallowing as HandleTreeKeyPress, for a different control.
        If KeyAscii = 13 Or KeyAscii = 32 Then
            KeyAscii = 0
            _suppressCheckToggle = False
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub OnGreenComputerNodeClick(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs)
        Dim objNode As TreeNode = eventArgs.Node
        On Error Resume Next
        ' Uses up a pending key suppression the same way the check-toggle click handler does.
        If _suppressCheckToggle Then
            _suppressCheckToggle = False
            Exit Sub
        End If
        Err.Clear()
        Err.Clear()
        If objNode.ImageKey = "greencomputer" Then
        End If
    End Sub

    Private Sub OnFolderPathTextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtFolderPath.TextChanged
        ' Len of the trimmed text becomes True when it is non-zero, so text made only of spaces
        ' leaves the Add button disabled.
        If Len(Trim(txtFolderPath.Text)) Then
            cmdAddFolder.Enabled = True
        Else
            cmdAddFolder.Enabled = False
        End If
    End Sub

    Private Sub OnFolderPathKeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtFolderPath.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        ' Enter runs the Add Folder handler directly. KeyAscii is not set to 0 here, so the key
        ' press is still passed on.
        If KeyAscii = 13 Then
            Call OnAddFolderClicked(cmdAddFolder, New System.EventArgs())
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If

    End Sub

    Private Sub OnLoadPlaceholder(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs)
    End Sub

    Private Sub OnFolderColumnClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lvwFolders.ColumnClick

        ' The Tag holds the current sort state, and any other Tag, including the initial Nothing,
        ' takes the last branch. Clicks rotate the Tag between Descending and Ascending and
        ' install comparers with Ascending, then None, then Ascending again. Setting
        ' ListViewItemSorter sorts the list again at once.
        If lvwFolders.Tag = SortOrder.Ascending Then

            lvwFolders.Tag = SortOrder.Descending

            lvwFolders.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, SortOrder.Ascending)

        ElseIf lvwFolders.Tag = SortOrder.Descending Then

            lvwFolders.Tag = SortOrder.Ascending

            lvwFolders.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, SortOrder.None)

        Else

            lvwFolders.Tag = SortOrder.Descending

            lvwFolders.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, SortOrder.Ascending)

        End If

    End Sub

    Private Sub OnFolderItemChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ItemCheckedEventArgs) Handles lvwFolders.ItemChecked

        Dim objItem As ListViewItem = eventArgs.Item

        ' cmdCancel acts as the Next button. It is enabled while the list has any item or a shared
        ' folder is selected in it.
        cmdCancel.Enabled = (lvwFolders.Items.Count > 0) Or IsAnySharedFolderSelectedInListview(lvwFolders)

    End Sub

    Private Sub OnAccountColumnClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs)
        Dim objColumnHeader As ColumnHeader = lvwSelectedAccounts.Columns(eventArgs.Column)

        ' Uses the Sorting property as its state. While Sorting is None, neither branch runs and a
        ' column click changes nothing.
        If lvwSelectedAccounts.Sorting = SortOrder.Ascending Then

            lvwSelectedAccounts.Sorting = SortOrder.Descending

            lvwSelectedAccounts.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, SortOrder.Ascending)

        ElseIf lvwSelectedAccounts.Sorting = SortOrder.Descending Then

            lvwSelectedAccounts.Sorting = SortOrder.Ascending

            lvwSelectedAccounts.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, SortOrder.None)
        End If
    End Sub

    ''' <summary>
    ''' Copies the item's key, text and second column into objListView with no image.
    ''' </summary>
    Private Sub AddListViewItemCopy(ByRef objListView As ListView, ByRef objSourceItem As ListViewItem)
        Dim objItem As ListViewItem = objListView.Items.Add(objSourceItem.Name, objSourceItem.Text, "")
        If objItem.SubItems.Count > 1 Then
            objItem.SubItems(0).Text = objSourceItem.SubItems(0).Text
        Else
            objItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, objSourceItem.SubItems(1).Text))
        End If
    End Sub

    Private Sub AddGridRowToListView(ByRef objListView As ListView, ByRef objRow As DataGridViewRow)
        ' Cell 0 supplies both the key and the text, and cell 1 the second column. Both cells must
        ' hold a value, because ToString is called on each.
        Dim objItem As ListViewItem = objListView.Items.Add(objRow.Cells(0).Value.ToString(), objRow.Cells(0).Value.ToString(), "")
        If objItem.SubItems.Count > 1 Then
            objItem.SubItems(0).Text = objRow.Cells(1).Value.ToString()
        Else
            objItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, objRow.Cells(1).Value.ToString()))
        End If
    End Sub

    Private Sub OnSelectedAccountsChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim lngEnumAccountIdx As Long = 0
        Call ResetSelection()

        ' Next is enabled only while at least one account is listed.
        cmdCancel.Enabled = (lvwSelectedAccounts.Items.Count > 0)

    End Sub

    Private Sub OnRemoveSelectedAccount(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        If (lvwSelectedAccounts.Items.Count > 0) Then
            ' Removes only the first selected account, then selects the last item left so the
            ' selection never ends up empty while items remain.
            If Not lvwSelectedAccounts.SelectedItems.Count = 0 Then
                Call RemoveListViewItemAt(lvwSelectedAccounts, lvwSelectedAccounts.SelectedItems(0).Index)
                If lvwSelectedAccounts.Items.Count > 0 Then

                    lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True

                End If
            End If
        End If

        Call ResetSelection()

    End Sub

    ''' <summary>
    ''' cmdOK serves as the Back button. Both branches step back by one, and step 1 disables Back.
    ''' The other button is relabelled Next and enabled before ToggleFrames shows the frame for the
    ''' new step.
    ''' </summary>
    Private Sub OnBackButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        If CurrentStep = LastStep Then
            CurrentStep = CurrentStep - 1
        Else
            CurrentStep = CurrentStep - 1
        End If

        If CurrentStep = 1 Then
            Me.cmdOK.Enabled = False
        End If

        cmdCancel.Text = "&Next"
        cmdCancel.Enabled = True
        ToggleFrames()
    End Sub

    Private Sub OnImportFromFileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdImportFolderUNCPathFromFile.Click

        ' Any error here is written to the log with this handler's name and ends the handler.
        On Error GoTo ErrorResume

        MainForm.dlgOpen.FileName = ""
        MainForm.dlgOpen.Filter = "Text Documents (*.txt)|*.txt"
        If MainForm.dlgOpen.ShowDialog() = DialogResult.OK Then
            _importFilePath = MainForm.dlgOpen.FileName


            If ISEmpty(_importFilePath) Then
                Exit Sub
            Else

                ' A new controller is made for each import. It gets this form as its
                ' DataCollectorObject and the shared progress form, and ShowDialog blocks until
                ' the dialog closes.
                mobjProcessingDialog = New ReportScheduling.ProgressDialogController

                mobjProcessingDialog.DialogCaption = "Importing..."
                mobjProcessingDialog.DataCollectorObject = Me
                mobjProcessingDialog.ProgressDialog = My.Forms.ProgressDialogForm

                mobjProcessingDialog.ShowDialog()

            End If

        End If

        Exit Sub
ErrorResume:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "cmdImportFolderUNCPathFromFile_Click")

    End Sub

#Region "NewCode"

    Private Sub RemoveListViewItemAt(ByRef objListview As ListView, ByRef Index As Integer)

        objListview.Items.RemoveAt(Index)

    End Sub

#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Set only after InitializeComponent has built the controls.
        _isConstructed = True
    End Sub

    ''' <summary>
    ''' Runs the import against the open processing dialog. If mobjProcessingDialog is Nothing,
    ''' blnImported stays False and the failure message is shown. UpdateButtonStates runs in either
    ''' case.
    ''' </summary>
    Public Sub Prepare()
        Dim blnImported As Boolean
        If Not (mobjProcessingDialog Is Nothing) Then
            mobjProcessingDialog.ShowCancelButton(False)
            mobjProcessingDialog.SetReportDescription("Processing """ & _importFilePath & """. Please wait...")
            blnImported = ImportUNCFolderPathListFromFile(_importFilePath)
            mobjProcessingDialog.CloseDialog()
        End If
        UpdateButtonStates()
        If blnImported Then
            ' The success message is left out when the evaluation limit refused a path, since the
            ' user has already seen that message.
            If Not IsAddingFolder Then
                MsgBox("Imported successfully.", MsgBoxStyle.Information, "NTFS Security Manager")
            End If
        Else
            MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
        End If
    End Sub

    ''' <summary>
    ''' Reads the file field by field and imports every entry that is a valid UNC path and exists as
    ''' a directory or file. Returns True when at least one entry reached AddSharedFolderItem. A
    ''' failed domain lookup stops the loop but keeps an earlier True, while any run-time error
    ''' returns False.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
        Dim intFileNum As Short
        On Error GoTo ErrorHandler
        Dim strLine As String = ""
        If Not ISEmpty(strFilePathName) Then
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' FreeFile supplies an unused file number. ExitFunction closes it only when it is
            ' non-zero, that is, once one has been taken.
            intFileNum = FreeFile()
            FileOpen(intFileNum, strFilePathName, OpenMode.Input)
            IsAddingFolder = False
            Do While Not EOF(intFileNum)
                ' Input reads one comma-delimited field, not a whole line, so a line containing a
                ' comma yields two entries.
                Input(intFileNum, strLine)
                strLine = Trim(strLine)
                ' One trailing backslash is removed, so "\\srv\share\" becomes "\\srv\share".
                If Strings.Right(strLine, 1) = "\" Then
                    strLine = Mid(strLine, 1, Len(strLine) - 1)
                End If
                Dim strComputerName As String
                Dim strErrorMessage As String
                Dim strDnsName As String
                Dim strDomainName As String
                Dim objError As Object
                Dim strImageKey As String
                If IsValidUNCPath(Trim(strLine)) Then
                    If mobjProcessingDialog IsNot Nothing Then
                        mobjProcessingDialog.SetReportItemDescription(strLine)
                    End If
                    strComputerName = String.Empty
                    strDomainName = String.Empty
                    strDnsName = String.Empty
                    objError = Nothing
                    strErrorMessage = String.Empty
                    If Not GB_FullVersion Then
                        If GetComputerNameFromUncPath(strLine, strComputerName) Then
                            If GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32(), strDomainName, strDnsName, objError) Then
                                If ISEmpty(strDomainName) Then
                                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                    Exit Do
                                End If
                            Else
                                strErrorMessage = "An unknown error occurred."
                                If Not IsNothing(objError) Then
                                    ' The second element of the returned error object supplies the
                                    ' message text.
                                    strErrorMessage = objError(1)
                                    objError = Nothing
                                End If
                                MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbCrLf & strErrorMessage, MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                Exit Do
                            End If
                        End If
                    End If
                    ' When the computer name cannot be taken from the path, no domain lookup is
                    ' done. Both names then stay empty, and the path is added without an image
                    ' key.
                    If GetComputerNameFromUncPath(strLine, strComputerName) Then
                        If GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32(), strDomainName, strDnsName, objError) Then
                            If ISEmpty(strDomainName) Then
                                MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                Exit Do
                            End If
                        Else
                            strErrorMessage = "An unknown error occurred."
                            If Not IsNothing(objError) Then
                                strErrorMessage = objError(1)
                                objError = Nothing
                            End If
                            MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbCrLf & strErrorMessage, MsgBoxStyle.Exclamation, "NTFS Security Manager")
                            Exit Do
                        End If
                    End If
                    ' The image key joins both names. For example, domain "CORP" and DNS name
                    ' "srv01.corp.local" give "DCORP\srv01.corp.local".
                    If Not ISEmpty(strDomainName) And Not ISEmpty(strDnsName) Then
                        strImageKey = String.Empty
                        strImageKey = "D" & strDomainName & "\" & strDnsName
                        ' Entries that are neither an existing directory nor an existing file are
                        ' skipped and do not count toward the True result.
                        If Not Directory.Exists(strLine) And Not File.Exists(strLine) Then
                            Continue Do
                        End If
                        AddSharedFolderItem(lvwFolders, strLine, _sharedFolders, strImageKey)
                    Else
                        If Not Directory.Exists(strLine) And Not File.Exists(strLine) Then
                            Continue Do
                        End If
                        AddSharedFolderItem(lvwFolders, strLine, _sharedFolders, "")
                    End If
                    ImportUNCFolderPathListFromFile = True
                End If
            Loop
        End If
' Shared cleanup for normal exit and for errors, reached through Resume ExitFunction: it closes
' the file and restores the cursor.
ExitFunction:
        If intFileNum <> 0 Then
            FileClose(intFileNum)
        End If
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Exit Function
ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "ImportUNCFolderPathListFromFile")
        ' An error returns False even if earlier entries were already added to the list.
        ImportUNCFolderPathListFromFile = False
        Resume ExitFunction
    End Function

    ''' <summary>
    ''' Appends to colHostNames the distinct, non-empty host names stored for strTaskName. Names
    ''' already in the list are kept, and duplicates are skipped. The MDB back end uses late-bound
    ''' ADODB objects, and SQL uses the Ex helpers with a table prefix.
    ''' </summary>
    Private Sub LoadHostNamesForTask(ByVal strTaskName As String, ByRef colHostNames As List(Of String))
        Dim blnConnected As Boolean
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        blnConnected = False
        Dim blnRecordsetOpened As Boolean = False
        Dim strTablePrefix As String = String.Empty
        Dim strHostName As String
        ' If the back end is neither MDB nor SQL, no connection is made and the list is left
        ' unchanged.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConnection = CreateObject("ADODB.Connection")
            blnConnected = OpenConnection(objConnection, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnConnected = OpenDBConnectionEx(objConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            strTablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
        End If
        If blnConnected Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objRecordset = CreateObject("ADODB.Recordset")
                blnRecordsetOpened = OpenRecordSet(objRecordset, "Select * from tblHostsListForObjectEnum where [TaskName] = " & Quotes(strTaskName), objConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnRecordsetOpened = OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & strTablePrefix & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName))
            End If
            ' The recordset is closed only when it opened, but the connection is closed whenever
            ' it opened, using the close helper that matches the back end.
            If blnRecordsetOpened Then
                Do While Not objRecordset.eof
                    strHostName = String.Empty
                    strHostName = objRecordset("Host Name").value
                    If Not ISEmpty(strHostName) Then
                        If Not colHostNames.Contains(strHostName) Then
                            colHostNames.Add(strHostName)
                        End If
                    End If
                    objRecordset.MoveNext()
                Loop
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(objRecordset, True)
                Else
                    CloseRecordsetEx(objRecordset)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True as soon as any source has no tblStatus row for this report name, and False for
    ''' an empty source list or when every source has a row. The report name is the text after the
    ''' first "-" in strReportKey, so "12-Weekly" gives "Weekly". A key with no "-" is used whole,
    ''' because InStr returns 0.
    ''' </summary>
    Private Function CheckReportExists(ByRef colSources As List(Of String), ByRef strReportKey As String, ByRef strConnection As String, ByVal strTablePrefix As String) As Boolean
        Dim blnResult As Boolean
        Dim strServer As String
        Dim strQuery As String = String.Empty
        blnResult = False
        Dim strReportName As String = Mid(strReportKey, InStr(strReportKey, "-") + 1)
        If colSources.Count > 0 Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' MDB tables take no prefix, so any prefix passed in is dropped for that back end.
                strTablePrefix = String.Empty
            End If
            For Each strSource As String In colSources
                If InStr(strSource, "\") <> 0 Then
                    strServer = Mid(strSource, InStr(strSource, "\") + 1)
                Else
                    strServer = strSource
                End If
                ' Example: sources "DCORP\srv01" and "srv01" both give server "srv01", queried as
                ' Src "\\srv01". Text after the first backslash is used, otherwise the whole name.
                strQuery = "Select * from [" & strTablePrefix & "tblStatus]where [Src] = " & Quotes("\\" & strServer) & "  And [ReportName] = " & Quotes(strReportName)
                ' HasData runs the query on strConnection. The first source without data decides
                ' the result, and the remaining sources are not queried.
                If Not HasData(strQuery, strConnection) Then
                    blnResult = True
                    Exit For
                End If
            Next
        End If
        Return blnResult
    End Function

End Class
End Namespace
