' Lets the report wizard pick shared folders and accounts, reading Access (MDB) or SQL Server data
' depending on ADConnectionManager.BackEndDatabase. The share dialogs fill _searchInfo and show a
' selection form, and CollectSelectedShares turns the result into rows of lvwFolders and
' _collectedFolders. ProcessServerShareInput or ProcessSpecicUserShareInput then loads the
' report's host names and asks HasServersWithoutStatus whether any host lacks a tblStatus row; if
' one does, CollectSharesForHosts runs for the whole list. The account methods fill a DataGridView
' from the all-accounts table, filtered by server and by a quoted account-type list such as the
' one BuildAccountTypeFilter builds.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports NTFSManagerAnalyser.BuiltinReportDescription
Imports NTFSManagerCommon
Imports Pelvera.NTFSManager.Common
Imports Pelvera.Windows.Management
Imports Pelvera.DirectoryServices
Imports Pelvera.NTFSManager.Analyser
Imports NTFSMANAGER.b
Namespace NTFSMANAGER
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True at the first server with no tblStatus row for this report, and False for an
    ''' empty list or when every server has a row. The list is only read, even though it is passed
    ''' ByRef.
    ''' </summary>
    Private Function HasServersWithoutStatus(ByRef Servernames As List(Of String), ByRef DbName As String, ByRef RealdbName As String, ByVal strDBName As String) As Boolean

        Dim Servername As String
        Dim Sql As String = String.Empty
        HasServersWithoutStatus = False
        ' The report name is the text after the first "-": "Reports-Enumeration-Shares" gives
        ' "Enumeration-Shares". With no "-", InStr returns 0 and Mid starts at 1, so the whole
        ' name is used.
        Dim strReportName As String = Mid(DbName, InStr(DbName, "-") + 1)
        If (Servernames.Count > 0) Then
            ' MDB tables carry no prefix, so the table becomes [tblStatus]; on SQL it is
            ' [<prefix>tblStatus]. strDBName is ByVal, so the caller's value is unchanged.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                strDBName = String.Empty
            End If
            For Each strServer As String In Servernames
                ' "DOMAIN\SRV01" becomes "SRV01" (text after the first backslash). Without a
                ' backslash, the whole name is kept.
                If InStr(strServer, "\") <> 0 Then
                    Servername = Mid(strServer, InStr(strServer, "\") + 1)
                Else
                    Servername = strServer
                End If
                ' For "DOMAIN\SRV01" the Src value compared is Quotes("\\SRV01"), so status rows
                ' are keyed by UNC-style host names.
                Sql = "Select * from [" & strDBName & "tblStatus]where [Src] = " & Quotes("\\" & Servername) & _
                        "  And [ReportName] = " & Quotes(strReportName)
                ' HasData runs the query against RealdbName, the MDB file or SQL database chosen
                ' by the caller.
                If Not HasData(Sql, RealdbName) Then
                    HasServersWithoutStatus = True
                    ' Stops at the first missing status; the caller only needs to know whether any
                    ' server is missing one.
                    Exit For
                End If
            Next
        End If

    End Function

    ''' <summary>
    ''' Reads every tblShares row whose ServerName is in the given list and passes each share path
    ''' and domain to AddFolderItem. That adds them to lvwFolders and _collectedFolders.
    ''' </summary>
    Private Sub LoadSharesIntoListView(ByRef objShareLV As ListView, ByRef DbName As String, ByRef colObjectselection As Collection, ByVal ServernamesString As List(Of String), ByVal strDBName As String)
        ' Errors do not leave this method; each failing statement is skipped and execution goes on
        ' with the next one.
        On Error Resume Next
        Dim rsObjects As Object = Nothing
        Dim rsDb As Object = Nothing
        Dim Servername As String
        Dim strAddCondition As String = ""

        If ServernamesString IsNot Nothing Then
            If (ServernamesString.Count > 0) Then
                For Each strCurrentServer As String In ServernamesString
                    Servername = strCurrentServer
                    If InStr(Servername, "\") <> 0 Then
                        Servername = Mid(Servername, InStr(Servername, "\") + 1)
                    End If
                    ' Two servers "D\A" and "B" yield Quotes("\\A") & "," & Quotes("\\B") & ",",
                    ' and the next step turns this into an IN list.
                    strAddCondition += Quotes("\\" & Servername) & ","
                Next
            End If
        End If

        ' A Nothing or empty server list builds no query, so only the first-row selection below
        ' runs.
        If Not Len(strAddCondition) = 0 Then
            ' Drops the trailing comma and adds parentheses, giving "(x,y)" for use after "in".
            strAddCondition = "(" & Strings.Left(strAddCondition, Len(strAddCondition) - 1) & ")"
            ' The MDB path uses late-bound ADODB objects with a forward-only, read-only cursor,
            ' since rows are read once in order.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                rsObjects = CreateObject("ADODB.Connection")
                If OpenConnection(rsObjects, DbName) Then
                    rsDb = CreateObject("ADODB.Recordset")
                    If OpenRecordSet(rsDb, "Select * from [tblShares] where [ServerName] in " & strAddCondition, _
                        rsObjects, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) Then
                        Do
                            ' EOF is tested before each read, so an empty result adds nothing.
                            If rsDb.EOF Then Exit Do
                            AddFolderItem(lvwFolders, rsDb("Share Path").Value, _collectedFolders, rsDb("DomainName").value)
                            rsDb.MoveNext()
                        Loop
                        ' The recordset is closed before its connection is closed.
                        CloseRecordset(rsDb, True)
                    End If
                    CloseConnection(rsObjects)
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' The SQL path uses the Ex helpers, and the table name carries the strDBName
                ' prefix.
                If OpenDBConnectionEx(rsObjects, DbName) Then
                    If OpenRecordsetEx(rsObjects, rsDb, "Select * from [" & strDBName & "tblShares] where [ServerName] in " & strAddCondition) Then
                        Do
                            If rsDb.EOF Then Exit Do
                            AddFolderItem(lvwFolders, rsDb("Share Path").Value, _collectedFolders, rsDb("DomainName").value)
                            rsDb.MoveNext()
                        Loop
                        CloseRecordsetEx(rsDb)
                    End If
                    CloseDBConnectionEx(rsObjects)
                End If
            End If

        End If
        ' Selects the first row whenever the list has any rows, including rows that were there
        ' before this call.
        If (lvwFolders.Items.Count > 0) Then
            lvwFolders.Items(0).Selected = True
        End If

    End Sub

    ''' <summary>
    ''' Handles AddServer.Click. It sets _searchInfo up for a shared-folder permissions selection,
    ''' shows ShareSelectionForm as a modal dialog, then collects the chosen shares and loads data
    ''' for the report.
    ''' </summary>
    Private Sub OnSelectEnterpriseSharesClick(sender As System.Object, e As System.EventArgs) Handles AddServer.Click
        On Error Resume Next

        Dim boolAllSharesSelection As Boolean
        Dim RetVal As Windows.Forms.DialogResult
        RetVal = New DialogResult
        IsInputAlreadyGiven = True
        _searchInfo.IsPermissionsReport = True
        _searchInfo.ReportID = _builtinReportSelection.ReportKey
        _searchInfo.EnableApplyToOption = False
        _searchInfo.OperationMode = True
        _searchInfo.ReportName = _builtinReportSelection.ReportKey
        _searchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
        ' Report211, Report213, Report214 and Report222 use object type "1"; every other report
        ' key uses "2".
        If _builtinReportSelection.ReportKey = "Report213" Or _builtinReportSelection.ReportKey = "Report222" Or _builtinReportSelection.ReportKey = "Report211" Or _
                        _builtinReportSelection.ReportKey = "Report213" Or _builtinReportSelection.ReportKey = "Report214" Then
            _searchInfo.EnumObjectType = CStr(1)
        Else
            _searchInfo.EnumObjectType = CStr(2)
        End If
        ShareSelectionForm.gobjReportInfo = _searchInfo
        RetVal = ShareSelectionForm.ShowDialog

        ' On Cancel the form reference is dropped and nothing is collected or re-enabled.
        If RetVal = Windows.Forms.DialogResult.Cancel Then
            ShareSelectionForm = Nothing
            Exit Sub
        End If
        boolAllSharesSelection = False
        ' An empty _collectedFolders collection is passed to CollectSelectedShares as an
        ' all-shares selection.
        If _collectedFolders.Count = 0 Then
            boolAllSharesSelection = True
        Else
            boolAllSharesSelection = False
        End If
        CollectSelectedShares(ShareSelectionForm.tvwEnterprise, False, boolAllSharesSelection)
        ShareSelectionForm = Nothing
        ' Skipped when IsInputFromProgram is set, so host loading runs only for interactive input.
        If Not IsInputFromProgram Then
            ' Reports 222–225 go to the user-share path; all others go to the server-share path.
            ' Each path checks the report number again, and a number of exactly 220 runs neither
            ' body.
            If _builtinReportSelection.ReportKey = "Report222" Or _builtinReportSelection.ReportKey = "Report223" Or _builtinReportSelection.ReportKey = "Report224" Or _builtinReportSelection.ReportKey = "Report225" Then

                ProcessSpecicUserShareInput()
            Else
                ProcessServerShareInput()
            End If

        End If
        ' Cancel is enabled when the list has rows or a shared folder in it is selected.
        Me.cmdCancel.Enabled = (Me.lvwFolders.Items.Count > 0 Or IsAnySharedFolderSelectedInListview(Me.lvwFolders))

        Me._cmdSaveReport.Enabled = lvwFolders.Items.Count > 0
        UpdateButtonStates()

    End Sub

    ''' <summary>
    ''' Opens a new frmShareFolderSelection for the current REPORT_ID, passing lvwFolders as the
    ''' reference list and the search-or-temporary report name. The dialog's collection and tree are
    ''' then copied back on OK and on Cancel.
    ''' </summary>
    Private Sub OnBrowseSharesClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim boolAllSharesSelection As Boolean = False
        Dim RetVal As Windows.Forms.DialogResult
        RetVal = New System.Windows.Forms.DialogResult

        On Error Resume Next
        _searchInfo.IsPermissionsReport = True
        _searchInfo.IsSearchReport = True
        _searchInfo.ReportID = REPORT_ID
        _searchInfo.EnableApplyToOption = False
        _searchInfo.OperationMode = True
        _searchInfo.ReportName = REPORT_ID
        _searchInfo.IsSearchLoaded = Me.IsSearchLoaded
        _searchInfo.ReferenceListView = Me.lvwFolders
        ' A loaded search sends SearchReportName both as the temporary name and as the search
        ' name; otherwise only TempReportName is set.
        If IsSearchLoaded Then
            _searchInfo.TempReportName = SearchReportName
            _searchInfo.SearchReportName = SearchReportName
        Else
            _searchInfo.TempReportName = TempReportName
        End If
        _searchInfo.EnumObjectType = "Reports-Enumeration-Shares"
        _searchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection

        Dim frmShareFolders As New frmShareFolderSelection
        frmShareFolders.OBJReportInfo = _searchInfo
        RetVal = frmShareFolders.ShowDialog
        ' On OK the dialog's collection replaces _collectedFolders and the list is cleared. The
        ' all-shares flag therefore reflects the new selection.
        If RetVal = Windows.Forms.DialogResult.OK Then
            _collectedFolders = frmShareFolders.colSharedFoldersInfo
            lvwFolders.Items.Clear()
            If _collectedFolders.Count = 0 Then
                boolAllSharesSelection = True
            Else
                boolAllSharesSelection = False
            End If
            CollectSelectedShares(frmShareFolders.ShareTreeView, False, boolAllSharesSelection)
        ElseIf RetVal = Windows.Forms.DialogResult.Cancel Then
            If _collectedFolders.Count = 0 Then
                boolAllSharesSelection = True
            Else
                boolAllSharesSelection = False
            End If
            CollectSelectedShares(frmShareFolders.ShareTreeView, True, boolAllSharesSelection)
            _collectedFolders = frmShareFolders.colSharedFoldersInfo
        End If
    End Sub

    Public Sub ProcessServerShareInput()
        ' REPORT_ID must be "Report" followed by a number that fits a Short: "Report213" gives
        ' 213.
        Dim intReportId As Short = CShort(Replace(REPORT_ID, "Report", ""))
        ' Acts only for report numbers below 220.
        If intReportId < 220 Then

            Dim servernames As New List(Of String)
            LoadHostNamesFromDatabase(REPORT_ID, servernames)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' The database argument is the MDB file name or the single SQL database name for
            ' "Enumerator", and the table prefix comes from GetTableResName. Shares are collected
            ' again only if some host has no status row.
            If HasServersWithoutStatus(servernames, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), GObj_DataHandler.GetTableResName("Enumerator")) Then
                CollectSharesForHosts(servernames)
            End If

            UpdateButtonStates()
            Me.cmdCancel.Enabled = (Me.lvwFolders.Items.Count > 0 Or IsAnySharedFolderSelectedInListview(Me.lvwFolders))
            ' Restores the cursor that was switched to the wait cursor before the status check.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Counterpart of ProcessServerShareInput for report numbers above 220. It makes sure
    ''' _collectedFolders exists and loads host names under the temporary or the search report name.
    ''' </summary>
    Public Sub ProcessSpecicUserShareInput()
        If _collectedFolders Is Nothing Then
            _collectedFolders = New Collection
        End If
        Dim intReportId As Short = CShort(Replace(REPORT_ID, "Report", ""))

        If intReportId > 220 Then

            Dim strReportName As String
            Dim servernames As New List(Of String)
            ' Host names are read under the name the report is stored with: TempReportName for a
            ' new search, SearchReportName for a loaded one.
            If Not IsSearchLoaded Then
                strReportName = TempReportName
                LoadHostNamesFromDatabase(strReportName, servernames)
            Else
                strReportName = SearchReportName
                LoadHostNamesFromDatabase(strReportName, servernames)
            End If
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            If HasServersWithoutStatus(servernames, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), GObj_DataHandler.GetTableResName("Enumerator")) Then
                CollectSharesForHosts(servernames)


            End If

            UpdateButtonStates()
            Me.cmdCancel.Enabled = (Me.lvwFolders.Items.Count > 0 Or IsAnySharedFolderSelectedInListview(Me.lvwFolders))
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Exit Sub
        End If

    End Sub


    ''' <summary>
    ''' Binds the grid to one server's accounts, then appends the rows returned by dcQuery to the
    ''' same table.
    ''' </summary>
    Public Sub LoadAllAccountsListToListView(ByVal dcQuery As String, ByRef objgrdview As System.Windows.Forms.DataGridView, ByRef ServerName As String, ByRef strFilter As String, ByRef strDBName As String)
        On Error Resume Next

        Dim DbDataAdpt As OleDbDataAdapter
        Dim objADDtAdp As OleDbDataAdapter
        Dim DbConn As OleDbConnection
        Dim ObjDb As SqlConnection
        Dim Objdtset As DataSet
        Dim MsSqlDtAdpt As SqlDataAdapter
        Dim MsSqlDtAdptforListview As SqlDataAdapter

        Dim strQuery As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' strFilter is a comma-separated list of quoted types, e.g. 'User','Global Group'.
            ' When it is empty, all types are returned unsorted; when it is set, the rows are
            ' ordered by account name.
            If ISEmpty(strFilter) Then
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]  = " & Quotes("\\" & ServerName)
            Else
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]  = " & Quotes("\\" & ServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

            If ISEmpty(strFilter) Then
                ' SQL uses the three-part name [db].dbo.[EnumerationtblAllAccounts], so strDBName
                ' names the database here. On MDB the same argument is the file passed to
                ' OpenOLEDBConnection.
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] = " & Quotes("\\" & ServerName)
            Else
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] = " & Quotes("\\" & ServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        End If

        'Seeting the value of the conn as nothing.Then after creating the dtApdapolter with connection mgmt
        'we can close it. Otherwise even after closing teh conn error can occur.
        DbConn = Nothing
        DbDataAdpt = Nothing
        objADDtAdp = Nothing
        ObjDb = Nothing
        ' The grid is unbound before the reload, so a failed fill leaves it empty instead of
        ' showing the previous result.
        objgrdview.DataSource = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If OpenOLEDBConnection(DbConn, strDBName) Then
                DbDataAdpt = New OleDbDataAdapter(strQuery, DbConn)
                objADDtAdp = New OleDbDataAdapter(dcQuery, DbConn)

                Objdtset = New DataSet

                DbDataAdpt.Fill(Objdtset, "ResultTable")
                ' Filling an existing "ResultTable" appends rows, and any columns it lacks are
                ' added, so dcQuery results appear below the account rows.
                objADDtAdp.Fill(Objdtset, "ResultTable")

                objgrdview.DataSource = Objdtset.Tables("ResultTable")
            End If
            ' The connection is closed whether or not it opened.
            CloseOLEDBConnection(DbConn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ' Opened with an empty name; the database is picked by the three-part name inside the
            ' query.
            If OpenSQLConnection(ObjDb, "") Then
                MsSqlDtAdpt = New SqlDataAdapter(strQuery, ObjDb)
                MsSqlDtAdptforListview = New SqlDataAdapter(dcQuery, ObjDb)
                Objdtset = New DataSet
                MsSqlDtAdpt.Fill(Objdtset, "ResultTable")
                MsSqlDtAdptforListview.Fill(Objdtset, "ResultTable")
                objgrdview.DataSource = Objdtset.Tables("ResultTable")
                MsSqlDtAdpt = Nothing
            End If
            CloseSQLConnection(ObjDb, False)

        End If


    End Sub

    ''' <summary>
    ''' Empty handler; an event attached to it does nothing.
    ''' </summary>
    Private Sub OnNoOpEvent(sender As System.Object, e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Like HasServersWithoutStatus, but it checks every server and keeps the names exactly as
    ''' given, without removing a domain part. Each server that lacks a status row is appended to
    ''' serversAdded once; the list must already exist. Returns True if any server was missing.
    ''' </summary>
    Private Function CollectServersWithoutStatus(ByVal ServernamesList As List(Of String), ByRef DbName As String, ByRef RealdbName As String, ByRef serversAdded As List(Of String), ByVal strDBName As String) As Boolean
        Dim strReportName As String
        Dim strServername As String
        Try
            CollectServersWithoutStatus = False
            Dim strQuery As String
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                strDBName = String.Empty
            End If
            strReportName = Mid(DbName, InStr(DbName, "-") + 1)
            If ServernamesList.Count > 0 Then
                For Each strServername In ServernamesList
                    ' Null or empty names are skipped instead of being queried as "\\".
                    If Not String.IsNullOrEmpty(strServername) Then
                        strQuery = "Select * from [" & strDBName & "tblStatus] where [Src] = " & Quotes("\\" & strServername) & _
                                "  And [ReportName] = " & Quotes(strReportName)
                        If Not HasData(strQuery, RealdbName) Then
                            CollectServersWithoutStatus = True

                            If Not String.IsNullOrEmpty(strServername) Then
                                ' Avoids duplicates across repeated calls that share the same
                                ' serversAdded list.
                                If Not serversAdded.Contains(strServername) Then
                                    serversAdded.Add(strServername)
                                End If
                            End If

                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' Inside a Catch, Err holds the caught exception's number and text. The return value
            ' stays as it was when the exception occurred.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "HostSelChangedForObjectEnumeration_Profile")
        End Try

    End Function

    ''' <summary>
    ''' Points the data handler at the user-groups enumeration tab and copies the names into an
    ''' array without their domain part. When the list is not empty, it then makes sure the
    ''' Enumerator database (MDB) or tables (SQL) exist.
    ''' </summary>
    Private Sub InitializeUserGroupsEnumeration(ByVal servernames As List(Of String))

        Dim i As Short
        Dim objEnumerator As NTFSManagerAnalyser.Enumerator
        Dim Servername As String
        Dim strTemp As String
        Dim arrayServers() As String = Nothing
        strTemp = String.Empty
        GObj_DataHandler.GStr_Resource = "Reports"
        GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
        objEnumerator = New NTFSManagerAnalyser.Enumerator
        objEnumerator.GObj_DataHandler = GObj_DataHandler
        i = 0
        If (servernames.Count > 0) Then
            ' The array has exactly one slot per server, and i fills the slots 0 to Count-1 in
            ' list order.
            ReDim arrayServers(servernames.Count - 1)
        End If
        If servernames.Count > 0 Then
            For Each strCurrentServer As String In servernames
                strTemp = strCurrentServer
                Servername = strTemp
                If InStr(Servername, "\") <> 0 Then
                    Servername = Mid(Servername, InStr(Servername, "\") + 1)
                End If

                arrayServers(i) = Servername
                i = i + 1
            Next
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

        End If

        objEnumerator = Nothing
        arrayServers = Nothing

    End Sub

    ''' <summary>
    ''' Builds a quoted account-type list from the three flags, e.g. users plus global groups give
    ''' 'User','Global Group'. It then calls ResetSearchState.
    ''' </summary>
    Private Sub BuildAccountTypeFilter(ByRef lvwServers As System.Windows.Forms.ListView, ByRef Servernames As List(Of String), ByRef dbName As String, _
                           ByVal usershares As Boolean, ByVal boollocalgroup As Boolean, ByVal boolGlobalgroup As Boolean)
        On Error Resume Next

        Dim strFilter As String = ""
        If usershares Then
            strFilter += "'User',"
        End If

        If boollocalgroup Then
            ' The literal includes a trailing space and is compared as written.
            strFilter += "'Local Group ',"
        End If

        If boolGlobalgroup Then
            strFilter += "'Global Group',"

        End If

        ' The trailing comma is removed only if a type was added; with no flags set the list stays
        ' empty.
        If Not ISEmpty(strFilter) Then
            strFilter = Strings.Left(strFilter, Len(strFilter) - 1)
        End If

        ResetSearchState()

    End Sub

    ''' <summary>
    ''' Multi-server version of the account load. It uses DISTINCT so each account/type/server row
    ''' appears once, and it does not append a second query.
    ''' </summary>
    Public Sub LoadAllAccountsListToListView_Profile(ByRef objgrdview As System.Windows.Forms.DataGridView, ByRef Servernames As List(Of String), ByRef strFilter As String, ByRef strDBName As String)
        On Error Resume Next

        Dim DbDataAdpt As OleDbDataAdapter
        Dim DbConn As OleDbConnection
        Dim ObjDb As SqlConnection
        Dim Objdtset As DataSet
        Dim MsSqlDtAdpt As SqlDataAdapter

        Dim strQuery As String = String.Empty
        Dim strServers As String = String.Empty
        Dim Servername As String
        For Each Servername In Servernames
            ' Single quotes inside names are doubled: "A" and "O'B" give '\\A','\\O''B'.
            strServers = strServers & "'\\" & Replace(Servername, "'", "''") & "',"
        Next
        If Not ISEmpty(strServers) Then
            strServers = Strings.Left(strServers, Len(strServers) - 1)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If ISEmpty(strFilter) Then
                strQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in ( " & strServers & ")"
            Else
                strQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in (" & strServers & ")  And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If ISEmpty(strFilter) Then
                strQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] in ( " & strServers & ")"
            Else
                strQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] in (" & strServers & ")  And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        End If

        DbConn = Nothing
        DbDataAdpt = Nothing
        ObjDb = Nothing
        objgrdview.DataSource = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If OpenOLEDBConnection(DbConn, strDBName) Then
                DbDataAdpt = New OleDbDataAdapter(strQuery, DbConn)
                Objdtset = New DataSet
                DbDataAdpt.Fill(Objdtset, "ResultTable")
                objgrdview.DataSource = Objdtset.Tables("ResultTable")
            End If
            CloseOLEDBConnection(DbConn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If OpenSQLConnection(ObjDb, "") Then
                MsSqlDtAdpt = New SqlDataAdapter(strQuery, ObjDb)
                Objdtset = New DataSet
                MsSqlDtAdpt.Fill(Objdtset, "ResultTable")
                objgrdview.DataSource = Objdtset.Tables("ResultTable")
                MsSqlDtAdpt = Nothing
            End If
            CloseSQLConnection(ObjDb, False)
        End If

    End Sub

End Class
End Namespace
