' Code behind the shared-folder list of the archive export form, plus its summary grid.
' LoadReportFolders reads the report's hosts from the TempScheduleInfo database and passes them to
' an Enumerator. BuildServerFilter and LoadSharedFolders then read tblShares rows for those hosts
' into lvwFolders, with a parallel Collection of SharedFolderOptions keyed by the lowercased path.
' Each list item stores the domain name as its ImageKey, the include-subfolders flag as sub-item 1
' and the level text as sub-item 2. EditSelectedFolderSettings and UpdateFolderItem keep the list
' and the collection in step, and SaveSharedFolders writes checked items back to
' tblSharedFoldersList.
#Region "Imports Directives"
Imports NTFSManagerCommon
Imports NTFSManagerAnalyser
#End Region
Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds one share to the list and the collection only when no item with that key exists yet.
    ''' New entries take the default IncludeSubFolders and SubFolderLevel of a fresh
    ''' SharedFolderOptions. Errors such as a duplicate collection key are swallowed by On Error
    ''' Resume Next.
    ''' </summary>
    Private Sub AddFolderItem(ByRef folderList As ListView, ByRef folderPath As String, ByRef folderCollection As Collection, ByVal domainName As String)
        On Error Resume Next
        Dim includeSubFolders As Boolean
        Dim subFolderLevel As Short

        ' Guard: the method does nothing unless a Collection is supplied.
        If TypeOf folderCollection Is Collection = False Then Exit Sub
        If TypeOf folderList Is ListView = True Then
            If folderList Is Nothing Then Exit Sub
            Dim folderItem As ListViewItem

            Err.Clear()

            ' Looking the path up by key is what stops a share listed twice in tblShares from
            ' producing two rows.
            folderItem = folderList.Items.Item(folderPath)
            If folderItem Is Nothing Then
                ' The key is the lowercased path and the image key carries the domain name;
                ' SaveSharedFolders reads the domain back from ImageKey, so this slot must hold
                ' the domain.
                folderItem = folderList.Items.Add(LCase(folderPath), folderPath, domainName)
                Err.Clear()
                Dim folderEntry As New SharedFolderOptions
                With folderEntry
                    .SharedFolderName = folderPath
                    includeSubFolders = .IncludeSubFolders
                    subFolderLevel = .SubFolderLevel

                    ' The collection uses the same lowercased key as the list item.
                    ' UpdateFolderItem and SaveSharedFolders look entries up with LCase of the
                    ' item text, so both keys must match.
                    folderCollection.Add(Item:=folderEntry, Key:=LCase(folderPath))

                End With
                folderEntry = Nothing
                ' Sub-item 1 holds the Boolean as text ("True"/"False").
                ' EditSelectedFolderSettings converts that text back to a Boolean.
                If folderItem.SubItems.Count > 1 Then
                    folderItem.SubItems(1).Text = includeSubFolders
                Else
                    folderItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, includeSubFolders))
                End If
                ' A level of 0 is shown as "All". Any other level is shown as its number, e.g. 2
                ' is shown as "2".
                If subFolderLevel = 0 Then
                    If folderItem.SubItems.Count > 2 Then
                        folderItem.SubItems(2).Text = "All"
                    Else
                        folderItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                    End If
                Else
                    If folderItem.SubItems.Count > 2 Then
                        folderItem.SubItems(2).Text = subFolderLevel
                    Else
                        folderItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, subFolderLevel))
                    End If
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Folder-related controls are usable only while the list has at least one item.
    ''' </summary>
    Private Sub UpdateControlStates()

        cmdEditFolderSettings.Enabled = lvwFolders.Items.Count > 0
        chkSelectAllFolders.Enabled = lvwFolders.Items.Count > 0
        chkHideIdenticalPermissions.Enabled = lvwFolders.Items.Count > 0
        lblHideIdenticalPerm.Enabled = lvwFolders.Items.Count > 0

    End Sub


    Private Sub ToggleAllFolderCheckStates()

        DomainTreeHelpers.ModifyListItemCheckState(lvwFolders, False)

    End Sub

    ''' <summary>
    ''' Rebuilds a SharedFolderOptions from the first selected row's texts and hands it to
    ''' FolderOptionsForm modally. The form also receives the shared collection and the list view.
    ''' </summary>
    Private Sub EditSelectedFolderSettings(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditFolderSettings.Click

        Dim folderEntry As SharedFolderOptions
        Dim isSelected As Boolean = lvwFolders.SelectedItems.Count > 0

        If isSelected Then
            folderEntry = New SharedFolderOptions
            With folderEntry
                .SharedFolderName = lvwFolders.SelectedItems.Item(0).Text
                .IncludeSubFolders = lvwFolders.SelectedItems.Item(0).SubItems(1).Text
                ' Both "All" and "Not Applicable" map back to level 0. Any other text is converted
                ' implicitly to the Short level.
                isSelected = lvwFolders.SelectedItems.Item(0).SubItems(2).Text = "All" Or lvwFolders.SelectedItems.Item(0).SubItems(2).Text = "Not Applicable"
                If isSelected Then
                    .SubFolderLevel = 0
                Else
                    isSelected = Not IsNothing(Trim(lvwFolders.SelectedItems.Item(0).SubItems(2).Text))
                    If isSelected Then
                        .SubFolderLevel = lvwFolders.SelectedItems.Item(0).SubItems(2).Text
                    End If
                End If
                .SharedFoldersListCollection = _folderCollection
                .SourceSharedFoldersListview = Me.lvwFolders
                ' The options object must be assigned before ShowDialog so the dialog opens with
                ' this folder's values.
                My.Forms.FolderOptionsForm.gSharedFolderInfo = folderEntry
                My.Forms.FolderOptionsForm.ShowDialog()
                ' Setting the My.Forms default instance to Nothing discards the dialog, so the
                ' next edit gets a fresh form instead of the old state.
                My.Forms.FolderOptionsForm = Nothing
            End With
            folderEntry = Nothing

        End If
    End Sub


    ''' <summary>
    ''' Writes new settings to both the list row and the matching collection entry. The path must
    ''' already be a key in the collection (added by AddFolderItem), otherwise Collection.Item
    ''' raises an error.
    ''' </summary>
    Private Sub UpdateFolderItem(ByRef listItem As ListViewItem, ByRef folderPath As String, ByRef includeSubFolders As Boolean, ByRef subFolderLevel As Short, ByRef folderCollection As Collection)

        If Not listItem Is Nothing Then
            With CType(folderCollection.Item(LCase(folderPath)), SharedFolderOptions)
                If listItem.SubItems.Count > 1 Then
                    listItem.SubItems(1).Text = includeSubFolders
                Else
                    listItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, includeSubFolders))
                End If
                ' Worked cases: included with level 3 shows "3" and stores 3. Included with level
                ' 0 shows "All" and stores 0. A negative level falls through both branches and
                ' changes neither the text nor the stored level.
                If includeSubFolders = True Then
                    If subFolderLevel > 0 Then
                        If listItem.SubItems.Count > 2 Then
                            listItem.SubItems(2).Text = subFolderLevel
                        Else
                            listItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, subFolderLevel))
                        End If
                        .SubFolderLevel = subFolderLevel
                    ElseIf subFolderLevel = 0 Then
                        If listItem.SubItems.Count > 2 Then
                            listItem.SubItems(2).Text = "All"
                        Else
                            listItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                        .SubFolderLevel = 0
                    End If
                ElseIf includeSubFolders = False Then
                    If listItem.SubItems.Count > 2 Then
                        listItem.SubItems(2).Text = "Not Applicable"
                    Else
                        listItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "Not Applicable"))
                    End If
                End If
                ' The flag is stored for every branch, after the level handling.
                .IncludeSubFolders = includeSubFolders
            End With
        End If

    End Sub


    ''' <summary>
    ''' Collects the share hosts for a report and gives them to an Enumerator as a dictionary from
    ''' the stored host name to the name without its domain prefix. The Enumerator is created and
    ''' its database checked only when at least one host row exists.
    ''' </summary>
    Private Sub LoadReportFolders(ByRef reportName As String)

        Dim isEmptyResult As Boolean = True
        Dim hostIndex As Short
        Dim folderEnumerator As Object = Nothing
        Dim connection As Object
        Dim recordset As Object

        Dim hostNames() As String = Nothing
        Dim originalHost As String
        Dim hostName As String

        Dim hostDictionary As New Dictionary(Of String, String)

        connection = Nothing
        recordset = Nothing

        connection = CreateObject("ADODB.Connection")

        If mGlob.OpenConnection(connection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")) Then
            recordset = CreateObject("ADODB.Recordset")

            ' A cursor location of 3 is ADO's client-side cursor. This makes recordset.RecordCount
            ' a real count, which the ReDim below relies on for sizing the array.
            recordset.CursorLocation = 3
            ' Only hosts whose Enum Object Type is "Reports-Enumeration-Shares" are taken here.
            If mGlob.OpenRecordSet(recordset, "Select * from [tblHostsListForObjectEnum] where [Report Name] = " & mGlob.Quotes(reportName) & " And [Enum Object Type] = " & mGlob.Quotes("Reports-Enumeration-Shares"), connection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly) Then

                isEmptyResult = recordset.EOF
                If Not isEmptyResult Then
                    ' The data handler's resource and tab are set before the Enumerator is created
                    ' and given that handler.
                    StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
                    StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
                    folderEnumerator = New Enumerator()
                    folderEnumerator.GObj_DataHandler = StartupHelpers.GObj_DataHandler
                    ' The table check matches the active back end: CheckDb for an Access file,
                    ' CheckSQLDBTables for SQL Server.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
                    ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                        StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
                    End If
                    ReDim hostNames(recordset.recordcount - 1)
                End If
                hostIndex = -1

                Do Until recordset.EOF
                    originalHost = String.Empty
                    hostName = recordset("Host Name").Value
                    originalHost = hostName
                    ' A domain-qualified name is cut after the first backslash, e.g. "CORP\FS01"
                    ' becomes "FS01". A name without a backslash is kept as is.
                    If Not InStr(hostName, "\") = 0 Then
                        hostName = Mid(hostName, InStr(hostName, "\") + 1)
                    End If

                    hostIndex = hostIndex + 1
                    hostNames(hostIndex) = hostName

                    ' Dictionary.Add raises an error if the same original host name appears twice,
                    ' and this method has no error handler.
                    hostDictionary.Add(originalHost, hostName)

                    recordset.MoveNext()
                Loop
                mGlob.CloseRecordset(recordset, True)
            End If
            mGlob.CloseConnection(connection)
        End If

        ' isEmptyResult stays True when the connection or recordset fails to open, so the
        ' Enumerator (still Nothing then) is never called.
        If isEmptyResult = False Then
            folderEnumerator.CollectFolderWithDictionary(hostDictionary, False)
        End If


        folderEnumerator = Nothing
        hostNames = Nothing
    End Sub


    ''' <summary>
    ''' Fills the list from tblShares for the servers of the given report. It skips the database
    ''' entirely when the report has no hosts. Afterwards it selects the first item if any exist.
    ''' </summary>
    Private Sub LoadSharedFolders(ByRef folderList As ListView, ByRef reportName As String, ByRef databasePath As String, ByRef folderCollection As Collection)
        On Error Resume Next
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        Dim serverFilter As String
        Dim sharePath As String
        Dim isOpen As Boolean

        serverFilter = BuildServerFilter(reportName)
        ' An empty filter would produce an invalid "in" clause, so nothing is queried in that
        ' case.
        If Not mGlob.ISEmpty(serverFilter) Then
            connection = CreateObject("ADODB.Connection")
            ' databasePath is the Access file, or on SQL Server the database whose Enumeration
            ' tables the enumerator fills.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                isOpen = mGlob.OpenConnection(connection, databasePath)
            Else
                isOpen = mGlob.OpenDBConnectionEx(connection, databasePath)
            End If
            If isOpen Then
                recordset = CreateObject("ADODB.Recordset")
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    isOpen = mGlob.OpenRecordSet(recordset, "Select * from [tblShares] where [ServerName] in " & serverFilter, connection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
                Else
                    ' On SQL Server the shares table name is prefixed with the Enumerator resource
                    ' name returned by the data handler.
                    isOpen = mGlob.OpenRecordsetEx(connection, recordset, "Select * from [" & StartupHelpers.GObj_DataHandler.GetTableResName("Enumerator") & "tblShares] where [ServerName] in " & serverFilter)
                End If
                If isOpen Then
                    Do Until recordset.EOF
                        ' Paths are lowercased before adding, so the lookup key in AddFolderItem
                        ' matches the key it stores.
                        sharePath = LCase(recordset("Share Path").Value)
                        AddFolderItem(lvwFolders, sharePath, folderCollection, recordset("DomainName").value)
                        recordset.MoveNext()
                    Loop
                    mGlob.CloseRecordset(recordset, True)
                End If
                mGlob.CloseConnection(connection)
            End If
        End If

        If lvwFolders.Items.Count > 0 Then
            lvwFolders.Items.Item(0).Selected = True
        End If

    End Sub


    ''' <summary>
    ''' Returns a parenthesised, comma-separated list of quoted "\\host" names for an SQL "in"
    ''' clause, or an empty string when the report has no hosts. Unlike LoadReportFolders, rows of
    ''' every Enum Object Type for the report are used.
    ''' </summary>
    Private Function BuildServerFilter(ByRef reportName As String) As String
        Dim connection As Object
        Dim recordset As Object
        Dim hostName As String
        Dim serverList As String = ""
        Dim hasServers As Boolean

        connection = Nothing
        recordset = Nothing
        connection = CreateObject("ADODB.Connection")

        If mGlob.OpenConnection(connection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")) Then
            recordset = CreateObject("ADODB.Recordset")
            If mGlob.OpenRecordSet(recordset, "Select * from [tblHostsListForObjectEnum] where [Report Name] = " & mGlob.Quotes(reportName), connection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly) Then
                Do Until recordset.EOF
                    hostName = CStr(recordset("Host Name").Value)
                    ' Strips the domain prefix the same way LoadReportFolders does, so the names
                    ' match the ServerName column of tblShares.
                    If Not InStr(hostName, "\") = 0 Then
                        hostName = Mid(hostName, InStr(hostName, "\") + 1)
                    End If
                    ' Each host becomes "\\host" passed through mGlob.Quotes, followed by
                    ' a comma.
                    serverList = serverList & mGlob.Quotes("\\" & hostName) & ","
                    recordset.MoveNext()
                Loop
                mGlob.CloseRecordset(recordset, True)
            End If
            mGlob.CloseConnection(connection)
        End If
        hasServers = Not Len(serverList) = 0

        ' Worked example: hosts "CORP\FS01" and "FS02" give Quotes("\\FS01") & "," &
        ' Quotes("\\FS02") & ",". The trailing comma is then dropped and the result is wrapped as
        ' "(...)".
        If hasServers Then
            serverList = "(" & Strings.Left(serverList, Len(serverList) - 1) & ")"
        End If

        BuildServerFilter = serverList

    End Function


    ''' <summary>
    ''' Rebuilds the summary grid's columns. There are seven columns when the User/Group column is
    ''' wanted and six when only _isPasswordSet is true. If neither flag is set, ColumnCount stays
    ''' 0.
    ''' </summary>
    Private Sub ConfigureSummaryColumns()

        With Me.grdSummary
            .ColumnCount = 0
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            If _includeUserGroupColumn Then
                .ColumnCount = 7
                .Columns.Item(0).HeaderText = "Report Name"
                .Columns.Item(1).HeaderText = "User/Group" & vbCrLf & "Accounts"
                .Columns.Item(2).HeaderText = "Shared Folders"
                .Columns.Item(3).HeaderText = "Export As"
                .Columns.Item(4).HeaderText = "Export Folder" & vbCrLf & "(Export Path\Task Name)"
                .Columns.Item(5).HeaderText = "Printer"
                .Columns.Item(6).HeaderText = "E-mail"
            ElseIf _isPasswordSet Then
                .ColumnCount = 6
                .Columns.Item(0).HeaderText = "Report Name"
                .Columns.Item(1).HeaderText = "Shared Folders"
                .Columns.Item(2).HeaderText = "Export As"
                .Columns.Item(3).HeaderText = "Export Folder" & vbCrLf & "(Export Path\Task Name)"
                .Columns.Item(4).HeaderText = "Printer"
                .Columns.Item(5).HeaderText = "E-mail"
            End If
        End With
    End Sub


    ''' <summary>
    ''' Adds one summary row for a report node using the export, print and e-mail settings in
    ''' _availableItems. Columns are rebuilt first, so the cell indexes below follow the layout
    ''' ConfigureSummaryColumns picks.
    ''' </summary>
    Private Sub AddSummaryRow(ByRef summaryGrid As DataGridView, ByRef reportNode As TreeNode)
        ConfigureSummaryColumns()

        Dim columnOffset As Short
        Dim totalWidth As Single
        Dim exportFolder As String
        ' Joins path and task name with exactly one backslash: "C:\Exports" gives
        ' "C:\Exports\Task", and "C:\Exports\" gives the same result.
        If Strings.Right(_availableItems.ExportPath, 1) <> "\" Then
            exportFolder = _availableItems.ExportPath & "\" & Trim(TxtTaskName.Text)
        Else
            exportFolder = _availableItems.ExportPath & Trim(TxtTaskName.Text)
        End If

        totalWidth = 0.0F
        summaryGrid.RowCount = summaryGrid.RowCount + 1
        lblCaption.Height = 15
        lblCaption.Width = summaryGrid.Columns.Item(0).Width
        lblCaption.Text = reportNode.Text
        summaryGrid.Rows.Item(summaryGrid.RowCount - 1).Cells(0).Value = reportNode.Text

        ' Cell 1 is a link-styled "Click here to view" entry. It is the User/Group column in the
        ' seven-column layout and the Shared Folders column in the six-column layout.
        summaryGrid.Rows.Item(summaryGrid.RowCount - 1).Cells(1).Value = "Click here to view"
        summaryGrid.Rows.Item(summaryGrid.RowCount - 1).Cells(1).Style.ForeColor = Color.Blue
        summaryGrid.Rows.Item(summaryGrid.RowCount - 1).Cells(1).Style.Font = New System.Drawing.Font(System.Windows.Forms.Control.DefaultFont, System.Drawing.FontStyle.Underline)

        If _includeUserGroupColumn Then
            summaryGrid.Rows.Item(summaryGrid.RowCount - 1).Cells(2).Value = "Click here to view"
            summaryGrid.Rows.Item(summaryGrid.RowCount - 1).Cells(2).Style.ForeColor = Color.Blue
            summaryGrid.Rows.Item(summaryGrid.RowCount - 1).Cells(2).Style.Font = New System.Drawing.Font(System.Windows.Forms.Control.DefaultFont, System.Drawing.FontStyle.Underline)
            ' The offset shifts the later cells one to the right in the seven-column layout:
            ' Export As moves from 2 to 3, Export Folder from 3 to 4 and Printer from 4 to 5.
            columnOffset = 1
        ElseIf _isPasswordSet Then
            columnOffset = 0
        End If

        If _availableItems.ExportReport Then
            lblCaption.Height = 15
            lblCaption.Width = summaryGrid.Columns.Item(3 + columnOffset).Width
            lblCaption.Text = exportFolder
            summaryGrid.Rows.Item(summaryGrid.RowCount - 1).Cells(2 + columnOffset).Value = _availableItems.ExportFormat
            summaryGrid.Rows.Item(summaryGrid.RowCount - 1).Cells(3 + columnOffset).Value = exportFolder
        End If

        If _availableItems.PrintReport Then
            lblCaption.Height = 15
            lblCaption.Width = summaryGrid.Columns.Item(4 + columnOffset).Width
            lblCaption.Text = _availableItems.PrinterName
            summaryGrid.Rows.Item(summaryGrid.RowCount - 1).Cells(4 + columnOffset).Value = _availableItems.PrinterName
        End If

        If _availableItems.EmailReport Then
            lblCaption.Height = 15
            lblCaption.Width = summaryGrid.Columns.Item(4).Width
            ' The e-mail cell is the last column: 6 in the seven-column layout and 5 otherwise.
            If _includeUserGroupColumn Then
                summaryGrid.Rows.Item(summaryGrid.RowCount - 1).Cells(6).Value = _availableItems.SentAddress
            Else
                summaryGrid.Rows.Item(summaryGrid.RowCount - 1).Cells(5).Value = _availableItems.SentAddress
            End If
        End If
        ' The row tag keeps the node name with "Report" removed, e.g. "Report12" becomes "12".
        summaryGrid.Rows.Item(summaryGrid.RowCount - 1).Tag = Replace(reportNode.Name, "Report", "")

    End Sub


    ''' <summary>
    ''' Writes the checked folders of a report to tblSharedFoldersList. Each row takes its level and
    ''' include flag from the collection entry and its domain from the item's ImageKey. An empty
    ''' list returns before the database is touched.
    ''' </summary>
    Private Sub SaveSharedFolders(ByRef folderList As ListView, ByRef reportId As String, ByRef taskName As String, ByRef folderCollection As Collection, ByRef databasePath As String)

        On Error Resume Next

        Dim includeSubFolders As Boolean
        Dim itemIndex As Short, subFolderLevel As Short
        Dim connection As Object
        Dim recordset As Object = Nothing
        Dim folderEntry As SharedFolderOptions
        Dim domainName As String = String.Empty

        If TypeOf folderList Is ListView = False Then Exit Sub
        If folderList.Items.Count = 0 Then Exit Sub

        connection = Nothing
        connection = CreateObject("ADODB.Connection")

        ' mGlob.Zap is given this table, the database and a ReportID filter before any new row is
        ' added for the report.
        mGlob.Zap("tblSharedFoldersList", databasePath, "[ReportID] = " & mGlob.Quotes(reportId))

        If mGlob.OpenConnection(connection, databasePath) Then
            recordset = CreateObject("ADODB.Recordset")

            ' The "1=2" condition returns no rows but gives an updatable recordset with the
            ' table's columns for AddNew.
            If mGlob.OpenRecordSet(recordset, "Select * from [tblSharedFoldersList] where 1=2", connection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic) Then
                Dim folderPath As String
                Dim serverName As String
                For itemIndex = 0 To folderList.Items.Count - 1
                    If folderList.Items.Item(itemIndex).Checked Then
                        folderPath = folderList.Items.Item(itemIndex).Text
                        ' The server is the text between the leading "\\" and the next backslash:
                        ' "\\fs01\data" has its next "\" at position 7, so the length is 4 and the
                        ' result is "fs01".
                        serverName = Mid(folderPath, 3, InStr(3, folderPath, "\") - 3)
                        domainName = folderList.Items.Item(itemIndex).ImageKey
                        ' The collection key is LCase of the item text, matching the key
                        ' AddFolderItem stored.
                        folderEntry = CType(folderCollection.Item(LCase(folderPath)), SharedFolderOptions)
                        includeSubFolders = folderEntry.IncludeSubFolders
                        subFolderLevel = folderEntry.SubFolderLevel
                        recordset.AddNew()
                        recordset("TaskName").Value = taskName
                        recordset("ReportID").Value = reportId
                        recordset("ServerName").Value = serverName
                        recordset("Folder Path").Value = folderPath
                        recordset("Folder Level").Value = subFolderLevel
                        recordset("Include subFolders").Value = includeSubFolders
                        recordset("DomainName").Value = domainName
                        recordset.Update()
                    End If
                Next
                mGlob.CloseRecordset(recordset, True)
            End If
            mGlob.CloseConnection(connection)
        End If

    End Sub


    ''' <summary>
    ''' Double-clicking a non-empty list opens the same editor as the Edit Folder Settings button.
    ''' </summary>
    Private Sub OnEditFolderSettingsRequested(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwFolders.DoubleClick
        If lvwFolders.Items.Count > 0 Then
            EditSelectedFolderSettings(cmdEditFolderSettings, New System.EventArgs())
        End If
    End Sub


End Class

End Namespace
