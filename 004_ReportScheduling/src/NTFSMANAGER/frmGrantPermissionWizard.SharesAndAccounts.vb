' Collects the shared folders and accounts that the grant-permission wizard works on. A share
' dialog is shown modally with CurrentSearch as its settings, its tree is handed to
' CollectSelectedShares, and the number in the report key then decides whether host names are
' enumerated through ProcessServerShareInput or ProcessSpecicUserShareInput. Share and account
' rows are read from whichever back end ADConnectionManager.BackEndDatabase names: an MDB through
' ADODB or OLE DB, or SQL Server through the Ex helpers or SqlClient. Typed account names are
' checked and added to lvwSelectedAccounts. Across calls the methods share _sharedFolders,
' CurrentSearch and form flags such as IsSearchLoaded and IsLoadfromModify.
Option Strict Off
Option Explicit On
Imports NTFSManagerCommon
Imports NTFSManagerAnalyser
Namespace NTFSMANAGER
Partial Public Class frmGrantPermissionWizard
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Builds one quoted UNC name per entry of colInput and joins them into an IN list. It then
    ''' reads the matching tblShares rows and hands each row's Share Path and DomainName to
    ''' AddSharedFolderItem together with objSelSharedFolders. With On Error Resume Next, a failing
    ''' open or read is skipped without notice. When colInput is Nothing or empty, no query runs.
    ''' </summary>
    Private Sub LoadSharesIntoListView(ByRef objLVWServers As ListView, ByRef DB_Name As String, ByRef objSelSharedFolders As Collection, ByVal colInput As System.Collections.Generic.List(Of String), ByVal strEnumerationTab As String)
        'Function Name  : LoadSharesIntoListView
        'Purpose        : It will load the shares of the specified servers in the list view
        'Input          : objLVWServers-Server List
        '                 DB_Name-Database name
        '                 objSelSharedFolders-Shared folder collection 
        On Error Resume Next
        Dim objDBConnection As Object = Nothing
        Dim objRs As Object = Nothing
        Dim strServerName As String

        Dim strServers As String
        strServers = vbNullString
        If Not colInput Is Nothing Then
            If colInput.Count > 0 Then
                For Each strTempServerName As String In colInput
                    strServerName = strTempServerName
                    Dim strTemp = strServerName
                    ' Only the text after the first backslash is kept, so "DOM\SRV1" becomes
                    ' "SRV1" and is then stored as "\\SRV1". A name without a backslash is used
                    ' whole.
                    If InStr(strTemp, "\") <> 0 Then
                        strTemp = Mid(strTemp, InStr(strTemp, "\") + 1)
                    End If

                    ' Each entry is passed through Quotes and followed by a comma. The trailing
                    ' comma is removed once the loop is done.
                    strServers = strServers & Quotes("\\" & strTemp) & ","
                Next
            End If

        End If
        If Len(strServers) <> 0 Then
            ' For servers A and B this gives "(" + Quotes("\\A") + "," + Quotes("\\B") + ")",
            ' which is appended directly to the WHERE clause.
            strServers = "(" & Strings.Left(strServers, Len(strServers) - 1) & ")"

            ' The MDB branch creates late-bound ADODB objects through CreateObject and queries
            ' tblShares with no prefix. The SQL branch uses the Ex helpers and puts
            ' strEnumerationTab in front of the table name.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                'Step 1: Create New ADODB database connection object
                objDBConnection = CreateObject("ADODB.Connection")
                'Step 2: Open the connection with the help of objDBConnection
                If OpenConnection(objDBConnection, DB_Name) = True Then
                    'Step 3: Create new recordset object
                    objRs = CreateObject("ADODB.Recordset")
                    'Step 4: Open the recordset
                    If OpenRecordSet(objRs, "Select * from [tblShares] where [ServerName] in " & strServers, objDBConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) = True Then
                        'Step 5: Fill the contents from recordset to list view
                        While objRs.EOF = False
                            ' Fields are read late-bound, which Option Strict Off allows, and each
                            ' row is added as it is read from the forward-only cursor.
                            Call AddSharedFolderItem(objLVWServers, objRs.Fields("Share Path").Value, objSelSharedFolders, objRs.Fields("DomainName").value)
                            objRs.MoveNext()
                        End While
                        Call CloseRecordset(objRs, True)
                    End If
                    'Step 6: Close the connection object
                    Call CloseConnection(objDBConnection)
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If OpenDBConnectionEx(objDBConnection, DB_Name) = True Then
                    If OpenRecordsetEx(objDBConnection, objRs, "Select * from [" & strEnumerationTab & "tblShares] where [ServerName] in " & strServers) = True Then
                        'Step 5: Fill the contents from recordset to list view
                        While objRs.EOF = False
                            Call AddSharedFolderItem(objLVWServers, objRs.Fields("Share Path").Value, objSelSharedFolders, objRs.Fields("DomainName").value)
                            objRs.MoveNext()
                        End While
                        Call CloseRecordsetEx(objRs)
                    End If
                    'Step 6: Close the connection object
                    Call CloseDBConnectionEx(objDBConnection)
                End If
            End If
        End If
        ' Runs whether or not a query ran, so any existing first item becomes the default
        ' selection.
        If objLVWServers.Items.Count > 0 Then objLVWServers.Items(0).Selected = True
    End Sub

    ''' <summary>
    ''' Sets up CurrentSearch for the enterprise share dialog and shows ShareSelectionForm modally.
    ''' On Cancel the form reference is cleared and nothing else changes. Otherwise the chosen tree
    ''' nodes are collected, the share input for the report is processed, and the buttons are
    ''' updated.
    ''' </summary>
    Private Sub OnSelectEnterpriseShares(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddServer.Click
        'Function Name      : OnSelectEnterpriseShares
        'Purpose            : It Will select shared folder from enterprise
        On Error Resume Next
        Dim AllSuccess As Boolean
        Dim intRet As System.Windows.Forms.DialogResult
        intRet = System.Windows.Forms.DialogResult.None
        ' These two flags are set before the dialog opens, so they stay set even when the user
        ' cancels.
        IsInputAlreadyGiven = True
        IsAddingFolder = False

        CurrentSearch.IsPermissionsReport = True
        CurrentSearch.ReportID = PermissionInfo.ReportKey
        CurrentSearch.EnableApplyToOption = False
        CurrentSearch.OperationMode = True
        CurrentSearch.ReportName = PermissionInfo.ReportKey

        CurrentSearch.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
        ' Listed keys such as "Report222" give EnumObjectType 1. Any other key, for example
        ' "Report223", gives 2.
        If PermissionInfo.ReportKey = "Report213" Or PermissionInfo.ReportKey = "Report222" Or PermissionInfo.ReportKey = "Report211" Or PermissionInfo.ReportKey = "Report213" Or PermissionInfo.ReportKey = "Report214" Then
            CurrentSearch.EnumObjectType = 1
        Else
            CurrentSearch.EnumObjectType = 2
        End If
        ShareSelectionForm.gobjReportInfo = CurrentSearch
        intRet = ShareSelectionForm.ShowDialog
        If intRet = Windows.Forms.DialogResult.Cancel Then
            ShareSelectionForm = Nothing
            Exit Sub
        End If

        AllSuccess = False
        ' AllSuccess starts as True only when no shared folders are held yet. The flag is passed
        ' to CollectSelectedShares together with the dialog's tree.
        If _sharedFolders.Count = 0 Then
            AllSuccess = True
        Else
            AllSuccess = False
        End If
        Call CollectSelectedShares(ShareSelectionForm.tvwEnterprise, False, AllSuccess)
        ' The form reference is released after its tree has been read, so the tree must be
        ' collected before this line.
        ShareSelectionForm = Nothing

        ' Keys 222 to 225 go to ProcessSpecicUserShareInput and all other keys go to
        ' ProcessServerShareInput. Those methods check REPORT_ID again, against numbers above 220
        ' and below 220. Nothing is processed when IsInputFromProgram is set.
        If Not Me.IsInputFromProgram Then
            If PermissionInfo.ReportKey = "Report222" Or PermissionInfo.ReportKey = "Report223" Or PermissionInfo.ReportKey = "Report224" Or PermissionInfo.ReportKey = "Report225" Then
                ProcessSpecicUserShareInput()
            Else
                ProcessServerShareInput()
            End If
        End If
        ' Cancel is enabled when the folder list has any items or a selected shared folder. Add
        ' Account follows the item count only outside modify mode.
        cmdCancel.Enabled = (lvwFolders.Items.Count > 0) Or IsAnySharedFolderSelectedInListview(lvwFolders)
        If Not Me.IsLoadfromModify Then
            _cmdAddAccount.Enabled = (lvwFolders.Items.Count > 0)
        End If
    End Sub

    ''' <summary>
    ''' Shows frmShareFolderSelection with CurrentSearch pointed at lvwFolders and at the search or
    ''' temp report name. On OK, _sharedFolders is replaced by the dialog's collection and
    ''' lvwFolders is cleared before collecting. On Cancel, the tree is collected with True first,
    ''' and only then is the dialog's collection taken.
    ''' </summary>
    Private Sub OnBrowseShareFolders(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        Dim AllSuccess As Boolean
        Dim intRet As System.Windows.Forms.DialogResult

        intRet = System.Windows.Forms.DialogResult.None

        ' Placed after the declarations, so it covers every statement that follows.
        On Error Resume Next

        CurrentSearch.IsPermissionsReport = True
        CurrentSearch.IsSearchReport = True
        CurrentSearch.ReportID = REPORT_ID
        CurrentSearch.EnableApplyToOption = False
        CurrentSearch.OperationMode = True
        CurrentSearch.ReportName = REPORT_ID
        CurrentSearch.IsSearchLoaded = Me.IsSearchLoaded
        CurrentSearch.ReferenceListView = lvwFolders

        ' A loaded search sets both report names. Otherwise only TempReportName is set and
        ' SearchReportName is left as it was.
        If Me.IsSearchLoaded Then
            CurrentSearch.TempReportName = Me.SearchReportName
            CurrentSearch.SearchReportName = Me.SearchReportName
        Else
            CurrentSearch.TempReportName = Me.TempReportName
        End If
        CurrentSearch.EnumObjectType = "Reports-Enumeration-Shares"

        CurrentSearch.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
        Dim objfrmSharedFolderSel As New frmShareFolderSelection
        objfrmSharedFolderSel.OBJReportInfo = CurrentSearch
        intRet = objfrmSharedFolderSel.ShowDialog
        If intRet = Windows.Forms.DialogResult.OK Then
            _sharedFolders = objfrmSharedFolderSel.colSharedFoldersInfo
            lvwFolders.Items.Clear()
            ' On OK the count is taken after _sharedFolders has been replaced. On Cancel it is
            ' taken from the earlier collection, because the replacement happens after collecting.
            If _sharedFolders.Count = 0 Then
                AllSuccess = True
            Else
                AllSuccess = False
            End If
            Call CollectSelectedShares(objfrmSharedFolderSel.ShareTreeView, False, AllSuccess)
        ElseIf intRet = Windows.Forms.DialogResult.Cancel Then
            If _sharedFolders.Count = 0 Then
                AllSuccess = True
            Else
                AllSuccess = False
            End If
            Call CollectSelectedShares(objfrmSharedFolderSel.ShareTreeView, True, AllSuccess)
            _sharedFolders = objfrmSharedFolderSel.colSharedFoldersInfo
        End If
    End Sub

    ''' <summary>
    ''' Parses the report number by removing "Report" from REPORT_ID, so "Report213" gives 213, and
    ''' acts only on numbers below 220. There is no error handler here, so a non-numeric remainder
    ''' makes CShort throw to the caller. Host names for REPORT_ID are checked for existing
    ''' enumeration data, and shares are enumerated when CheckReportExists returns True.
    ''' </summary>
    Public Sub ProcessServerShareInput()

        Dim intReportID As Short
        Dim CancelLoadingData As Boolean
        Dim colServerNames As System.Collections.Generic.List(Of String)
        Dim strReportName As String
        Dim strDBName As String
        intReportID = CShort(Replace(REPORT_ID, "Report", ""))
        If intReportID < 220 Then

            colServerNames = New System.Collections.Generic.List(Of String)
            Call LoadHostNamesForTask(REPORT_ID, colServerNames)
            Cursor.Current = Windows.Forms.Cursors.WaitCursor
            strReportName = "Reports-Enumeration-Shares"
            ' IIf evaluates both arguments, so DbName and SingleSQLDbName are both called before
            ' one result is chosen for the current back end.
            strDBName = IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator"))
            CancelLoadingData = CheckReportExists(colServerNames, strReportName, strDBName, GObj_DataHandler.GetTableResName("Enumerator"))
            If CancelLoadingData = True Then
                EnumerateSharesForHosts(colServerNames)
            End If
            ' The button states and Cancel are refreshed whether or not enumeration ran, and the
            ' wait cursor is reset at the end.
            Call UpdateButtonStates()
            cmdCancel.Enabled = (lvwFolders.Items.Count > 0) Or IsAnySharedFolderSelectedInListview(lvwFolders)
            Cursor.Current = Windows.Forms.Cursors.Default
        End If
    End Sub
	
    ''' <summary>
    ''' Same flow as ProcessServerShareInput, but it acts only on report numbers above 220, so 220
    ''' itself matches neither method. It first creates _sharedFolders when it is Nothing. Host
    ''' names are loaded from SearchReportName when a search is loaded and from TempReportName
    ''' otherwise, not from REPORT_ID.
    ''' </summary>
    Public Sub ProcessSpecicUserShareInput()

        Dim intReportID As Short
        Dim CancelLoadingData As Boolean
        Dim colServerNames As System.Collections.Generic.List(Of String)
        Dim strReportName As String
        Dim strDBName As String

        If _sharedFolders Is Nothing Then _sharedFolders = New Collection
        intReportID = CShort(Replace(REPORT_ID, "Report", ""))
        If intReportID > 220 Then
            colServerNames = New System.Collections.Generic.List(Of String)
            If IsSearchLoaded = False Then
                Call LoadHostNamesForTask(TempReportName, colServerNames)
            Else
                Call LoadHostNamesForTask(SearchReportName, colServerNames)
            End If
            Cursor.Current = Windows.Forms.Cursors.WaitCursor
            strReportName = "Reports-Enumeration-Shares"
            strDBName = IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator"))
            CancelLoadingData = CheckReportExists(colServerNames, strReportName, strDBName, GObj_DataHandler.GetTableResName("Enumerator"))
            If CancelLoadingData = True Then
                EnumerateSharesForHosts(colServerNames)
            End If
            Call UpdateButtonStates()
            cmdCancel.Enabled = (lvwFolders.Items.Count > 0) Or IsAnySharedFolderSelectedInListview(lvwFolders)
            Cursor.Current = Windows.Forms.Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Fills one DataSet table, "ResultTable", first with the tblAllAccounts rows for "\\" plus
    ''' ServerName and then with the rows of dcQuery. DataAdapter.Fill appends to an existing table,
    ''' so the grid shows both result sets in one table. MDB uses OLE DB with strDBName as the
    ''' database. SQL Server opens the default connection and names strDBName in the query text.
    ''' </summary>
    Public Sub LoadAllAccountsListToListView(ByVal dcQuery As String, ByRef objgrdview As DataGridView, ByRef ServerName As String, ByRef strFilter As String, ByRef strDBName As String)

        'Function Name        : LoadAllAccountsListToListView
        'Purpose 	        : Loads the Accounts into grid present in database for specified server in treeview
        'Input                : dcQuery-SQL Query expression,objgrdview-DataGridView Object,ServerName-Name of the server

        On Error Resume Next
        Dim objOLEDBAdapter1, objOLEDBAdapter2 As System.Data.OleDb.OleDbDataAdapter
        Dim objOLEDBConnection As System.Data.OleDb.OleDbConnection
        Dim objSqlConnection As System.Data.SqlClient.SqlConnection
        Dim ds As System.Data.DataSet
        Dim db As System.Data.SqlClient.SqlDataAdapter
        Dim db1 As System.Data.SqlClient.SqlDataAdapter
        Dim strSqlQuery As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If ISEmpty(strFilter) = True Then
                strSqlQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]  = @ServerName"
            Else
                ' strFilter is inserted as raw SQL and must already be a comma-separated list of
                ' quoted types, for example "'User','Global Group'". ORDER BY is added only
                ' together with the filter.
                strSqlQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]  = @ServerName" & " And [Account Type] in (" & strFilter & ")" + " order by [Account Name]"
            End If
        Else
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If ISEmpty(strFilter) = True Then
                    strSqlQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] = @ServerName"
                Else
                    strSqlQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] = @ServerName" & " And [Account Type] in (" & strFilter & ")" + " order by [Account Name]"
                End If
            End If
        End If
        objOLEDBConnection = Nothing
        objOLEDBAdapter1 = Nothing
        objOLEDBAdapter2 = Nothing
        objSqlConnection = Nothing
        ' Clearing the data source first means a failed open leaves the grid empty, not showing
        ' the previous results.
        objgrdview.DataSource = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If OpenOLEDBConnection(objOLEDBConnection, strDBName) = True Then
                objOLEDBAdapter1 = New System.Data.OleDb.OleDbDataAdapter(strSqlQuery, objOLEDBConnection)
                ' The server value is bound as a parameter with the "\\" prefix, matching how
                ' ServerName is stored in the shares queries.
                objOLEDBAdapter1.SelectCommand.Parameters.AddWithValue("@ServerName", "\\" & ServerName)
                objOLEDBAdapter2 = New System.Data.OleDb.OleDbDataAdapter(dcQuery, objOLEDBConnection)
                ds = New System.Data.DataSet
                objOLEDBAdapter1.Fill(ds, "ResultTable")
                ' The second Fill into the same table name adds dcQuery's rows, and any new
                ' columns, to the account rows.
                objOLEDBAdapter2.Fill(ds, "ResultTable")
                objgrdview.DataSource = ds.Tables("ResultTable")
            End If
            Call CloseOLEDBConnection(objOLEDBConnection)
        Else
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If OpenSQLConnection(objSqlConnection, "") = True Then
                    db = New System.Data.SqlClient.SqlDataAdapter(strSqlQuery, objSqlConnection)
                    db.SelectCommand.Parameters.AddWithValue("@ServerName", "\\" & ServerName)
                    db1 = New System.Data.SqlClient.SqlDataAdapter(dcQuery, objSqlConnection)
                    ds = New System.Data.DataSet
                    db.Fill(ds, "ResultTable")
                    db1.Fill(ds, "ResultTable")
                    objgrdview.DataSource = ds.Tables("ResultTable")
                    db = Nothing
                End If
                ' Close is called even when the open failed. Errors are skipped by On Error Resume
                ' Next.
                Call CloseSQLConnection(objSqlConnection, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Does nothing. Any event wired to it is accepted and ignored.
    ''' </summary>
    Private Sub HandleNoOp(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
    End Sub

    ''' <summary>
    ''' For each non-empty host, checks tblStatus for a row whose Src is "\\" plus the host and
    ''' whose ReportName is the task name after its first "-". Hosts with no row are added to
    ''' colMissingHosts without duplicates. The result is True if any host had no row.
    ''' colMissingHosts must not be Nothing. An exception is logged, and the flag as set so far is
    ''' returned.
    ''' </summary>
    Private Function CollectServersMissingStatus(ByVal colHostNames As System.Collections.Generic.List(Of String), ByRef strTaskName As String, ByRef strDBName As String, ByRef colMissingHosts As System.Collections.Generic.List(Of String), ByVal strEnumerationTab As String) As Boolean

        'Function Name  : CollectServersMissingStatus
        'Purpose        : Collects the servers that have no status entry for the specified report

        Dim blnStatusMissing As Boolean
        Dim sqlstr As String
        Dim blnSuccessFullLoad As Boolean
        Dim strReportName As String
        Try
            blnStatusMissing = False
            ' The table prefix applies only to SQL Server. Clearing it changes only the local
            ' copy, because the parameter is ByVal.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then strEnumerationTab = String.Empty
            ' "Reports-Enumeration-Shares" gives "Enumeration-Shares". Without a "-", InStr
            ' returns 0, Mid starts at 1, and the whole name is used.
            strReportName = Mid(strTaskName, InStr(strTaskName, "-") + 1)

            If colHostNames.Count > 0 Then
                For Each strTempHostName As String In colHostNames
                    blnSuccessFullLoad = Not String.IsNullOrEmpty(strTempHostName)
                    If blnSuccessFullLoad Then
                        sqlstr = "Select * from [" & strEnumerationTab & "tblStatus] where [Src] = " & Quotes("\\" & strTempHostName) & "  And [ReportName] = " & Quotes(strReportName)
                        If HasData(sqlstr, strDBName) = False Then
                            blnStatusMissing = True
                            If Not String.IsNullOrEmpty(strTempHostName) Then
                                If Not colMissingHosts.Contains(strTempHostName) Then colMissingHosts.Add(strTempHostName)
                            End If
                        End If
                    End If

                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "HostSelChangedForObjectEnumeration_Profile")
        End Try
        Return blnStatusMissing
    End Function

    ''' <summary>
    ''' Points GObj_DataHandler at the Reports resource and the UserGroups tab, even when no servers
    ''' are given. It gives a new Enumerator the same handler. For a non-empty list it strips each
    ''' name up to its first backslash and then has the handler check the Enumerator MDB or SQL
    ''' tables.
    ''' </summary>
    Private Sub PrepareEnumerationTables(ByVal colServerNames As System.Collections.Generic.List(Of String))

        Dim iCount As Short
        Dim objEnumerator As NTFSManagerAnalyser.Enumerator
        Dim strServerName As String
        Dim strServerName1 As String
        Dim arrServers() As String = Nothing
        strServerName = String.Empty

        GObj_DataHandler.GStr_Resource = "Reports"
        GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
        objEnumerator = New NTFSManagerAnalyser.Enumerator
        objEnumerator.GObj_DataHandler = GObj_DataHandler

        Dim strTempServerNameInput As String

        iCount = 0

        ' The array is sized to the list, so iCount never exceeds its last index.
        If colServerNames.Count > 0 Then ReDim arrServers(colServerNames.Count - 1)

        If colServerNames.Count > 0 Then
            For Each strTempServerNameInput In colServerNames
                strServerName = strTempServerNameInput
                strServerName1 = strServerName
                If InStr(strServerName1, "\") <> 0 Then
                    strServerName1 = Mid(strServerName1, InStr(strServerName1, "\") + 1)
                End If
                arrServers(iCount) = strServerName1
                iCount = iCount + 1
            Next

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
        End If
        objEnumerator = Nothing
        arrServers = Nothing
    End Sub

    ''' <summary>
    ''' Joins the quoted account types for the chosen flags. With users and global groups chosen
    ''' this gives "'User','Global Group'". ResetSelection is called afterwards in every case.
    ''' </summary>
    Private Sub BuildAccountTypeFilter(ByRef objLVWAccounts As ListView, ByRef colServerNames As System.Collections.Generic.List(Of String), ByRef strDBName As String, ByVal blnUsers As Boolean, ByVal blnLocalGroups As Boolean, ByVal blnGlobalGroups As Boolean)
        On Error Resume Next
        Dim strFilter As String = ""
        If blnUsers Then
            strFilter &= "'User',"
        End If
        If blnLocalGroups Then
            strFilter &= "'Local Group ',"
        End If
        If blnGlobalGroups Then
            strFilter &= "'Global Group',"
        End If
        ' The trailing comma is trimmed. With no flags chosen the filter stays empty.
        If Not ISEmpty(strFilter) Then
            strFilter = Strings.Left(strFilter, Len(strFilter) - 1)
        End If
        Call ResetSelection()
    End Sub

    ''' <summary>
    ''' Reads distinct account rows for several servers into the grid. Each server gets its own
    ''' placeholder, so names are bound as values and not joined into the SQL. strFilter is still
    ''' inserted as raw text, and ORDER BY is added only with a filter. Only one Fill is done, so
    ''' dcQuery-style merging does not apply here.
    ''' </summary>
    Public Sub LoadAllAccountsListToListView_Profile(ByRef objgrdview As DataGridView, ByRef Servernames As System.Collections.Generic.List(Of String), ByRef strFilter As String, ByRef strDBName As String)

        'Function Name        : LoadAllAccountsListToListView_Profile
        'Purpose 	        : Loads the Accounts of the specified servers into grid

        On Error Resume Next
        Dim objOLEDBAdapter As System.Data.OleDb.OleDbDataAdapter
        Dim objOLEDBConnection As System.Data.OleDb.OleDbConnection
        Dim objSqlConnection As System.Data.SqlClient.SqlConnection
        Dim ds As System.Data.DataSet
        Dim db As System.Data.SqlClient.SqlDataAdapter
        Dim strSqlQuery As String = String.Empty
        Dim strServers As String = String.Empty
        Dim colServerValues As New System.Collections.Generic.List(Of String)
        Dim intParam As Integer
        For Each strServerName As String In Servernames
            ' The count is read before Add, so the placeholder index matches the value index.
            ' Servers A and B give "@Server0,@Server1" and the values "\\A" and "\\B".
            strServers = strServers & "@Server" & colServerValues.Count & ","
            colServerValues.Add("\\" & strServerName)
        Next
        ' With an empty server list the IN clause is empty. Any error from running the query is
        ' skipped by On Error Resume Next.
        If Not ISEmpty(strServers) Then
            strServers = Strings.Left(strServers, Len(strServers) - 1)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If ISEmpty(strFilter) = True Then
                strSqlQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in ( " & strServers & ")"
            Else
                strSqlQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in (" & strServers & ")  And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        Else
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If ISEmpty(strFilter) = True Then
                    strSqlQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] in ( " & strServers & ")"
                Else
                    strSqlQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] in (" & strServers & ")  And [Account Type] in (" & strFilter & ") order by [Account Name]"
                End If
            End If
        End If
        objOLEDBConnection = Nothing
        objOLEDBAdapter = Nothing
        objSqlConnection = Nothing
        objgrdview.DataSource = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If OpenOLEDBConnection(objOLEDBConnection, strDBName) = True Then
                objOLEDBAdapter = New System.Data.OleDb.OleDbDataAdapter(strSqlQuery, objOLEDBConnection)
                ' OLE DB binds parameters by position, so adding them in index order keeps each
                ' value matched to its placeholder in the query text.
                For intParam = 0 To colServerValues.Count - 1
                    objOLEDBAdapter.SelectCommand.Parameters.AddWithValue("@Server" & intParam, colServerValues(intParam))
                Next
                ds = New System.Data.DataSet
                objOLEDBAdapter.Fill(ds, "ResultTable")
                objgrdview.DataSource = ds.Tables("ResultTable")
            End If
            Call CloseOLEDBConnection(objOLEDBConnection)
        Else
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If OpenSQLConnection(objSqlConnection, "") = True Then
                    db = New System.Data.SqlClient.SqlDataAdapter(strSqlQuery, objSqlConnection)
                    For intParam = 0 To colServerValues.Count - 1
                        db.SelectCommand.Parameters.AddWithValue("@Server" & intParam, colServerValues(intParam))
                    Next
                    ds = New System.Data.DataSet
                    db.Fill(ds, "ResultTable")
                    objgrdview.DataSource = ds.Tables("ResultTable")
                    db = Nothing
                End If
                Call CloseSQLConnection(objSqlConnection, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Trims the typed name and validates it only when it is non-empty. For empty input msg stays
    ''' False and the invalid-name message is shown. A valid name that is not yet listed is added
    ''' and the text box is cleared. A listed one triggers the duplicate message. Afterwards the
    ''' first item is selected, focus returns to the text box when it is enabled, and Cancel follows
    ''' whether any accounts are listed.
    ''' </summary>
    Private Sub OnAddAccountClick2(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        '**********************************************************************************
        'Routine Name		: OnAddAccountClick2
        'Purpose 	    	: adds the account entered in Account Names Text box to the 
        ' 	  		      	: Account Names list box .
        '**********************************************************************************

        Dim msg As Boolean
        Dim strGivenAccountName As String
        Dim strAccountName As String = String.Empty

        strGivenAccountName = Trim(_txtAccountSearch.Text)
        If Not String.IsNullOrEmpty(strGivenAccountName) Then
            msg = IsValidAccountName(strGivenAccountName)
        End If

        If msg Then
            If Not ListItemPresent(lvwSelectedAccounts, strGivenAccountName) Then
                lvwSelectedAccounts.Items.Add(LCase(strGivenAccountName), strGivenAccountName, "")
                _txtAccountSearch.Text = String.Empty
            Else
                MessageBox.Show(Quotes(strGivenAccountName) & " already exists in the list.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            MessageBox.Show("Enter a valid account name in domain \account name format.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        If lvwSelectedAccounts.Items.Count > 0 Then
            lvwSelectedAccounts.Items(0).Selected = True
        End If
        If _txtAccountSearch.Enabled = True Then
            _txtAccountSearch.Focus()
        End If
        Call ResetSelection()
        cmdCancel.Enabled = (lvwSelectedAccounts.Items.Count > 0)
    End Sub
    
    Private Sub OnShowAccountTooltipHelp(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Shows the accepted account name formats as an info balloon on the account text box.
        Call ShowToolTip("Enter user or group account names for which you" & vbCrLf & "would like to view permissions on files/folders. " & vbCrLf & vbCrLf & "Example. " & vbCrLf & "For Builtin account, BUILTIN\Administrators" & vbCrLf & "For domain account, <Domain Name>\<account Name>" & vbCrLf & "For Local account, <Server Name>\<Account name>", _txtAccountSearch, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub
    
    
End Class
End Namespace
