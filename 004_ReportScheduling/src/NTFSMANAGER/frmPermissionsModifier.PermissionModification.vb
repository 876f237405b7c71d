' Manages permission editing on the form. In the permission grids (GrantsGrid for basic, ThirdGrid
' for advanced), column 1 or 2 shows an icon, while the cell two columns to the right holds the
' real state as the text "Check", "Uncheck" or "Disable". The Get*Rights functions read those
' states, gather the checked labels into the shared AllowPermissionList, and fold them into one
' FileSystemRights value through ApplySelectedPermissonstoAccessList, which reads that same list
' to skip rights a broader checked label already covers. The account grids (SecondaryGrid,
' ResultsGrid) respond to clicks and arrow keys: each resolves an index into
' mGlob.shareEnum.Shares, stores the name, index and SID in form fields, then clears and reloads
' the matching permission grid. A folder chosen in the browser goes through AddCustomFolderToList,
' which checks and resolves the path before adding it to FolderTree.
Imports System.Security.AccessControl
Imports NTFSManagerCommon

Namespace NTFSMANAGER
Partial Public Class frmPermissionsModifier
    Inherits System.Windows.Forms.Form

#Region "PermissionModification"
    ''' <summary>
    ''' Space-key toggle for ThirdGrid. Only the icon columns 1 and 2 react, and a state of
    ''' "Disable" is never changed. "Uncheck" becomes "Check" with image 0, and "Check" becomes
    ''' "Uncheck" with image 2. Row 5 can be cleared but never set: for example, row 5 in column 1
    ''' with state "Uncheck" stays unchanged.
    ''' </summary>
    Private Sub ToggleAdvancedPermissionOnSpace(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ThirdGrid.KeyDown
        If e.KeyCode = Keys.Space Then
            If ThirdGrid.CurrentCell.ColumnIndex = 1 Or ThirdGrid.CurrentCell.ColumnIndex = 2 Then
                Dim i As Integer = ThirdGrid.CurrentCell.RowIndex
                Dim j As Integer = ThirdGrid.CurrentCell.ColumnIndex
                ' Icon column j maps to state column j+2, so column 1 pairs with the allow state
                ' in column 3 and column 2 pairs with the deny state in column 4; these are the
                ' columns the Get*Rights functions test.
                Dim l As DataGridViewCell = ThirdGrid.Rows(i).Cells(j + 2)
                If Not l.Value = "Disable" Then
                    If l.Value = "Uncheck" Then
                        ' Row 5 is the row whose allow and deny states IsBasicAllowDisabled and
                        ' IsBasicDenyDisabled inspect; it can go from checked to unchecked but not
                        ' the other way.
                        If Not (i = 5 And (j = 1 Or j = 2)) Then
                            ThirdGrid.Item(j, i).Value = IconImageList.Images(0)
                            l.Value = "Check"
                        End If
                    ElseIf l.Value = "Check" Then
                        ThirdGrid.Item(j, i).Value = IconImageList.Images(2)
                        l.Value = "Uncheck"
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same toggle rules as ToggleAdvancedPermissionOnSpace, applied to GrantsGrid, whose column 3
    ''' and 4 states feed GetBasicAllowedRights and GetBasicDeniedRights.
    ''' </summary>
    Private Sub ToggleBasicPermissionOnSpace(ByVal sender As Object, ByVal e As KeyEventArgs) Handles GrantsGrid.KeyDown
        If e.KeyCode = Keys.Space Then
            If GrantsGrid.CurrentCell.ColumnIndex = 1 Or GrantsGrid.CurrentCell.ColumnIndex = 2 Then
                Dim i As Integer = GrantsGrid.CurrentCell.RowIndex
                Dim j As Integer = GrantsGrid.CurrentCell.ColumnIndex
                Dim l As DataGridViewCell = GrantsGrid.Rows(i).Cells(j + 2)
                If Not l.Value = "Disable" Then
                    If l.Value = "Uncheck" Then
                        If Not (i = 5 And (j = 1 Or j = 2)) Then
                            GrantsGrid.Item(j, i).Value = IconImageList.Images(0)
                            l.Value = "Check"
                        End If
                    ElseIf l.Value = "Check" Then
                        GrantsGrid.Item(j, i).Value = IconImageList.Images(2)
                        l.Value = "Uncheck"
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Mouse version of ToggleBasicPermissionOnSpace. It reacts to any column except the label
    ''' column 0 and treats the clicked column plus two as the state cell. Row 5 follows the same
    ''' one-way rule, and any exception is written to the log instead of being raised.
    ''' </summary>
    Private Sub BasicPermissionCellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles GrantsGrid.CellContentClick
        Try
            If Not e.ColumnIndex = 0 Then
                Dim i As DataGridViewCell = GrantsGrid.Rows(e.RowIndex).Cells(e.ColumnIndex + 2)
                If Not i.Value = "Disable" Then
                    If i.Value = "Uncheck" Then
                        If Not (e.RowIndex = 5 And (e.ColumnIndex = 1 Or e.ColumnIndex = 2)) Then
                            GrantsGrid.Item(e.ColumnIndex, e.RowIndex).Value = IconImageList.Images(0)
                            i.Value = "Check"
                        End If
                    ElseIf i.Value = "Check" Then
                        GrantsGrid.Item(e.ColumnIndex, e.RowIndex).Value = IconImageList.Images(2)
                        i.Value = "Uncheck"
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdBasicpermission_cellcontentClikc")
        End Try
    End Sub
    Private Sub HandleFullControlChoice(ByVal choice As String)
        Select Case choice
            Case "FullControl"
        End Select
    End Sub
    ''' <summary>
    ''' Works in two passes. The first rebuilds AllowPermissionList from each GrantsGrid row whose
    ''' allow state in column 3 equals "Check" (ignoring case), skipping the "Special permissions"
    ''' row. The second adds up the rights for each label. The list must be complete before the
    ''' second pass, because the mapping function checks it for broader labels. Example: with
    ''' "Modify" and "Read" checked, the list is {Modify, Read}; Modify adds
    ''' FileSystemRights.Modify, and Read adds 0 because Modify is listed, so the result is Modify.
    ''' With no checked rows the result is 0.
    ''' </summary>
    Private Function GetBasicAllowedRights() As FileSystemRights
        Dim i As FileSystemRights = CType(0, FileSystemRights)
        AllowPermissionList.Clear()
        For j As Short = 0 To CType(GrantsGrid.Rows.Count - 1, Int16)
            If String.Equals(GrantsGrid.Item(3, j).Value, "Check", System.StringComparison.InvariantCultureIgnoreCase) Then
                If Not String.Equals(GrantsGrid.Item(0, j).Value, "Special permissions", System.StringComparison.InvariantCultureIgnoreCase) Then
                    AllowPermissionList.Add(CType(GrantsGrid(0, j).Value, String))
                End If
            End If
        Next
        For Each element As String In AllowPermissionList
            i += ApplySelectedPermissonstoAccessList(element)
        Next
        Return i
    End Function
    ''' <summary>
    ''' Deny version of GetBasicAllowedRights, reading state column 4. It clears and refills the
    ''' same AllowPermissionList, so the labels from any earlier allow call are lost.
    ''' </summary>
    Private Function GetBasicDeniedRights() As FileSystemRights
        Dim i As FileSystemRights = CType(0, FileSystemRights)
        AllowPermissionList.Clear()
        For j As Short = 0 To CType(GrantsGrid.Rows.Count - 1, Int16)
            If String.Equals(GrantsGrid.Item(4, j).Value, "Check", System.StringComparison.InvariantCultureIgnoreCase) Then
                If Not String.Equals(GrantsGrid.Item(0, j).Value, "Special permissions", System.StringComparison.InvariantCultureIgnoreCase) Then
                    AllowPermissionList.Add(CType(GrantsGrid(0, j).Value, String))
                End If
            End If
        Next
        For Each element As String In AllowPermissionList
            i += ApplySelectedPermissonstoAccessList(element)
        Next
        Return i
    End Function
    ''' <summary>
    ''' True when the allow state cell of row 5 (column 3) holds "Disable", compared without regard
    ''' to case.
    ''' </summary>
    Private Function IsBasicAllowDisabled() As Boolean
        Dim i As Boolean = String.Equals(GrantsGrid.Item(3, 5).Value, "Disable", System.StringComparison.InvariantCultureIgnoreCase)
        If i = True Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' True when the deny state cell of row 5 (column 4) holds "Disable", compared without regard
    ''' to case.
    ''' </summary>
    Private Function IsBasicDenyDisabled() As Boolean
        Dim i As Boolean = String.Equals(GrantsGrid.Item(4, 5).Value, "Disable", System.StringComparison.InvariantCultureIgnoreCase)
        If i Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' ThirdGrid version of GetBasicAllowedRights. It uses the same two passes over allow column 3
    ''' and the same shared list.
    ''' </summary>
    Private Function GetAdvancedAllowedRights() As FileSystemRights
        Dim i As FileSystemRights = CType(0, FileSystemRights)
        AllowPermissionList.Clear()
        For j As Short = 0 To CType(ThirdGrid.Rows.Count - 1, Int16)
            If String.Equals(ThirdGrid.Item(3, j).Value, "Check", System.StringComparison.InvariantCultureIgnoreCase) Then
                If Not String.Equals(ThirdGrid.Item(0, j).Value, "Special permissions", System.StringComparison.InvariantCultureIgnoreCase) Then
                    AllowPermissionList.Add(CType(ThirdGrid(0, j).Value, String))
                End If
            End If
        Next
        For Each element As String In AllowPermissionList
            i += ApplySelectedPermissonstoAccessList(element)
        Next
        Return i
    End Function
    ''' <summary>
    ''' ThirdGrid deny version, reading column 4. It overwrites AllowPermissionList just as
    ''' GetBasicDeniedRights does.
    ''' </summary>
    Private Function GetAdvancedDeniedRights() As FileSystemRights
        Dim i As FileSystemRights = CType(0, FileSystemRights)
        AllowPermissionList.Clear()
        For j As Short = 0 To CType(ThirdGrid.Rows.Count - 1, Int16)
            If String.Equals(ThirdGrid.Item(4, j).Value, "Check", System.StringComparison.InvariantCultureIgnoreCase) Then
                If Not String.Equals(ThirdGrid.Item(0, j).Value, "Special permissions", System.StringComparison.InvariantCultureIgnoreCase) Then
                    AllowPermissionList.Add(CType(ThirdGrid(0, j).Value, String))
                End If
            End If
        Next
        For Each element As String In AllowPermissionList
            i += ApplySelectedPermissonstoAccessList(element)
        Next
        Return i
    End Function
    ''' <summary>
    ''' Maps one trimmed row label to a single FileSystemRights value and returns 0 for a label that
    ''' matches no case. Apart from Full Control, each case first checks AllowPermissionList for
    ''' broader labels and adds nothing if one is present, so the result depends on the list the
    ''' caller built. Example: "List Folder/Read Data" yields ListDirectory only when none of Full
    ''' Control, Modify, Read and Execute or Read is listed. As a result, Read plus Read Attributes
    ''' adds Read once instead of adding the overlapping attribute bit again.
    ''' </summary>
    Public Function ApplySelectedPermissonstoAccessList(ByVal Currentpermissionvalue As String) As FileSystemRights
        Dim tempstring As String
        tempstring = Currentpermissionvalue.Trim
        Dim value As FileSystemRights
        Select Case tempstring
            Case "Full Control"
                value += FileSystemRights.FullControl
            Case "Modify"
                If Not AllowPermissionList.Contains("Full Control") Then
                    value += FileSystemRights.Modify
                End If
            Case "Read and Execute (List folder contents)"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify")) Then
                    value += FileSystemRights.ReadAndExecute
                End If
            Case "Read"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify") Or AllowPermissionList.Contains("Read and Execute (List folder contents)")) Then
                    value += FileSystemRights.Read
                End If
            Case "Write"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify")) Then
                    value += FileSystemRights.Write
                End If
            Case "Traverse Folder/Execute File"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify") Or AllowPermissionList.Contains("Read and Execute (List folder contents)")) Then
                    value += FileSystemRights.ExecuteFile
                End If
            Case "List Folder/Read Data"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify") Or AllowPermissionList.Contains("Read and Execute (List folder contents)") Or AllowPermissionList.Contains("Read")) Then
                    value += FileSystemRights.ListDirectory
                End If
            Case "Read Attributes"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify") Or AllowPermissionList.Contains("Read and Execute (List folder contents)") Or AllowPermissionList.Contains("Read")) Then
                    value += FileSystemRights.ReadAttributes
                End If
            Case "Read Extended Attributes"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify") Or AllowPermissionList.Contains("Read and Execute (List folder contents)") Or AllowPermissionList.Contains("Read")) Then
                    value += FileSystemRights.ReadExtendedAttributes
                End If
            Case "Create Files/Write Data"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify") Or AllowPermissionList.Contains("Write")) Then
                    value += FileSystemRights.CreateFiles
                End If
            Case "Create Folders/Append Data"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify") Or AllowPermissionList.Contains("Write")) Then
                    value += FileSystemRights.CreateDirectories
                End If
            Case "Write Attributes"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify") Or AllowPermissionList.Contains("Write")) Then
                    value += FileSystemRights.WriteAttributes
                End If
            Case "Write Extended Attributes"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify") Or AllowPermissionList.Contains("Write")) Then
                    value += FileSystemRights.WriteExtendedAttributes
                End If
            Case "Delete Subfolders and Files"
                If Not AllowPermissionList.Contains("Full Control") Then
                    value += FileSystemRights.DeleteSubdirectoriesAndFiles
                End If
            Case "Delete"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify")) Then
                    value += FileSystemRights.Delete
                End If
            Case "Read Permissions"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify") Or AllowPermissionList.Contains("Read and Execute (List folder contents)") Or AllowPermissionList.Contains("Read")) Then
                    value += FileSystemRights.ReadPermissions
                End If
            Case "Change Permissions"
                If Not AllowPermissionList.Contains("Full Control") Then
                    value += FileSystemRights.ChangePermissions
                End If
            Case "Take Ownership"
                If Not AllowPermissionList.Contains("Full Control") Then
                    value += FileSystemRights.TakeOwnership
                End If
        End Select
        Return value
    End Function
    ''' <summary>
    ''' Handles a click in SecondaryGrid; clicks on the header row (RowIndex -1) are ignored. It
    ''' clears any ResultsGrid selection so only one account grid shows a selected row. The clicked
    ''' cell's value becomes the account name, and column 1 of that row gives the index into
    ''' mGlob.shareEnum.Shares, which is kept in _retryCount and used to look up the SID.
    ''' </summary>
    Private Sub BasicAccountCellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles SecondaryGrid.CellClick
        Try
            If e.RowIndex >= 0 Then
                If Me.ResultsGrid.CurrentCell IsNot Nothing Then Me.ResultsGrid.CurrentCell.Selected = False
                Dim strname As String = String.Empty
                Dim l As DataGridViewCell = SecondaryGrid.Rows(e.RowIndex).Cells(e.ColumnIndex)
                Dim accntIndex As DataGridViewCell = SecondaryGrid.Rows(e.RowIndex).Cells(1)
                Me.IsBasicAccountSelected = True
                strname = CType(l.Value, String)
                _retryCount = CType(accntIndex.Value, Int32)
                selectedaccountname = strname
                selectedaccountSid = mGlob.shareEnum.Shares(_retryCount).Sidvalue
                ' lstindex and SelectedAccount are emptied before the grid is reset, so nothing
                ' from the previously chosen account carries over when FindSharesForAccount
                ' reloads the data for the new name and SID.
                Me.lstindex.Clear()
                SelectedAccount.Clear()
                InitializeBasicPermissionGrid()
                FindSharesForAccount(strname, selectedaccountSid)
                ' Removes the selection from GrantsGrid after the reload, so no permission cell
                ' appears selected.
                Me.GrantsGrid.CurrentCell.Selected = False
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdBasicAccounts_CellClick")
        End Try
    End Sub
    ''' <summary>
    ''' Scans Shares from the last entry to the first, so if several entries share the name, the one
    ''' with the highest index wins. The comparison is ordinal and case-sensitive, and when nothing
    ''' matches the function falls through and returns Nothing.
    ''' </summary>
    Private Function FindSidByAccountName(ByVal accountName As String) As System.Security.Principal.SecurityIdentifier
        For i As Int32 = mGlob.shareEnum.Shares.Length - 1 To 0 Step -1
            If String.Equals(accountName, mGlob.shareEnum.Shares(i).AccountName) Then
                Return mGlob.shareEnum.Shares(i).Sidvalue
            End If
        Next
    End Function
    ''' <summary>
    ''' Handles a click in ResultsGrid. Here the name comes from column 0 and the Shares index from
    ''' column 3, not from column 1 as in SecondaryGrid. lstindex ends up holding only this one
    ''' index. The filter panel, rights combo box, status label and both action buttons are enabled
    ''' once an account is chosen.
    ''' </summary>
    Private Sub AdvancedAccountCellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles ResultsGrid.CellClick
        Try
            If e.RowIndex >= 0 Then
                Me.SecondaryGrid.CurrentCell.Selected = False
                Me.ButtonsPanel.Enabled = True
                Dim i As String = String.Empty
                Me.IsBasicAccountSelected = False
                If e.RowIndex >= 0 Then
                    Dim j As DataGridViewCell = ResultsGrid.Rows(e.RowIndex).Cells(3)
                    _retryCount = CType(j.Value, Int32)
                    i = Me.ResultsGrid.Rows(e.RowIndex).Cells(0).Value.ToString
                    Me.selectedaccountname = i
                    Me.selectedaccountSid = mGlob.shareEnum.Shares(_retryCount).Sidvalue
                    Me.lstindex.Clear()
                    Me.lstindex.Add(_retryCount)
                    SelectedAccount.Clear()
                    InitializeAdvancedPermissionGrid()
                    ' InitializeAdvancedPermissionGrid resets ThirdGrid first; ShowMatchingShare
                    ' then fills it for the chosen name and index.
                    ShowMatchingShare(i, _retryCount)
                    FilterPanel.Enabled = True
                    cmboxRightsOption.Enabled = True
                    StatusLabel.Enabled = True
                    FirstActionButton.Enabled = True
                    SecondActionButton.Enabled = True
                    Me.ThirdGrid.CurrentCell.Selected = False
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdAdvancedAccounts_CellClick")
        End Try
    End Sub
    ''' <summary>
    ''' Handles Up and Down in SecondaryGrid. KeyDown fires before the grid moves its current cell,
    ''' so the row about to become current is computed as the current row plus or minus one. Up on
    ''' row 0 and Down on the last row are skipped because the selection will not move. Example:
    ''' current row 3 with Down loads the account in row 4.
    ''' </summary>
    Private Sub BasicAccountKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles SecondaryGrid.KeyDown
        Try
            If e.KeyCode = Keys.Down Or e.KeyCode = Keys.Up Then
                If Me.SecondaryGrid.RowCount > 0 Then
                    If Me.ResultsGrid.CurrentCell IsNot Nothing Then Me.ResultsGrid.CurrentCell.Selected = False
                    If Not ((Me.SecondaryGrid.CurrentCell.RowIndex = 0 And e.KeyCode = Keys.Up) _
                            Or (Me.SecondaryGrid.CurrentCell.RowIndex = Me.SecondaryGrid.Rows.Count - 1 And e.KeyCode = Keys.Down)) Then
                        Dim rowIndex As Int32
                        If e.KeyCode = Keys.Down Then
                            rowIndex = Me.SecondaryGrid.CurrentCell.RowIndex + 1
                        Else
                            rowIndex = Me.SecondaryGrid.CurrentCell.RowIndex - 1
                        End If
                        Dim accountName As String = String.Empty
                        Dim columnIndex As Int32 = Me.SecondaryGrid.CurrentCell.ColumnIndex
                        Dim nameCell As DataGridViewCell = SecondaryGrid.Rows(rowIndex).Cells(columnIndex)
                        Dim indexCell As DataGridViewCell = SecondaryGrid.Rows(rowIndex).Cells(1)
                        ' The Shares index comes from column 1 of the target row, and the SID is
                        ' looked up from it before the name is read from the target row's cell in
                        ' the current column.
                        _retryCount = CInt(indexCell.Value)
                        selectedaccountname = accountName
                        selectedaccountSid = mGlob.shareEnum.Shares(_retryCount).Sidvalue
                        Me.IsBasicAccountSelected = True
                        accountName = CStr(nameCell.Value)
                        selectedaccountname = accountName
                        Me.lstindex.Clear()
                        SelectedAccount.Clear()
                        InitializeBasicPermissionGrid()
                        FindSharesForAccount(accountName, selectedaccountSid)
                        Me.GrantsGrid.CurrentCell.Selected = False
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdBasicAccounts_KeyDown")
        End Try
    End Sub
    ''' <summary>
    ''' Arrow-key version of AdvancedAccountCellClick, using the same plus-or-minus-one and edge
    ''' rules as BasicAccountKeyDown. It reads column 3 for the index and column 0 for the name,
    ''' replaces lstindex with that single index, and reloads ThirdGrid through ShowMatchingShare.
    ''' </summary>
    Private Sub AdvancedAccountKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles ResultsGrid.KeyDown
        Try
            If e.KeyCode = Keys.Down Or e.KeyCode = Keys.Up Then
                If Me.ResultsGrid.RowCount > 0 Then
                    Me.SecondaryGrid.CurrentCell.Selected = False
                    If Not ((Me.ResultsGrid.CurrentCell.RowIndex = 0 And e.KeyCode = Keys.Up) _
                            Or (Me.ResultsGrid.CurrentCell.RowIndex = Me.ResultsGrid.Rows.Count - 1 And e.KeyCode = Keys.Down)) Then
                        Dim i As Int32
                        If e.KeyCode = Keys.Down Then
                            i = Me.ResultsGrid.CurrentCell.RowIndex + 1
                        Else
                            i = Me.ResultsGrid.CurrentCell.RowIndex - 1
                        End If
                        Dim j As String = String.Empty
                        Me.IsBasicAccountSelected = False
                        Me.ButtonsPanel.Enabled = True
                        Dim l As DataGridViewCell = ResultsGrid.Rows(i).Cells(3)
                        _retryCount = CType(l.Value, Int32)
                        j = Me.ResultsGrid.Rows(i).Cells(0).Value.ToString
                        Me.selectedaccountname = j
                        Me.lstindex.Clear()
                        Me.lstindex.Add(_retryCount)
                        SelectedAccount.Clear()
                        InitializeAdvancedPermissionGrid()
                        ShowMatchingShare(j, _retryCount)
                        Me.ThirdGrid.CurrentCell.Selected = False
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdAdvancedAccounts_KeyDown")
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Shows FolderBrowser2. On OK, the chosen path is stored in _pendingText and passed to
    ''' AddCustomFolderToList; any other result does nothing.
    ''' </summary>
    Private Sub BrowseFolderClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim x As DialogResult = FolderBrowser2.ShowDialog
        If x = Windows.Forms.DialogResult.OK Then
            _pendingText = FolderBrowser2.SelectedPath
            AddCustomFolderToList(_pendingText)
        End If
    End Sub
    ''' <summary>
    ''' Takes one of two routes depending on whether the second character is "/". On that route the
    ''' path is only checked with IsValidUNCPath, a failure shows a warning, and nothing is added.
    ''' Otherwise the computer name is taken from the path and resolved to a computer and a domain.
    ''' Only when both come back non-empty is the path tested, first as a directory and then as a
    ''' file, and added to FolderTree; if either is empty the method ends without a message.
    ''' Exceptions are logged through Err.
    ''' </summary>
    Private Sub AddCustomFolderToList(ByVal path As String)
        Dim computerName As String = ""
        Dim resolvedDomain As String
        Dim resolvedComputer As String = ""
        resolvedDomain = ""
        Dim folderPath As String
        Dim domainEntry As Object = Nothing
        Try
            folderPath = path
            If String.Equals(Microsoft.VisualBasic.Mid(folderPath, 2, 1), "/", System.StringComparison.InvariantCultureIgnoreCase) Then
                If Not ReportScheduling.DomainTreeHelpers.IsValidUNCPath(folderPath) Then
                    MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    Exit Sub
                End If
            Else
                ' computerName is passed by reference and receives the name that the resolution
                ' call below uses.
                mGlob.GetComputerNameFromUncPath(folderPath, computerName)
                mGlob.GetComputerDomainName(computerName, Nothing, Nothing, True, Me.Handle.ToInt32, resolvedComputer, resolvedDomain, domainEntry)
                If Not mGlob.ISEmpty(resolvedComputer) And Not mGlob.ISEmpty(resolvedDomain) Then
                    If System.IO.Directory.Exists(folderPath) Then
                        ' A directory path and a file path both reach AddCustomFolderNode in the
                        ' same way, so a single file can appear in FolderTree.
                        AddCustomFolderNode(Me.FolderTree, folderPath)
                    ElseIf System.IO.File.Exists(folderPath) Then
                        AddCustomFolderNode(Me.FolderTree, folderPath)
                    Else
                        MsgBox("The folder UNC path is incorrect.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                        Exit Sub
                    End If

                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Addcustomfoldertolist")
        End Try
    End Sub
End Class
End Namespace
