' Collects the shared folders that the revoke-permission wizard will work on, and loads account
' lists for a server into a grid. Folders reach lvwFolders in three ways: from a text file of UNC
' paths imported by Prepare, from one of two share-selection dialogs, or from rows of the shares
' table for chosen servers. After an enterprise selection, the host names stored for the task are
' read from the database and checked against a status table, and the shared folders are enumerated
' again only when some host has no status row. Every database step branches on the configured back
' end, either an Access file through ADODB or SQL Server through the shared helpers, and opens and
' closes its own connection. The selection handlers share _searchInfo, SelectedServers and
' lvwFolders, so the order in which these are reset and refilled decides what each dialog sees.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ReportScheduling

Namespace NTFSMANAGER

    Partial Public Class frmRevokePermissionWizard
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Filled in by both selection handlers just before a dialog is shown, so each dialog reads
        ''' settings for its own kind of selection.
        ''' </summary>
        Private _searchInfo As New SearchInfo
        Private _lastError As String = String.Empty
        Private WithEvents objStatusUpdater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)
        Private _cancelRequested As Boolean = False
        Private _hasPendingChanges As Boolean = False
        Private _foldersLoaded As Boolean = False
        ''' <summary>
        ''' Prepare reads this to hold back its success message. It is reset to False before each
        ''' file import and each enterprise selection.
        ''' </summary>
        Private _evaluationLimitShown As Boolean = False
        Private _selectedPermissions As New List(Of String)
        Private _basicPermissions As New List(Of String)
        Private _advancedPermissions As New List(Of String)
        Private _commonPermissions As New List(Of String)
        Private _folderIndexMap As New Dictionary(Of Integer, String)
        Private _isPermissionChecked As Boolean = False
        Private _isDenyChecked As Boolean = False
        Private _isCancelled As Boolean = False
        Private _currentStatus As String = String.Empty
        Private _accountSidMap As New Dictionary(Of String, String)
        Private _accountNameMap As New Dictionary(Of String, String)
        Private _indexToNameMap As New Dictionary(Of Integer, String)
        Private _dcOptionValue As Integer = 0
        Private _accountDisplayName As String = String.Empty
        Private _exportFilePath As String = String.Empty
        Private _lastFolderPath As String = String.Empty

        ''' <summary>
        ''' The index must lie inside the list's Items range, or RemoveAt throws.
        ''' </summary>
        Private Sub RemoveListItemAt(ByRef targetList As ListView, ByRef index As Integer)
            targetList.Items.RemoveAt(index)
        End Sub

        ''' <summary>
        ''' The flag is set only after InitializeComponent returns, so it stays False while the
        ''' designer code runs.
        ''' </summary>
        Public Sub New()
            InitializeComponent()
            _isInitialized = True
        End Sub

        ''' <summary>
        ''' The import runs only when a processing dialog exists. Without one, isImported stays
        ''' False and the failure message is shown. Button states are refreshed before either
        ''' message box, so the form is up to date while the box is open.
        ''' </summary>
        Public Sub Prepare()
            Dim isImported As Boolean
            If Not mobjProcessingDialog Is Nothing Then
                mobjProcessingDialog.ShowCancelButton(False)
                mobjProcessingDialog.SetReportDescription("Processing """ & _importFilePath & """. Please wait...")
                isImported = ImportUNCFolderPathListFromFile(_importFilePath)
                mobjProcessingDialog.CloseDialog()
            End If
            UpdateButtonStates()
            If isImported Then
                If Not _evaluationLimitShown Then MsgBox("Imported successfully.", MsgBoxStyle.Information, "NTFS Security Manager")
            Else
                MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            End If
        End Sub

        ''' <summary>
        ''' Reads the file with Input, which returns comma-separated fields, so a line holding
        ''' commas gives several candidates. Each candidate is trimmed and must pass the UNC check
        ''' and exist as a directory or file. Only such candidates are added to lvwFolders together
        ''' with SelectedServers. Returns True when at least one entry was added. An empty file name
        ''' skips all work, and fileNumber then stays 0, so no close is attempted.
        ''' </summary>
        Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
            Dim isImported As Boolean
            Dim fileNumber As Short
            On Error GoTo L1
            Dim line As String = ""
            If Not mGlob.ISEmpty(strFilePathName) Then
                Cursor.Current = Cursors.WaitCursor
                fileNumber = CShort(FreeFile())
                FileOpen(fileNumber, strFilePathName, OpenMode.Input)
                ' Resetting here means a flag left over from an earlier import cannot hide this
                ' import's success message.
                _evaluationLimitShown = False
                Do While Not EOF(fileNumber)
                    Input(fileNumber, line)
                    line = Trim(line)
                    ' Only one trailing backslash is removed, so "\\SRV01\Data\" becomes
                    ' "\\SRV01\Data" and the path matches the form used elsewhere.
                    If Strings.Right(line, 1) = "\" Then
                        line = Mid(line, 1, Len(line) - 1)
                    End If
                    Dim computerName As String
                    Dim flatName As String
                    Dim domainName As String
                    Dim domainInfo As Object
                    Dim domainEntry As String
                    If DomainTreeHelpers.IsValidUNCPath(Trim(line)) Then
                        If Not mobjProcessingDialog Is Nothing Then
                            mobjProcessingDialog.SetReportItemDescription(line)
                        End If
                        computerName = String.Empty
                        domainName = String.Empty
                        flatName = String.Empty
                        domainInfo = Nothing
                        ' The server name is taken from the UNC path and its domain is looked up
                        ' with this window as owner. The DNS-style name and the flat name come
                        ' back by reference.
                        mGlob.GetComputerNameFromUncPath(line, computerName)
                        mGlob.GetComputerDomainName(computerName, Nothing, Nothing, True, Me.Handle.ToInt32(), domainName, flatName, domainInfo)
                        ' The domain entry is built only when both names came back. For example,
                        ' "corp.local" and "CORP" give "Dcorp.local\CORP". Otherwise the folder is
                        ' added with an empty domain entry.
                        If Not mGlob.ISEmpty(domainName) And Not mGlob.ISEmpty(flatName) Then
                            domainEntry = String.Empty
                            domainEntry = "D" & domainName & "\" & flatName
                            If Not Directory.Exists(line) And Not File.Exists(line) Then
                                Continue Do
                            End If
                            AddFolderToList(lvwFolders, line, SelectedServers, domainEntry)
                        Else
                            If Not Directory.Exists(line) And Not File.Exists(line) Then
                                Continue Do
                            End If
                            AddFolderToList(lvwFolders, line, SelectedServers, "")
                        End If
                        ' Set once for each entry actually added, because missing paths skip this
                        ' line through Continue Do.
                        isImported = True
                    End If
                Loop
            End If
' Reached after a normal finish and also by Resume from the handler, so the file is closed and the
' cursor restored in both cases.
L0:
            If fileNumber <> 0 Then
                FileClose(fileNumber)
            End If
            Cursor.Current = Cursors.Default
            ImportUNCFolderPathListFromFile = isImported
            Exit Function
' Any runtime error is logged and the result forced to False, even if some folders had already
' been added to the list before the error.
L1:
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "ImportUNCFolderPathListFromFile")
            isImported = False
            Resume L0
        End Function

        ''' <summary>
        ''' Adds to hostNames the host names that tblHostsListForObjectEnum stores for the task,
        ''' read from the "Power Search" database. Empty names and names already in the list are
        ''' skipped, so repeated calls do not create duplicates. If the connection or recordset
        ''' cannot be opened, the list is left unchanged.
        ''' </summary>
        Private Sub LoadTaskHostNames(ByVal taskName As String, ByRef hostNames As List(Of String))
            Dim isConnected As Boolean
            Dim connection As Object = Nothing
            Dim recordset As Object = Nothing
            isConnected = False
            Dim isOpened As Boolean = False
            Dim tablePrefix As String = String.Empty
            Dim hostName As String
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                connection = CreateObject("ADODB.Connection")
                isConnected = mGlob.OpenConnection(connection, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' For SQL Server the table name takes a prefix from the data handler. The Access
                ' file uses the bare table name.
                isConnected = mGlob.OpenDBConnectionEx(connection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
                tablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
            End If
            If isConnected Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    recordset = CreateObject("ADODB.Recordset")
                    ' A forward-only, read-only cursor is enough because the rows are read once,
                    ' in order.
                    isOpened = mGlob.OpenRecordSet(recordset, "Select * from tblHostsListForObjectEnum where [TaskName] = " & mGlob.Quotes(taskName), connection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    isOpened = mGlob.OpenRecordsetEx(connection, recordset, "Select * from [" & tablePrefix & "tblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(taskName))
                End If
                If isOpened Then
                    Do While Not recordset.eof
                        hostName = String.Empty
                        hostName = recordset("Host Name").value
                        If Not mGlob.ISEmpty(hostName) Then
                            If Not hostNames.Contains(hostName) Then hostNames.Add(hostName)
                        End If
                        recordset.MoveNext()
                    Loop
                    ' The recordset and connection must be closed with the helper that matches the
                    ' back end that opened them.
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(recordset, True)
                    Else
                        mGlob.CloseRecordsetEx(recordset)
                    End If
                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(connection)
                Else
                    mGlob.CloseDBConnectionEx(connection)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns True as soon as one host lacks a tblStatus row for the report. The report name
        ''' is the text after the first hyphen: "Reports-Enumeration-Shares" gives
        ''' "Enumeration-Shares". With no hyphen InStr returns 0, so Mid starts at 1 and the whole
        ''' name is kept. An empty host list returns False.
        ''' </summary>
        Private Function AnyHostMissingStatus(ByRef hostNames As List(Of String), ByRef enumerationName As String, ByRef databaseName As String, ByVal tablePrefix As String) As Boolean
            Dim isMissing As Boolean
            Dim hostName As String
            Dim query As String = String.Empty
            isMissing = False
            Dim reportName As String = Mid(enumerationName, InStr(enumerationName, "-") + 1)
            If hostNames.Count > 0 Then
                ' The Access database has no table prefix, so the prefix is dropped whatever the
                ' caller passed.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then tablePrefix = String.Empty
                For Each host As String In hostNames
                    ' "CORP\SRV01" gives "SRV01". Without a backslash the whole name is kept.
                    If InStr(host, "\") <> 0 Then
                        hostName = Mid(host, InStr(host, "\") + 1)
                    Else
                        hostName = host
                    End If
                    ' The Src column holds the server in "\\SRV01" form, so the prefix is added to
                    ' the bare host name.
                    query = "Select * from [" & tablePrefix & "tblStatus]where [Src] = " & mGlob.Quotes("\\" & hostName) & "  And [ReportName] = " & mGlob.Quotes(reportName)
                    If Not mGlob.HasData(query, databaseName) Then
                        isMissing = True
                        Exit For
                    End If
                Next
            End If
            Return isMissing
        End Function

        ''' <summary>
        ''' Adds the stored shares of the given servers to lvwFolders with SelectedServers. Under On
        ''' Error Resume Next, a failing statement is skipped and the next one runs.
        ''' </summary>
        Private Sub LoadSharesForServers(ByRef targetList As ListView, ByRef databaseName As String, ByRef folders As Collection, ByVal serverNames As List(Of String), ByVal tablePrefix As String)
            On Error Resume Next
            Dim connection As Object = Nothing
            Dim recordset As Object = Nothing
            Dim serverName As String
            Dim serverList As String = ""
            If Not serverNames Is Nothing Then
                If serverNames.Count > 0 Then
                    For Each server As String In serverNames
                        serverName = server
                        ' A name such as "CORP\SRV01" is reduced to "SRV01" before the "\\" prefix
                        ' is added.
                        If InStr(serverName, "\") <> 0 Then
                            serverName = Mid(serverName, InStr(serverName, "\") + 1)
                        End If
                        serverList = serverList & mGlob.Quotes("\\" & serverName) & ","
                    Next
                End If
            End If
            ' With no servers nothing is queried. For "CORP\SRV01" and "SRV02", dropping the
            ' trailing comma and adding the parentheses gives ("\\SRV01","\\SRV02"), in whatever
            ' quoting mGlob.Quotes applies.
            If Len(serverList) <> 0 Then
                serverList = "(" & Strings.Left(serverList, Len(serverList) - 1) & ")"
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    connection = CreateObject("ADODB.Connection")
                    If mGlob.OpenConnection(connection, databaseName) Then
                        recordset = CreateObject("ADODB.Recordset")
                        If mGlob.OpenRecordSet(recordset, "Select * from [tblShares] where [ServerName] in " & serverList, connection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly) Then
                            Do While Not recordset.EOF
                                ' Each row supplies the share path and its domain name for the
                                ' list entry.
                                AddFolderToList(lvwFolders, recordset("Share Path").Value, SelectedServers, recordset("DomainName").value)
                                recordset.MoveNext()
                            Loop
                            mGlob.CloseRecordset(recordset, True)
                        End If
                        mGlob.CloseConnection(connection)
                    End If
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    If mGlob.OpenDBConnectionEx(connection, databaseName) Then
                        If mGlob.OpenRecordsetEx(connection, recordset, "Select * from [" & tablePrefix & "tblShares] where [ServerName] in " & serverList) Then
                            Do While Not recordset.EOF
                                AddFolderToList(lvwFolders, recordset("Share Path").Value, SelectedServers, recordset("DomainName").value)
                                recordset.MoveNext()
                            Loop
                            mGlob.CloseRecordsetEx(recordset)
                        End If
                        mGlob.CloseDBConnectionEx(connection)
                    End If
                End If
            End If
            ' The first item is selected afterwards, even if it was already in the list before
            ' this call.
            If lvwFolders.Items.Count > 0 Then
                lvwFolders.Items(0).Selected = True
            End If
        End Sub

        ''' <summary>
        ''' Sets up _searchInfo and shows the shared-folder selection form. Cancel discards the form
        ''' instance and leaves the folder list as it was. After OK, the tree's checked shares are
        ''' gathered. Unless the input came from the program, the report number decides which
        ''' routine checks enumeration status.
        ''' </summary>
        Private Sub OnSelectEnterpriseClick(ByVal sender As Object, ByVal e As EventArgs) Handles AddServer.Click
            On Error Resume Next
            Dim isFirstSelection As Boolean
            Dim result As DialogResult = Nothing
            mGlob.IsInputAlreadyGiven = True
            _searchInfo.IsPermissionsReport = True
            _evaluationLimitShown = False
            _searchInfo.ReportID = _managerSelectionInfo.ReportKey
            _searchInfo.EnableApplyToOption = False
            _searchInfo.OperationMode = True
            _searchInfo.ReportName = _managerSelectionInfo.ReportKey
            _searchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
            ' For these report keys the enumeration object type is "1". Every other key gets "2".
            If _managerSelectionInfo.ReportKey = "Report213" Or _managerSelectionInfo.ReportKey = "Report222" Or _managerSelectionInfo.ReportKey = "Report211" Or _managerSelectionInfo.ReportKey = "Report213" Or _managerSelectionInfo.ReportKey = "Report214" Then
                _searchInfo.EnumObjectType = CStr(1)
            Else
                _searchInfo.EnumObjectType = CStr(2)
            End If
            My.Forms.ShareSelectionForm.gobjReportInfo = _searchInfo
            result = My.Forms.ShareSelectionForm.ShowDialog()
            If result = DialogResult.Cancel Then
                ' Setting the My.Forms default instance to Nothing means the next access builds a
                ' fresh form instead of reusing this dialog's state.
                My.Forms.ShareSelectionForm = Nothing
                Exit Sub
            End If
            isFirstSelection = False
            ' The selection counts as the first one when no servers were chosen before this
            ' dialog.
            If SelectedServers.Count = 0 Then
                isFirstSelection = True
            Else
                isFirstSelection = False
            End If
            CollectSelectedShares(My.Forms.ShareSelectionForm.tvwEnterprise, False, isFirstSelection)
            My.Forms.ShareSelectionForm = Nothing
            If Not IsInputFromProgram Then
                ' Reports 222 to 225 read hosts by the task's own name. Other keys go through the
                ' server route, which acts only below 220.
                If _managerSelectionInfo.ReportKey = "Report222" Or _managerSelectionInfo.ReportKey = "Report223" Or _managerSelectionInfo.ReportKey = "Report224" Or _managerSelectionInfo.ReportKey = "Report225" Then
                    ProcessSpecicUserShareInput()
                Else
                    ProcessServerShareInput()
                End If
            End If
            ' Cancel stays enabled while the list holds items or any shared folder in it is
            ' selected. Clear needs at least one item.
            cmdCancel.Enabled = lvwFolders.Items.Count > 0 Or DomainTreeHelpers.IsAnySharedFolderSelectedInListview(lvwFolders)
            ClearButton.Enabled = lvwFolders.Items.Count > 0
        End Sub

        ''' <summary>
        ''' Shows the share-folder dialog bound to lvwFolders. On OK, SelectedServers is replaced by
        ''' the dialog's collection and the list is cleared before gathering, so isFirstSelection
        ''' reflects the new collection. On Cancel, gathering runs with the second argument True and
        ''' the count taken before the replacement, so isFirstSelection reflects the earlier
        ''' selection.
        ''' </summary>
        Private Sub OnSelectSharesClick(ByVal sender As Object, ByVal e As EventArgs)
            Dim isFirstSelection As Boolean = False
            Dim result As DialogResult = Nothing
            On Error Resume Next
            _searchInfo.IsPermissionsReport = True
            _searchInfo.IsSearchReport = True
            _searchInfo.ReportID = REPORT_ID
            _searchInfo.EnableApplyToOption = False
            _searchInfo.OperationMode = True
            _searchInfo.ReportName = REPORT_ID
            _searchInfo.IsSearchLoaded = IsSearchLoaded
            _searchInfo.ReferenceListView = lvwFolders
            ' A loaded saved search passes its name as both the temporary and the search report
            ' name. Otherwise only the temporary name is set.
            If IsSearchLoaded Then
                _searchInfo.TempReportName = SearchReportName
                _searchInfo.SearchReportName = SearchReportName
            Else
                _searchInfo.TempReportName = TempReportName
            End If
            _searchInfo.EnumObjectType = "Reports-Enumeration-Shares"
            _searchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
            Dim shareSelection As New frmShareFolderSelection
            shareSelection.OBJReportInfo = _searchInfo
            result = shareSelection.ShowDialog()
            If result = DialogResult.OK Then
                SelectedServers = shareSelection.colSharedFoldersInfo
                lvwFolders.Items.Clear()
                If SelectedServers.Count = 0 Then
                    isFirstSelection = True
                Else
                    isFirstSelection = False
                End If
                CollectSelectedShares(shareSelection.ShareTreeView, False, isFirstSelection)
            ElseIf result = DialogResult.Cancel Then
                If SelectedServers.Count = 0 Then
                    isFirstSelection = True
                Else
                    isFirstSelection = False
                End If
                CollectSelectedShares(shareSelection.ShareTreeView, True, isFirstSelection)
                SelectedServers = shareSelection.colSharedFoldersInfo
            End If
        End Sub

        ''' <summary>
        ''' REPORT_ID must be "Report" followed by a number in Short range, or CShort throws.
        ''' "Report213" gives 213, which is below 220, so the work runs. Numbers from 220 up do
        ''' nothing here.
        ''' </summary>
        Public Sub ProcessServerShareInput()
            Dim reportNumber As Short = CShort(Replace(REPORT_ID, "Report", ""))
            Dim hostNames As List(Of String)
            If reportNumber < 220 Then
                hostNames = New List(Of String)
                LoadTaskHostNames(REPORT_ID, hostNames)
                Cursor.Current = Cursors.WaitCursor
                ' IIf evaluates both database-name calls before choosing the Access or SQL Server
                ' name. Shared folders are enumerated only when some host has no status row, which
                ' saves a rescan once every host has one.
                If AnyHostMissingStatus(hostNames, "Reports-Enumeration-Shares", IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupHelpers.GObj_DataHandler.GetTableResName("Enumerator")) Then EnumerateSharedFolders(hostNames)
                UpdateButtonStates()
                cmdCancel.Enabled = lvwFolders.Items.Count > 0 Or DomainTreeHelpers.IsAnySharedFolderSelectedInListview(lvwFolders)
                Cursor.Current = Cursors.Default
            End If
        End Sub

        ''' <summary>
        ''' Acts only for report numbers above 220. Report 220 itself is handled neither here nor in
        ''' ProcessServerShareInput. Host names are read under the temporary report name, or under
        ''' the saved search's name when a search is loaded.
        ''' </summary>
        Public Sub ProcessSpecicUserShareInput()
            Dim reportNumber As Short
            Dim hostNames As List(Of String)
            ' Creates the collection if it is missing, so later code that reads SelectedServers
            ' does not meet Nothing.
            If SelectedServers Is Nothing Then SelectedServers = New Collection
            reportNumber = CShort(Replace(REPORT_ID, "Report", ""))
            If reportNumber > 220 Then
                hostNames = New List(Of String)
                If Not IsSearchLoaded Then
                    LoadTaskHostNames(TempReportName, hostNames)
                Else
                    LoadTaskHostNames(SearchReportName, hostNames)
                End If
                Cursor.Current = Cursors.WaitCursor
                If AnyHostMissingStatus(hostNames, "Reports-Enumeration-Shares", IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupHelpers.GObj_DataHandler.GetTableResName("Enumerator")) Then EnumerateSharedFolders(hostNames)
                UpdateButtonStates()
                cmdCancel.Enabled = lvwFolders.Items.Count > 0 Or DomainTreeHelpers.IsAnySharedFolderSelectedInListview(lvwFolders)
                Cursor.Current = Cursors.Default
            End If
        End Sub

        ''' <summary>
        ''' Fills the grid with the accounts stored for one server, followed by the rows of dcQuery.
        ''' strFilter is placed raw inside the IN list, so it must already be a formatted,
        ''' comma-separated list of account types. Only the filtered query orders rows by account
        ''' name.
        ''' </summary>
        Public Sub LoadAllAccountsListToListView(ByVal dcQuery As String, ByRef objgrdview As DataGridView, ByRef ServerName As String, ByRef strFilter As String, ByRef strDBName As String)
            On Error Resume Next
            Dim accountsAdapter, dcAdapter As OleDbDataAdapter
            Dim oleConn As OleDbConnection
            Dim sqlConn As SqlConnection
            Dim resultSet As DataSet
            Dim sqlAccountsAdapter, sqlDcAdapter As SqlDataAdapter
            Dim query As String = String.Empty
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                If mGlob.ISEmpty(strFilter) Then
                    query = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]  = " & mGlob.Quotes("\\" & ServerName)
                Else
                    query = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]  = " & mGlob.Quotes("\\" & ServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
                End If
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If mGlob.ISEmpty(strFilter) Then
                    ' On SQL Server the table is named with the database given in strDBName. With
                    ' Access, strDBName is instead the file that the OLE DB connection opens.
                    query = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] = " & mGlob.Quotes("\\" & ServerName)
                Else
                    query = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] = " & mGlob.Quotes("\\" & ServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
                End If
            End If
            oleConn = Nothing
            accountsAdapter = Nothing
            dcAdapter = Nothing
            sqlConn = Nothing
            ' Clearing the binding first means the grid stays empty when the connection cannot be
            ' opened.
            objgrdview.DataSource = Nothing
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                If DomainTreeHelpers.OpenOLEDBConnection(oleConn, strDBName) Then
                    accountsAdapter = New OleDbDataAdapter(query, oleConn)
                    dcAdapter = New OleDbDataAdapter(dcQuery, oleConn)
                    resultSet = New DataSet
                    ' Both adapters fill the same "ResultTable", so the dcQuery rows are appended
                    ' after the account rows and any new columns are added to that one table.
                    accountsAdapter.Fill(resultSet, "ResultTable")
                    dcAdapter.Fill(resultSet, "ResultTable")
                    objgrdview.DataSource = resultSet.Tables("ResultTable")
                End If
                DomainTreeHelpers.CloseOLEDBConnection(oleConn)
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' The SQL connection is opened with an empty name, and the database is reached
                ' through the qualified table names in the queries.
                If mGlob.OpenSQLConnection(sqlConn, "") Then
                    sqlAccountsAdapter = New SqlDataAdapter(query, sqlConn)
                    sqlDcAdapter = New SqlDataAdapter(dcQuery, sqlConn)
                    resultSet = New DataSet
                    sqlAccountsAdapter.Fill(resultSet, "ResultTable")
                    sqlDcAdapter.Fill(resultSet, "ResultTable")
                    objgrdview.DataSource = resultSet.Tables("ResultTable")
                    sqlAccountsAdapter = Nothing
                End If
                mGlob.CloseSQLConnection(sqlConn, False)
            End If
        End Sub

    End Class

End Namespace
