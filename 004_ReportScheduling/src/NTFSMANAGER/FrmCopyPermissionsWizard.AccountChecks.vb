' Restores saved check marks, saves checked permission entries for a copy task, and keeps the
' "inherited only" and "explicit only" boxes in step with the check marks on the results list.
' Storage follows ADConnectionManager.BackEndDatabase: an Access database reached through
' late-bound ADODB objects, or a SQL database whose table names carry a prefix. Each load or save
' method opens, uses and closes its own connection. The selection handlers share the form-level
' fields _currentItemIndex and the counters. Setting an item's Checked in code raises
' ResultsList.ItemChecked again, so the handlers feed into one another. The remaining helpers
' build the results columns, read a file's access rules and turn inheritance flags into text.
Imports System.IO
Imports System.Security.AccessControl
Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form

#Region "Copy Permissions"

#Region ":: Global variables"
#End Region

#Region ":: Load / Save copy task"

    ''' <summary>
    ''' Checks the account list items whose positions are stored for taskName. The row's ShareIndex
    ''' value is taken as the item's position in accountList.
    ''' </summary>
    Private Sub LoadCopyAccountChecks(ByRef accountList As ListView, ByRef taskName As String)
        ' Any failing statement is skipped and execution goes on, so a bad row or a failed call
        ' still reaches the lines that release redraw and restore the cursor.
        On Error Resume Next
        Dim isEof As Boolean
        Dim itemIndex As Integer
        Dim isConnected As Boolean
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        isConnected = False
        Dim isOpen As Boolean = False
        Dim sql As String
        Dim tablePrefix As String = String.Empty
        Cursor.Current = Cursors.WaitCursor
        ' Stops the list from redrawing while many items are checked. The call with 0 at the end
        ' releases it, and the two calls must stay paired or the window stays frozen.
        mGlob.LockWindowUpdate(accountList.Handle.ToInt32())
        _isUpdating = False
        ' If the backend is neither MDB nor SQL, isConnected stays False and the method only
        ' restores redraw and the cursor.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            connection = CreateObject("ADODB.Connection")
            isConnected = mGlob.OpenConnection(connection, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            isConnected = mGlob.OpenDBConnectionEx(connection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            ' On SQL the table names are prefixed with this value. The Access queries use the bare
            ' table names.
            tablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("Permission Manager")
        End If
        If isConnected Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                recordset = CreateObject("ADODB.Recordset")
                sql = "Select * from [tblCopyAccountIndex] where [TaskName] = " & mGlob.Quotes(taskName)
                isOpen = mGlob.OpenRecordSet(recordset, sql, connection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                sql = "Select * from [" & tablePrefix & "tblCopyAccountIndex] where [TaskName] = " & mGlob.Quotes(taskName)
                isOpen = mGlob.OpenRecordsetEx(connection, recordset, sql)
            End If
            If isOpen Then
                isEof = recordset.EOF
                Do While Not recordset.EOF
                    ' No range check is made before the item is checked. For example, ShareIndex 7
                    ' on a five-item list makes the Checked assignment fail; under Resume Next it
                    ' is skipped, and MoveNext still runs.
                    itemIndex = recordset("ShareIndex").Value
                    Err.Clear()
                    accountList.Items(itemIndex).Checked = True
                    itemIndex = 0
                    recordset.MoveNext()
                Loop
                ' Each close uses the helper that matches the way the recordset was opened, ADODB
                ' or the Ex variant.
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
        mGlob.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Works like LoadCopyAccountChecks, but reads tblCopyShareIndex and checks items in shareList.
    ''' It does not reset itemIndex between rows.
    ''' </summary>
    Private Sub LoadCopyShareChecks(ByRef shareList As ListView, ByRef taskName As String)
        On Error Resume Next
        Dim isEof As Boolean
        Dim itemIndex As Integer
        Dim isConnected As Boolean
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        isConnected = False
        Dim isOpen As Boolean = False
        Dim sql As String
        Dim tablePrefix As String = String.Empty
        Cursor.Current = Cursors.WaitCursor
        mGlob.LockWindowUpdate(shareList.Handle.ToInt32())
        _isUpdating = False
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            connection = CreateObject("ADODB.Connection")
            isConnected = mGlob.OpenConnection(connection, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            isConnected = mGlob.OpenDBConnectionEx(connection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            tablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("Permission Manager")
        End If
        If isConnected Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                recordset = CreateObject("ADODB.Recordset")
                sql = "Select * from [tblCopyShareIndex] where [TaskName] = " & mGlob.Quotes(taskName)
                isOpen = mGlob.OpenRecordSet(recordset, sql, connection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                sql = "Select * from [" & tablePrefix & "tblCopyShareIndex] where [TaskName] = " & mGlob.Quotes(taskName)
                isOpen = mGlob.OpenRecordsetEx(connection, recordset, sql)
            End If
            If isOpen Then
                isEof = recordset.EOF
                Do While Not recordset.EOF
                    itemIndex = recordset("ShareIndex").Value
                    Err.Clear()
                    shareList.Items(itemIndex).Checked = True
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
        mGlob.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Writes one row per checked item in permissionList. flagList and sidList are read at the same
    ''' index, so the three lists must hold matching rows in the same order.
    ''' </summary>
    Private Sub SaveCheckedAccounts(ByRef permissionList As ListView, ByRef flagList As ListView, ByRef sidList As ListView, ByRef taskName As String, ByRef reportId As String, ByRef accounts As Collection, ByRef dbName As String, ByVal tableName As String)
        On Error Resume Next
        Dim isConnected As Boolean
        Dim itemIndex As Short
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        isConnected = False
        Dim isOpen As Boolean = False
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' mGlob.Zap runs with the task's TaskName condition before the connection for adding
            ' rows is opened. On SQL the prefixed table name is written inline rather than taken
            ' from GetTableResName.
            mGlob.Zap("tblCopyCheckedAccounts", dbName, "[TaskName] = " & mGlob.Quotes(taskName))
            connection = CreateObject("ADODB.Connection")
            isConnected = mGlob.OpenConnection(connection, dbName)
        Else
            mGlob.ZapSQLTable("[PermissionManagertblCopyCheckedAccounts]", dbName, "[TaskName] = " & mGlob.Quotes(taskName))
            isConnected = mGlob.OpenDBConnectionEx(connection, dbName)
        End If
        If isConnected Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                recordset = CreateObject("ADODB.Recordset")
                ' The condition 1=2 matches no row, so the recordset opens empty and serves only
                ' as a target for AddNew. Optimistic locking lets the Access recordset accept new
                ' rows.
                isOpen = mGlob.OpenRecordSet(recordset, "Select * from [tblCopyCheckedAccounts] where 1=2", connection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
            Else
                isOpen = mGlob.OpenRecordsetEx(connection, recordset, "Select * from [PermissionManagertblCopyCheckedAccounts] where 1=2")
            End If
            If isOpen Then
                ' itemIndex is a Short, so the loop and the parallel lookups are limited to that
                ' type's range.
                For itemIndex = 0 To permissionList.Items.Count - 1
                    If permissionList.Items(itemIndex).Checked Then
                        recordset.AddNew()
                        ' TaskName is set only when the trimmed name is not empty by
                        ' mGlob.ISEmpty; otherwise the column is left as the new row's default.
                        If Not mGlob.ISEmpty(Trim(taskName)) Then
                            recordset("TaskName").Value = taskName
                        End If
                        recordset("Account Name").Value = permissionList.Items(itemIndex).Text
                        recordset("Access Type").value = permissionList.Items(itemIndex).SubItems(1).Text
                        recordset("Rights").value = permissionList.Items(itemIndex).SubItems(2).Text
                        recordset("IsInherited").value = permissionList.Items(itemIndex).SubItems(3).Text
                        ' ApplyTo and the flag columns are filled only when the first checked
                        ' source path is an existing directory. File entries are saved without
                        ' them.
                        If Directory.Exists(SourcePermissionsList.CheckedItems(0).Text) Then
                            recordset("ApplyTo").Value = permissionList.Items(itemIndex).SubItems(4).Text
                            ' Both flag texts must be present; if either is empty, neither IFlg
                            ' nor PFlg is written. And evaluates both sides.
                            If Not String.IsNullOrEmpty(flagList.Items(itemIndex).Text) And Not String.IsNullOrEmpty(flagList.Items(itemIndex).SubItems(1).Text) Then
                                recordset("IFlg") = flagList.Items(itemIndex).Text
                                recordset("PFlg") = flagList.Items(itemIndex).SubItems(1).Text
                            End If
                        End If
                        recordset("AccountSID").Value = sidList.Items(itemIndex).Text
                        recordset("ReportID").Value = reportId
                        recordset.Update()
                    End If
                Next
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
    End Sub

#End Region

#Region ":: Helpers"

    ''' <summary>
    ''' Maps the numeric InheritanceFlags and PropagationFlags of an access rule to the wording
    ''' shown for "apply to". Inheritance 1 is container inherit, 2 is object inherit and 3 is both.
    ''' Propagation bit 2 (inherit only) removes "This folder", while bit 1 (no propagate) does not
    ''' change the text.
    ''' </summary>
    Private Function GetApplyToDescription(ByVal inheritanceFlags As Short, ByVal propagationFlags As Short) As String
        Dim description As String = String.Empty
        Select Case True
            Case inheritanceFlags = 0 And propagationFlags = 0
                description = "This folder only"
            ' Example: inheritance 3 with propagation 0 or 1 gives "This folder, subfolders and
            ' files". With propagation 2 or 3 the result falls to the later "Subfolders and files
            ' only" case.
            Case inheritanceFlags = 3 And propagationFlags = 0, inheritanceFlags = 3 And propagationFlags = 1
                description = "This folder, subfolders and files"
            Case inheritanceFlags = 1 And propagationFlags = 0, inheritanceFlags = 1 And propagationFlags = 1
                description = "This folder and subfolders"
            Case inheritanceFlags = 2 And propagationFlags = 0, inheritanceFlags = 2 And propagationFlags = 1
                description = "This folder and files"
            Case inheritanceFlags = 3 And propagationFlags = 2, inheritanceFlags = 3 And propagationFlags = 3
                description = "Subfolders and files only"
            Case inheritanceFlags = 1 And propagationFlags = 2, inheritanceFlags = 1 And propagationFlags = 3
                description = "Subfolders only"
            Case inheritanceFlags = 2 And propagationFlags = 2, inheritanceFlags = 2 And propagationFlags = 3
                description = "Files only"
        End Select
        ' Pairs not listed return an empty string, for example inheritance 0 with propagation 1,
        ' or any value above 3.
        Return description
    End Function

    ''' <summary>
    ''' Has no range check; an index outside the list throws to the caller.
    ''' </summary>
    Private Sub RemoveListItem(ByRef list As ListView, ByRef index As Integer)
        list.Items.RemoveAt(index)
    End Sub

#End Region

#Region ":: Select Accounts"

    ''' <summary>
    ''' Keeps SelectAllCheckBox equal to "every item is checked" and clears whichever filter box a
    ''' manual change contradicts. Column 3 holds "True" for inherited entries and "False" for
    ''' explicit ones.
    ''' </summary>
    Private Sub OnSelectAccountsItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ResultsList.ItemChecked
        Try
            ' The loop body does not use _copyIndex, so each pass sets the same values.
            For _copyIndex = 0 To ResultsList.Items.Count - 1

                If ResultsList.CheckedItems.Count <> ResultsList.Items.Count Then
                    SelectAllCheckBox.Checked = False
                ElseIf ResultsList.CheckedItems.Count = ResultsList.Items.Count Then
                    SelectAllCheckBox.Checked = True
                End If

                ' The test allows two subitems, but SubItems(3) needs four. A shorter item throws,
                ' and the Catch logs it.
                If e.Item.SubItems.Count >= 2 Then
                    ' Unchecking an inherited entry or checking an explicit one clears
                    ' InheritCheck. Checking an inherited entry or unchecking an explicit one
                    ' clears SubfoldersCheck, the explicit-only box.
                    If (e.Item.SubItems(3).Text = "True" And e.Item.Checked = False) Then InheritCheck.Checked = False
                    If (e.Item.SubItems(3).Text = "True" And e.Item.Checked = True) Then SubfoldersCheck.Checked = False
                    If (e.Item.SubItems(3).Text = "False" And e.Item.Checked = False) Then SubfoldersCheck.Checked = False
                    If (e.Item.SubItems(3).Text = "False" And e.Item.Checked = True) Then InheritCheck.Checked = False
                End If
            Next

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "SelectAccounts_ItemChecked")
        End Try
    End Sub


    ''' <summary>
    ''' Toggles the inherited-only filter. _accountCount counts the inherited items checked by this
    ''' click, and _explicitCount counts the inherited items that end up checked.
    ''' </summary>
    Private Sub SelectInheritedPermissionsOnly(ByVal sender As Object, ByVal e As System.EventArgs) Handles InheritCheck.Click
        _accountCount = 0
        _explicitCount = 0
        Dim itemCount As Integer
        Try
            itemCount = ResultsList.Items.Count
            ' When the box is ticked, every inherited item is checked first. Explicit items are
            ' cleared only if at least one inherited item exists; otherwise the box is reset and
            ' the method leaves.
            If InheritCheck.Checked = True Then
                For _currentItemIndex = 0 To itemCount - 1
                    If ResultsList.Items(_currentItemIndex).SubItems(3).Text = "True" Then
                        ResultsList.Items(_currentItemIndex).Checked = True
                        _accountCount = _accountCount + 1
                    End If
                Next

                If Not _accountCount = 0 Then
                    For _currentItemIndex = 0 To itemCount - 1
                        If ResultsList.Items(_currentItemIndex).SubItems(3).Text = "False" Then
                            ResultsList.Items(_currentItemIndex).Checked = False
                        End If
                    Next
                Else
                    InheritCheck.Checked = False
                    MsgBox("No inherited permission entry exists in source share/folder.", MsgBoxStyle.Information, "NTFS Security Manager")
                    Exit Sub
                End If
            End If

            ' Runs whether or not the box was ticked. It counts inherited items that are now
            ' checked.
            For _currentItemIndex = 0 To itemCount - 1
                If (ResultsList.Items(_currentItemIndex).SubItems(3).Text = "True" And ResultsList.Items(_currentItemIndex).Checked = True) Then
                    _explicitCount = _explicitCount + 1
                End If
            Next


            ' Example of ticking with three inherited items: both counts are 3, so the box stays
            ' ticked and the final block is skipped. When the box is unticked, _accountCount is 0,
            ' so with no inherited item checked the counts match here and the next test applies.
            If _accountCount = _explicitCount Then
                InheritCheck.Checked = True
            End If


            ' Reached on unticking when no inherited item was checked. The box is cleared and the
            ' message is shown.
            If _accountCount = 0 And _explicitCount = 0 Then
                InheritCheck.Checked = False
                MsgBox("No inherited permission entry exists in source share/folder", MsgBoxStyle.Information, "NTFS Security Manager")
            End If

            ' Unticking with, say, two inherited items checked gives counts 0 and 2. Only this
            ' block acts, and it unchecks those two items.
            If InheritCheck.Checked = False Then
                For _currentItemIndex = 0 To itemCount - 1
                    If ResultsList.Items(_currentItemIndex).SubItems(3).Text = "True" Then
                        ResultsList.Items(_currentItemIndex).Checked = False
                    End If
                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "Select Inherited Permissions Only")
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors SelectInheritedPermissionsOnly for explicit entries (column 3 = "False").
    ''' _explicitEntryCount counts the items checked by the click, and _explicitCheckedCount counts
    ''' the explicit items left checked.
    ''' </summary>
    Private Sub SelectExplicitPermissionsOnly(ByVal sender As Object, ByVal e As System.EventArgs) Handles SubfoldersCheck.Click
        _explicitEntryCount = 0
        _explicitCheckedCount = 0
        Dim itemCount As Integer
        Try
            itemCount = ResultsList.Items.Count
            If SubfoldersCheck.Checked = True Then
                For _currentItemIndex = 0 To itemCount - 1

                    If ResultsList.Items(_currentItemIndex).SubItems(3).Text = "False" Then
                        ResultsList.Items(_currentItemIndex).Checked = True
                        _explicitEntryCount = _explicitEntryCount + 1
                    End If
                Next

                If Not _explicitEntryCount = 0 Then
                    For _currentItemIndex = 0 To itemCount - 1
                        If ResultsList.Items(_currentItemIndex).SubItems(3).Text = "True" Then
                            ResultsList.Items(_currentItemIndex).Checked = False
                        End If
                    Next
                Else
                    SubfoldersCheck.Checked = False
                    MsgBox("No explicit permission entry exists in source share/folder.", MsgBoxStyle.Information, "NTFS Security Manager")
                    Exit Sub
                End If
            End If

            For _currentItemIndex = 0 To itemCount - 1
                If ResultsList.Items(_currentItemIndex).SubItems(3).Text = "False" And ResultsList.Items(_currentItemIndex).Checked = True Then
                    _explicitCheckedCount = _explicitCheckedCount + 1
                End If
            Next

            ' With the box unticked, _explicitEntryCount is 0. The box is re-ticked here only when
            ' no explicit item is checked, and the next test then clears it and shows the message.
            If _explicitEntryCount = _explicitCheckedCount Then
                SubfoldersCheck.Checked = True
            End If

            If _explicitEntryCount = 0 And _explicitCheckedCount = 0 Then
                SubfoldersCheck.Checked = False
                MsgBox("No explicit permission entry exists in source share/folder", MsgBoxStyle.Information, "NTFS Security Manager")
            End If

            If SubfoldersCheck.Checked = False Then
                For _currentItemIndex = 0 To itemCount - 1
                    If ResultsList.Items(_currentItemIndex).SubItems(3).Text = "False" Then
                        ResultsList.Items(_currentItemIndex).Checked = False
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "Select Explicit Permissions Only")
        End Try
    End Sub

#End Region

#Region "Private Sub SetupColumns()"
    ''' <summary>
    ''' The column order sets the subitem positions that other code reads, such as column 3 for the
    ''' inherited flag. SourcePermissionsList must have a checked item, because nothing here catches
    ''' the error.
    ''' </summary>
    Private Sub SetupColumns()
        ResultsList.Columns.Clear()
        ' A file source gets four columns. An existing directory also gets the owner column as a
        ' fifth.
        If Not Directory.Exists(SourcePermissionsList.CheckedItems(0).Text) Then
            ResultsList.Columns.AddRange(New ColumnHeader() {ResultsNameColumn, ResultsStatusColumn, ResultsDetailColumn, ResultsSizeColumn})
        Else
            ResultsList.Columns.AddRange(New ColumnHeader() {ResultsNameColumn, ResultsStatusColumn, ResultsDetailColumn, ResultsSizeColumn, ResultsOwnerColumn})
        End If
    End Sub
#End Region

#Region "Private Sub DisplayFilePermissions()"
    ''' <summary>
    ''' Lists the access rules of the first checked source, read as a file. A missing file, denied
    ''' access or an empty checked list ends in the Catch and is logged.
    ''' </summary>
    Private Sub DisplayFilePermissions()
        Try
            Dim sourceFile As FileInfo
            sourceFile = New FileInfo(SourcePermissionsList.CheckedItems(0).Text)
            Dim security As FileSecurity
            security = sourceFile.GetAccessControl()
            Dim rules As System.Security.AccessControl.AuthorizationRuleCollection
            ' Both explicit and inherited rules are returned. Identities come back as
            ' SecurityIdentifier values rather than account names, and each rule is passed on
            ' unchanged to AddFileAccountsToListView.
            rules = security.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            Dim rule As System.Security.AccessControl.FileSystemAccessRule
            For Each rule In rules
                AddFileAccountsToListView(rule)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "DisplayFilePermissions")
        End Try
    End Sub
#End Region
#End Region

End Class
End Namespace
