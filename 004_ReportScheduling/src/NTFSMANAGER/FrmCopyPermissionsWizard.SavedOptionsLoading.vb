' Loads and saves the settings of a saved copy-permissions task: the source and target folder
' lists, the apply-rule controls, the report name and description, and the selected account rows.
' Each database method checks ADConnectionManager.BackEndDatabase to choose an Access (MDB) path
' or a SQL path. It then opens a connection and a recordset filtered or emptied by task name, and
' closes the recordset before the connection. Account data lives in three list views that share a
' row index: accounts, rights flags and SIDs. Saving reads them by one index and loading appends
' exactly one row to each per record, so the three lists must stay aligned.
Option Strict Off
Option Explicit On

Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Reads every tblCopySourceFoldersList row for TaskName and appends one list item per distinct
    ''' folder path. The item key is the lowercased path and the text keeps the stored case, so
    ''' "D:\Data" followed by "d:\data" yields a single item keyed "d:\data" showing "D:\Data".
    ''' Existing items are not cleared first.
    ''' </summary>
    Private Sub PopulateListView(ByRef lvwListView As System.Windows.Forms.ListView, ByRef TaskName As String, ByRef dicFolderCollection As Collection)

        ' Any failing statement is skipped silently. If the connection or recordset fails to open,
        ' its flag stays False, no rows are read and the list view is left as it was.
        On Error Resume Next
        Dim blnIsOpened, blnIsRecordetOpened As Boolean
        Dim SQLstring As String
        Dim oConnection, oRECordSet As Object
        Dim clsFolderColls As SharedFolderOptions
        blnIsOpened = False
        blnIsRecordetOpened = False
        Dim FolderPath As String
        Dim DatabasePath As String = String.Empty

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' Redraw of the list view is suspended here and released by LockWindowUpdate(0) at the
        ' end. Because errors are skipped rather than raised, control always reaches the unlock.
        Call LockWindowUpdate(lvwListView.Handle.ToInt32())
        _isUpdating = False
        ' Only the MDB path creates the ADODB connection object here; the SQL path passes
        ' oConnection uninitialised to OpenDBConnectionEx. DatabasePath is filled only for SQL and
        ' is used as a table-name prefix. If the backend matches neither option, nothing is
        ' opened.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            oConnection = CreateObject("ADODB.Connection")
            blnIsOpened = OpenConnection(oConnection, GObj_DataHandler.DbName("Permission Manager"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnIsOpened = OpenDBConnectionEx(oConnection, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            DatabasePath = GObj_DataHandler.GetTableResName("Permission Manager")
        End If

        If blnIsOpened = True Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                oRECordSet = CreateObject("ADODB.Recordset")
                ' The task name is inserted into the filter text through Quotes rather than as a
                ' parameter. The recordset is forward-only and read-only, which is enough for the
                ' single pass below.
                SQLstring = "Select * from [tblCopySourceFoldersList] where [TaskName] = " & Quotes(TaskName)
                blnIsRecordetOpened = OpenRecordSet(oRECordSet, SQLstring, oConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' The SQL table name is the prefix from GetTableResName followed directly by
                ' tblCopySourceFoldersList, all inside one pair of brackets.
                SQLstring = "Select * from [" & DatabasePath & "tblCopySourceFoldersList] where [TaskName] = " & Quotes(TaskName)
                blnIsRecordetOpened = OpenRecordsetEx(oConnection, oRECordSet, SQLstring)
            End If
            If blnIsRecordetOpened = True Then

                Dim bln As Boolean = oRECordSet.EOF
                While Not oRECordSet.EOF
                    FolderPath = CStr(oRECordSet("Folder Path").Value)
                    ' Clears any error left from earlier statements before the collection lookup.
                    ' A folder path that is missing from dicFolderCollection raises an error here,
                    ' which is skipped.
                    Err.Clear()
                    clsFolderColls = dicFolderCollection.Item(LCase(FolderPath))
                    ' The key check keeps case-only duplicates, and rows already in the list, from
                    ' being added twice.
                    If Not lvwListView.Items.ContainsKey(LCase(FolderPath)) Then
                        lvwListView.Items.Add(LCase(FolderPath), FolderPath, "")
                    End If
                    oRECordSet.MoveNext()
                End While
                ' The recordset is closed with the helper that matches the backend that opened it,
                ' and this happens before the connection is closed.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call CloseRecordset(oRECordSet, True)
                Else
                    Call CloseRecordsetEx(oRECordSet)
                End If

            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call CloseConnection(oConnection)
            Else
                Call CloseDBConnectionEx(oConnection)
            End If
        End If
        Call LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Works the same way as PopulateListView, but reads tblCopyTargetFoldersList, so it fills the
    ''' list with the task's target folders instead of its sources.
    ''' </summary>
    Private Sub PopulateListView1(ByRef lvwListView As System.Windows.Forms.ListView, ByRef TaskName As String, ByRef dicFolderCollection As Collection)

        On Error Resume Next
        Dim blnIsOpened, blnIsRecordetOpened As Boolean
        Dim SQLstring As String
        Dim oConnection, oRECordSet As Object
        Dim clsFolderColls As SharedFolderOptions
        blnIsOpened = False
        blnIsRecordetOpened = False
        Dim FolderPath As String
        Dim DatabasePath As String = String.Empty

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Call LockWindowUpdate(lvwListView.Handle.ToInt32())
        _isUpdating = False
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            oConnection = CreateObject("ADODB.Connection")
            blnIsOpened = OpenConnection(oConnection, GObj_DataHandler.DbName("Permission Manager"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnIsOpened = OpenDBConnectionEx(oConnection, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            DatabasePath = GObj_DataHandler.GetTableResName("Permission Manager")
        End If

        If blnIsOpened = True Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                oRECordSet = CreateObject("ADODB.Recordset")
                SQLstring = "Select * from [tblCopyTargetFoldersList] where [TaskName] = " & Quotes(TaskName)
                blnIsRecordetOpened = OpenRecordSet(oRECordSet, SQLstring, oConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                SQLstring = "Select * from [" & DatabasePath & "tblCopyTargetFoldersList] where [TaskName] = " & Quotes(TaskName)
                blnIsRecordetOpened = OpenRecordsetEx(oConnection, oRECordSet, SQLstring)
            End If
            If blnIsRecordetOpened = True Then
                Dim bln As Boolean = oRECordSet.EOF
                While Not oRECordSet.EOF

                    FolderPath = CStr(oRECordSet("Folder Path").Value)
                    ' Clears any earlier error so that a failed lookup for this row does not carry
                    ' over.
                    Err.Clear()
                    clsFolderColls = dicFolderCollection.Item(LCase(FolderPath))
                    ' Deduplicates on the lowercased path, so folders that differ only in case
                    ' appear once, with the first-seen spelling.
                    If Not lvwListView.Items.ContainsKey(LCase(FolderPath)) Then
                        lvwListView.Items.Add(LCase(FolderPath), FolderPath, "")
                    End If
                    oRECordSet.MoveNext()
                End While

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call CloseRecordset(oRECordSet, True)
                Else
                    Call CloseRecordsetEx(oRECordSet)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call CloseConnection(oConnection)
            Else
                Call CloseDBConnectionEx(oConnection)
            End If
        End If
        Call LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Restores the rule controls from the flags that GetSelectedApplyRulesforCopy supplies for
    ''' ReportName. Boolean locals start as False, so any flag the call does not set is treated as
    ''' off. Later assignments override earlier ones, so the order of the blocks below decides the
    ''' final control state.
    ''' </summary>
    Public Sub InitializePermissionApplyRules(ByVal ReportName As String)
        Dim isApplyToAllSelected, SelectSubDirectories, SelectSubDirectoriesOnly, getFilespermissions, NewChildFiles, ExistedChildFiles As Boolean
        Dim NewChildDirectories, ExistedChildDirectories As Boolean
        Dim RemovesourceDirectoryPermissions As Boolean
        Dim RemoveChildDirectoryPermissions As Boolean
        Dim RemoveChildFilePermissions As Boolean

        Call GetSelectedApplyRulesforCopy(ReportName, isApplyToAllSelected, SelectSubDirectories, NewChildFiles, ExistedChildFiles, getFilespermissions, NewChildDirectories, ExistedChildDirectories, RemovesourceDirectoryPermissions, RemoveChildDirectoryPermissions, RemoveChildFilePermissions, SelectSubDirectoriesOnly)

        ' The True branch checks CopyAllRadio and CopySelectedRadio and enables the share and
        ' folder choices. The assignment just after this block then sets CopyAllRadio to the flag
        ' either way.
        If isApplyToAllSelected = True Then
            CopyAllRadio.Checked = True
            CopySelectedRadio.Checked = True
            ShareRadio.Enabled = True
            FolderRadio.Enabled = True
        Else
            CopyAllRadio.Checked = False
        End If

        CopyAllRadio.Checked = isApplyToAllSelected
        InheritPermissionsCheckBox.Checked = SelectSubDirectories
        AdvancedCheck.Checked = SelectSubDirectoriesOnly

        ' This flag only turns controls on. When it is False, ReplaceExistingCheckBox and
        ' AllUsersRadio keep whatever state they already had.
        If getFilespermissions = True Then
            ReplaceExistingCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
            AllUsersRadio.Checked = getFilespermissions
        End If

        ' NewChildFiles takes priority. If New=False and Existed=True, FolderRadio is checked; if
        ' both are True, ShareRadio is checked. If both are False, none of these controls change.
        If NewChildFiles Or ExistedChildFiles Then
            CopySelectedRadio.Checked = True
            ShareRadio.Enabled = True
            FolderRadio.Enabled = True

            If NewChildFiles = True Then
                ShareRadio.Checked = True
            Else
                FolderRadio.Checked = True
            End If
        End If


        ' LocalGroupRadio is checked first and then replaced by GlobalGroupRadio when
        ' NewChildDirectories is True, or by UserRadio otherwise. This block also checks
        ' ReplaceExistingCheckBox, independently of the file-permissions flag.
        If NewChildDirectories Or ExistedChildDirectories Then

            ReplaceExistingCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
            GlobalGroupRadio.Enabled = True
            UserRadio.Enabled = True
            LocalGroupRadio.Checked = True
            If NewChildDirectories = True Then
                GlobalGroupRadio.Checked = True
            Else
                UserRadio.Checked = True
            End If

        End If


        ' Each of the three remove flags maps one-to-one onto a checkbox, and both branches assign
        ' a value, so these checkboxes are always reset from the stored rule.
        If RemovesourceDirectoryPermissions = True Then
            SelectAllCheckBox.Checked = True
        Else
            SelectAllCheckBox.Checked = False
        End If


        If RemoveChildDirectoryPermissions = True Then
            SubfoldersCheck.Checked = True
        Else
            SubfoldersCheck.Checked = False
        End If

        If RemoveChildFilePermissions = True Then
            InheritCheck.Checked = True
        Else
            InheritCheck.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Shows the saved report name as read-only and puts its description in the notes box. Any
    ''' exception is written to the log through the Err object, which the Catch fills, instead of
    ''' being raised.
    ''' </summary>
    Public Sub InitializeReportInfo(ByVal ReportName As String, ByVal ReportDescription As String)
        Try
            CommentTextBox.Text = ReportName
            CommentTextBox.ReadOnly = True
            NotesTextBox.Text = ReportDescription

        Catch ex As System.Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "InitializeReportInfo")

        End Try
    End Sub

    ''' <summary>
    ''' Replaces the task's stored account rows with the current list contents. Row i of the account
    ''' list, of lvwSelectedRightsListView and of lvwSelectedSIDListView together form one record,
    ''' so the rights and SID lists need at least as many rows as the account list. Here
    ''' DatabasePath is the connection target, not a table prefix.
    ''' </summary>
    Private Sub SaveToDatabaseCopyAccountListView(ByRef lvwAccountListView As System.Windows.Forms.ListView, ByRef lvwSelectedRightsListView As System.Windows.Forms.ListView, ByRef lvwSelectedSIDListView As System.Windows.Forms.ListView, ByRef TaskName As String, ByRef TaskDescription As String, ByRef dicAccountCollection As Collection, ByRef DatabasePath As String, ByVal tempPath As String)

        On Error Resume Next

        Dim blnIsOpened, blnIsRecordetOpened As Boolean
        Dim oConnection, oRECordSet As Object
        Dim gvnAcctCount As Integer = 0
        Dim cntcnt As Short

        blnIsOpened = False
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' The old rows for TaskName are deleted before the connection for inserting is opened,
            ' so a save replaces the stored set instead of merging with it.
            Call Zap("tblCopySelectedAccounts", DatabasePath, "[TaskName] = " & Quotes(TaskName))
            oConnection = CreateObject("ADODB.Connection")
            blnIsOpened = OpenConnection(oConnection, DatabasePath)
        Else
            ' The SQL table name is written out in full here rather than built from
            ' GetTableResName.
            Call ZapSQLTable("[PermissionManagertblCopySelectedAccounts]", DatabasePath, "[TaskName] = " & Quotes(TaskName))
            blnIsOpened = OpenDBConnectionEx(oConnection, DatabasePath)
        End If

        If blnIsOpened = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                oRECordSet = CreateObject("ADODB.Recordset")
                ' The filter 1=2 matches no rows. This gives an empty recordset that still has the
                ' table's columns, so AddNew can build new records; optimistic locking allows the
                ' updates.
                blnIsRecordetOpened = OpenRecordSet(oRECordSet, "Select * from [tblCopySelectedAccounts] where 1=2", oConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)

            Else
                blnIsRecordetOpened = OpenRecordsetEx(oConnection, oRECordSet, "Select * from [PermissionManagertblCopySelectedAccounts] where 1=2")
            End If

            If blnIsRecordetOpened = True Then
                ' One record is written per account row, using the same index to read the matching
                ' rights and SID rows.
                For cntcnt = 0 To lvwAccountListView.Items.Count - 1
                    oRECordSet.AddNew()


                    ' TaskName is written only when it is not blank after trimming; otherwise the
                    ' column is left at its default.
                    If ISEmpty(Trim(TaskName)) = False Then
                        oRECordSet("TaskName").Value = TaskName

                    End If

                    oRECordSet("Account Name").Value = lvwAccountListView.Items(cntcnt).Text
                    oRECordSet("Access Type").value = lvwAccountListView.Items(cntcnt).SubItems(1).Text
                    oRECordSet("Rights").value = lvwAccountListView.Items(cntcnt).SubItems(2).Text

                    oRECordSet("IsInherited").value = lvwAccountListView.Items(cntcnt).SubItems(3).Text

                    ' Only rows with five cells (a name plus four sub-items) store ApplyTo and the
                    ' two flags. The flags are written only when both are non-empty, which matches
                    ' the empty placeholder rows that loading creates.
                    If lvwAccountListView.Items(cntcnt).SubItems.Count = 5 Then
                        oRECordSet("ApplyTo").Value = lvwAccountListView.Items(cntcnt).SubItems(4).Text
                        If String.IsNullOrEmpty(lvwSelectedRightsListView.Items(cntcnt).Text) = False And String.IsNullOrEmpty(lvwSelectedRightsListView.Items(cntcnt).SubItems(1).Text) = False Then
                            oRECordSet("IFlg") = lvwSelectedRightsListView.Items(cntcnt).Text
                            oRECordSet("PFlg") = lvwSelectedRightsListView.Items(cntcnt).SubItems(1).Text
                        End If
                    End If

                    oRECordSet("AccountSID").Value = lvwSelectedSIDListView.Items(cntcnt).Text

                    ' Each record is committed as soon as it is filled; gvnAcctCount tracks how
                    ' many rows were written.
                    oRECordSet.Update()
                    gvnAcctCount = gvnAcctCount + 1
                Next cntcnt
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call CloseRecordset(oRECordSet, True)
                Else
                    Call CloseRecordsetEx(oRECordSet)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call CloseConnection(oConnection)
            Else
                Call CloseDBConnectionEx(oConnection)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Loads the task's tblCopySelectedAccounts rows and reverses the save. Each record appends one
    ''' row to each of the three lists, which are not cleared first. The first record also decides
    ''' the column set of ResultsList.
    ''' </summary>
    Private Sub PopulateListViewAccounts(ByRef lvwAccountListView As System.Windows.Forms.ListView, ByRef lvwSelectedRightsListView As System.Windows.Forms.ListView, ByRef lvwSelectedSIDListView As System.Windows.Forms.ListView, ByRef TaskName As String)

        On Error Resume Next

        Dim blnIsOpened, blnIsRecordetOpened As Boolean
        Dim SQLstring As String
        Dim oConnection, oRECordSet As Object
        Dim acctname As String
        Dim rights As String
        Dim RightsType As String
        Dim InheritedFlag As String
        Dim strApplyTo As String
        Dim strSid As String
        Dim strFlag As String
        Dim pFlag As String
        blnIsOpened = False
        blnIsRecordetOpened = False
        Dim DatabasePath As String = String.Empty

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Call LockWindowUpdate(lvwAccountListView.Handle.ToInt32())
        _isUpdating = False
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            oConnection = CreateObject("ADODB.Connection")
            blnIsOpened = OpenConnection(oConnection, GObj_DataHandler.DbName("Permission Manager"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnIsOpened = OpenDBConnectionEx(oConnection, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            DatabasePath = GObj_DataHandler.GetTableResName("Permission Manager")
        End If

        ' Opening the recordset follows the same backend split as the folder loaders. On SQL,
        ' DatabasePath is the table prefix from GetTableResName.
        If blnIsOpened = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                oRECordSet = CreateObject("ADODB.Recordset")
                SQLstring = "Select * from [tblCopySelectedAccounts] where [TaskName] = " & Quotes(TaskName)
                blnIsRecordetOpened = OpenRecordSet(oRECordSet, SQLstring, oConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                SQLstring = "Select * from [" & DatabasePath & "tblCopySelectedAccounts] where [TaskName] = " & Quotes(TaskName)
                blnIsRecordetOpened = OpenRecordsetEx(oConnection, oRECordSet, SQLstring)
            End If

            If blnIsRecordetOpened = True Then
                Dim bln As Boolean = oRECordSet.EOF
                While Not oRECordSet.EOF
                    ' When a field is Null, CStr fails and Resume Next skips the assignment, so
                    ' the variable keeps its previous value. The reset at the end of the loop
                    ' stops one row's values from leaking into the next.
                    acctname = CStr(oRECordSet("Account Name").Value)
                    RightsType = CStr(oRECordSet("Access Type").Value)

                    rights = CStr(oRECordSet("Rights").value)

                    InheritedFlag = CStr(oRECordSet("IsInherited").Value)
                    strApplyTo = CStr(oRECordSet("ApplyTo").Value)
                    strSid = CStr(oRECordSet("AccountSID").Value)
                    strFlag = CStr(oRECordSet("IFlg").Value)
                    pFlag = CStr(oRECordSet("PFlg").value)

                    Err.Clear()
                    ' Columns are added only while ResultsList has none, so only the first record
                    ' decides the layout. Comparing a string with Nothing in VB treats Nothing as
                    ' an empty string, so a non-empty ApplyTo adds a fifth column; for example
                    ' "This folder only" gives five columns and an empty value gives four.
                    If ResultsList.Columns.Count = 0 Then

                        If strApplyTo <> Nothing Then
                            ResultsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {ResultsNameColumn, ResultsStatusColumn, ResultsDetailColumn, ResultsSizeColumn, ResultsOwnerColumn})
                        Else
                            ResultsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {ResultsNameColumn, ResultsStatusColumn, ResultsDetailColumn, ResultsSizeColumn})
                        End If

                    End If
                    With lvwAccountListView.Items.Add(acctname)

                        .SubItems.Add(RightsType)
                        .SubItems.Add(rights)
                        .SubItems.Add(InheritedFlag)

                        ' The fifth cell is added only for a non-empty ApplyTo, which produces the
                        ' five-cell rows that the save method checks for.
                        If strApplyTo <> Nothing Then
                            .SubItems.Add(strApplyTo)
                        End If
                    End With

                    ' A rights row is added for every record, with empty cells when either flag
                    ' is missing, so this list stays aligned with the account list. The SID list
                    ' also gets one row per record.
                    If Not String.IsNullOrEmpty(strFlag) And Not String.IsNullOrEmpty(pFlag) Then
                        With lvwSelectedRightsListView.Items.Add(strFlag)
                            .SubItems.Add(pFlag)
                        End With
                    Else
                        With lvwSelectedRightsListView.Items.Add(String.Empty)
                            .SubItems.Add(String.Empty)
                        End With
                    End If


                    ' One SID row per record, even when the SID is empty, keeps the SID list
                    ' index-aligned with the account list.
                    lvwSelectedSIDListView.Items.Add(strSid)

                    ' Resets every field variable so that a Null field in the next record leaves
                    ' an empty value instead of this record's value.
                    acctname = String.Empty
                    RightsType = String.Empty
                    rights = String.Empty
                    InheritedFlag = String.Empty
                    strApplyTo = String.Empty
                    strSid = String.Empty
                    strFlag = String.Empty
                    pFlag = String.Empty
                    oRECordSet.MoveNext()
                End While

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call CloseRecordset(oRECordSet, True)
                Else
                    Call CloseRecordsetEx(oRECordSet)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call CloseConnection(oConnection)
            Else
                Call CloseDBConnectionEx(oConnection)
            End If

        End If

        ' Releases the redraw lock taken at the start and restores the default cursor. This runs
        ' on every path, because errors are skipped rather than raised.
        Call LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

End Class
End Namespace
