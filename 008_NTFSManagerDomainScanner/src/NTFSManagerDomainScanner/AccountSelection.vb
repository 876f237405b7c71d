Imports NTFSManagerCommon
Imports ShareSelection.ScanUtilities
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.Compatibility.VB6.Support
Imports Pelvera.Windows.Application.UI

Namespace NTFSManagerDomainScanner
''' <summary>
''' Wizard page where the user names a report profile and lists the accounts to report on. It allows
''' only Finish and Cancel, so it acts as the last step of its wizard.
''' </summary>
Public Class AccountSelection
    Inherits FormView
    Implements IWizardViewTransition

#Region " Variables "
    ''' <summary>
    ''' File name of the Access enumeration database. It is always combined with
    ''' UserProfInfoObject.AppPath.
    ''' </summary>
    Public Const ENUMERATION As String = "Enumeration.ark"
#End Region

    ''' <summary>
    ''' The profile object is assigned before InitializeComponent and InitializeItems, because every
    ''' error handler on this page reads UserProfInfoObject.ErrorLogFileName.
    ''' </summary>
    Public Sub New(ByVal viewName As String, objUserProfInfoObject As UserProfileInfo)
        MyBase.New(viewName)
        UserProfInfoObject = objUserProfInfoObject
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call. 
        InitializeItems()
    End Sub

    Private m_UserProfInfoObject As UserProfileInfo
    ''' <summary>
    ''' Store userprofileinfo object
    ''' </summary>
    Public Property UserProfInfoObject As UserProfileInfo
        Get
            Return m_UserProfInfoObject
        End Get
        Set(value As UserProfileInfo)
            m_UserProfInfoObject = value
        End Set
    End Property

    ''' <summary>
    ''' Shows a non-balloon tooltip next to the given control for 10000 ms (10 seconds). Validation
    ''' and add errors use it instead of a message box, except the "no accounts" case in Validate.
    ''' </summary>
    Private Sub ErrorShow(ByVal mesg As String, _
                       ByVal objcontrol As IWin32Window, _
                       Optional ByVal DialogTitle As String = "", _
                       Optional ByRef balloonIcon As ToolTipIcon = ToolTipIcon.None)

        With BalloonToolTip
            .ToolTipTitle = DialogTitle
            .ToolTipIcon = balloonIcon
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show(mesg, objcontrol, 10000)
        End With
    End Sub

    Private Sub cmdIncludeSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InfoButton.Click
        Call ErrorShow("Enter user or group account names for which you" & vbCrLf & "would like to view permissions on files/folders. " & vbCrLf & vbCrLf & "Example. " & vbCrLf & "For Builtin account, BUILTIN\Administrators" & vbCrLf & "For domain account, <Domain Name>\<account Name>" & vbCrLf & "For Local account, <Server Name>\<Account name>", AccountNameTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub

#Region "Wizard View Transitions "
    Public ReadOnly Property SupportsBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsBack
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property SupportsCancel() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsCancel
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsFinish() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsFinish
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsNext() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsNext
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property ValidateOnBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.ValidateOnBack
        Get
            Return False
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Function to perform validation operation. A profile name and at least one account
    ''' should be given by the user before moving forward. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function Validate() As Boolean
        ' Checks run in a fixed order: empty profile name, then an empty account list, then the
        ' duplicate profile name. Each failure shows its own message and returns False. An
        ' exception is swallowed and falls through to MyBase.Validate.
        Try
            If Not String.IsNullOrEmpty(ProfileNameTextBox.Text.Trim()) Then
                If lvwSelectedAccounts.Items.Count > 0 Then
                    ' In LoadProfile mode the profile name is read-only and belongs to the loaded
                    ' profile. Finding it in the saved-profiles table must not block the page, so
                    ' the duplicate check is skipped.
                    If UserProfInfoObject.OperationMode = UserProfileInfo.Modes.Edit Then
                        Return True
                    End If
                    ' IsSavedProfileExists treats any nonzero count as True. That includes the -1
                    ' that GetProfileRecordCount returns on error, so a failed lookup also shows
                    ' "Profile already exists."
                    If IsSavedProfileExists(UserProfInfoObject.DatabasePath, ProfileNameTextBox.Text.Trim()) = False Then
                        Return True
                    Else
                        'Display message that Profile name already exists
                        Call ErrorShow("Profile already exists.", ProfileNameTextBox, "NTFS Security Manager", ToolTipIcon.Info)
                        Return False
                    End If
                Else
                    MessageBox.Show("Select at least one user/group account.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                End If
            Else
                Call ErrorShow("Profile name cannot be empty.", ProfileNameTextBox, "NTFS Security Manager", ToolTipIcon.Warning)
                Return False
            End If
        Catch ex As Exception
        Finally
            ' Runs on every path, including failed validation, so the page is marked dirty
            ' whenever Validate is called.
            IsDirty = True
        End Try
        ' Reached only when an exception was caught above. Every normal path returns earlier.
        Return MyBase.Validate()
    End Function

    ''' <summary>
    ''' Purpose : Collect all accounts from the selected servers and store in the 
    ''' enumeration database.
    ''' Input  Parameters : 1) Selected servers
    ''' Output parameters : None
    ''' Return : True if collected successfully.
    ''' </summary>
    ''' <param name="varServers">Contains selected servers</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Collect(ByRef varServers As Dictionary(Of String, String), AppDatapath As String, ErrorLogFilePath As String) As Boolean
        'W.R.T NTFS Manager 2.2

        'Local variable declaration
        Dim arr_strservername() As String = Nothing
        ' The three arrays run in parallel, one slot per server that still needs enumeration.
        ' Index i of each array belongs to the same server.
        Dim arr_strUserName() As String = Nothing
        Dim arr_strPassWord() As String = Nothing
        Dim enumref As Object
        Dim cnConnection As Object = Nothing
        Dim rsSQLConnct As Object = Nothing
        Dim yRecordset As Object = Nothing
        Dim rsStatus As Object = Nothing
        Dim rsErrorInfo As Object = Nothing
        Dim lonCount As Short
        Dim key As String
        Dim value As String
        Dim strLocalUserName As String
        Dim strLocalPassword As String
        Dim strDomain As String
        Dim strStatusTable As String

        strStatusTable = String.Empty
        ' Only servers with no "Enumeration-UserGroups" status row are queued. If none are queued,
        ' the COM enumerator is never created. The result is set to True here and is not assigned
        ' again, so failures surface only in the log or in GetSQLRecordSet messages.
        Try

            Collect = True
            Dim serverKeys As Dictionary(Of String, String).KeyCollection

            ' -1 means no server has been queued yet. Each queued server adds one. For example,
            ' two unscanned servers leave lonCount = 1 and arrays with indexes 0 and 1.
            lonCount = -1

            ' Each backend keeps the same status data under a differently named table, so the name
            ' is chosen once here and reused in the query below.
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                strStatusTable = "[Enumerationtblstatus]"
            Else
                strStatusTable = "[tblstatus]"
            End If

            Dim data As Boolean

            serverKeys = varServers.Keys
            For Each key In serverKeys
                value = String.Empty
                ' The key may carry a "DOMAIN\" prefix, while value is the bare server name used
                ' for the status lookup and the enumeration.
                varServers.TryGetValue(key, value)

                ' The status row is matched on the server name prefixed with "\\". For Access the
                ' lookup targets AppPath\Enumeration.ark. For SQL Server it targets the database
                ' named "NTFSSecurityManager-" followed by the computer name, for example
                ' "NTFSSecurityManager-PC1".
                data = HasData("Select [ReportStatus] from " & strStatusTable & " where [Src] = " & Quotes("\\" & value) & " And [ReportName] = " & Quotes("Enumeration-UserGroups"), IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, System.IO.Path.Combine(UserProfInfoObject.AppPath, ENUMERATION), "NTFSSecurityManager-" & My.Computer.Name))
                ' A server that already has a status row was enumerated before and is skipped.
                If data = False Then
                    lonCount = lonCount + 1

                    'Enlarge the three arrays to hold the number of entries sought.
                    ReDim Preserve arr_strservername(lonCount)
                    ReDim Preserve arr_strPassWord(lonCount)
                    ReDim Preserve arr_strUserName(lonCount)

                    'Retrieve server Name and populate arr_strServerName array.
                    arr_strservername(lonCount) = value

                    'Initialize variables
                    strLocalUserName = String.Empty
                    strLocalPassword = String.Empty
                    strDomain = String.Empty

                    'check if server name contains a domain
                    If InStr(key, "\") <> 0 Then

                        ' The domain is the text before the first backslash of the key. For
                        ' example, "CORP\SRV1" gives "CORP". A key without a backslash leaves the
                        ' domain empty.
                        strDomain = Mid(key, 1, InStr(key, "\") - 1)

                    End If

                    ADConnectionManager.GetUserNamePasswordForDomain(strDomain, strLocalUserName, strLocalPassword)

                    arr_strPassWord(lonCount) = strLocalUserName
                    arr_strUserName(lonCount) = strLocalPassword

                End If
            Next

            ' Exit Try still runs the Finally block, so the object references are cleared even
            ' when nothing is enumerated.
            If lonCount = -1 Then Exit Try


            ' Created late-bound by ProgID. The members set below are resolved only at run time,
            ' so a misspelled member fails when called, not when built.
            enumref = CreateObject("NTFSManagerSupport.ARKInfo")

            'Set the NTFSManagerSupport.ReportInfo class instance variables.
            'Setting bstrInteractive = "Y" always.
            enumref.bstrInteractive = "Y"
            enumref.ErrorLogFileName = UserProfInfoObject.ErrorLogFileName
            enumref.IsMDB = True

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                ' The "where 1=2" filter returns no rows, only the table's column layout. The
                ' resulting empty recordsets are handed to the enumerator as its targets for
                ' accounts, status and errors.
                If Not mGlob.GetSQLRecordSet(cnConnection, rsSQLConnct, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [EnumerationtblAllAccounts] where 1=2") Then
                    'Error message will be shown within GetSQLRecordSet function
                    Exit Try
                End If
                If Not mGlob.GetSQLRecordSet(cnConnection, rsStatus, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [EnumerationtblStatus] where 1=2") Then
                    'Error message will be shown within GetSQLRecordSet function
                    Exit Try
                End If
                If Not mGlob.GetSQLRecordSet(cnConnection, rsErrorInfo, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [EnumerationtblError] where 1=2") Then
                    'Error message will be shown within GetSQLRecordSet function
                    Exit Try
                End If

                ' Only the SQL Server branch clears IsMDB. The Access branch keeps the True set
                ' above.
                enumref.IsMDB = False
                enumref.rsSQLConnct = rsSQLConnct
                enumref.rsStatus = rsStatus
                enumref.rsErrorInfo = rsErrorInfo
            ElseIf (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                enumref.IsMDB = True
            End If

            Dim intLoopIndex As Short
            ' UBound equals lonCount here, which is at least 0 because the -1 case exited earlier.
            For intLoopIndex = 0 To UBound(arr_strservername)
                ' The Access file path is passed on both backends. With SQL Server the recordsets
                ' set above are supplied as well.
                enumref.EnumerateObjectsEx(arr_strservername(intLoopIndex), "Enumeration-UserGroups", System.IO.Path.Combine(UserProfInfoObject.AppPath, ENUMERATION), arr_strPassWord(intLoopIndex), arr_strUserName(intLoopIndex))
            Next

        Catch ex As Exception
            'Write to log file
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, "mfunctions-DomainScanner", "Collect", String.Empty)
        Finally

            'Initialize object variables
            enumref = Nothing
            arr_strservername = Nothing

            'close recordsets and connection
            If Not rsSQLConnct Is Nothing Then mGlob.CloseRecordsetEx(rsSQLConnct)
            If Not rsStatus Is Nothing Then mGlob.CloseRecordsetEx(rsStatus)
            If Not rsErrorInfo Is Nothing Then mGlob.CloseRecordsetEx(rsErrorInfo)
            If Not cnConnection Is Nothing Then mGlob.CloseDBConnectionEx(cnConnection)
        End Try
    End Function

    ''' <summary>
    ''' Purpose : To check the data present in tables.
    ''' Input  Parameters : 1) DB String
    ''' Output parameters : None
    ''' Return : True if data is present.
    ''' </summary>
    ''' <param name="AStr_Query"></param>
    ''' <param name="AStr_DbFullName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasData_ls(ByRef AStr_Query As String, ByRef AStr_DbFullName As String) As Boolean

        ' Always opens the database through the Jet 4.0 OLE DB provider, whatever BackEndDatabase
        ' says. It returns False unless the query yields at least one row. Any error is logged and
        ' also returns False.
        Dim objRecordset As Object
        Dim objConnection As Object
        On Error GoTo Err1
        objConnection = CreateObject("ADODB.Connection")
        objRecordset = CreateObject("ADODB.Recordset")

        objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_DbFullName)

        ' State is tested as a number, so any nonzero state counts as open.
        If objConnection.State Then
            objRecordset.Open(AStr_Query, objConnection, ShareSelection.ScanProfileConstants.CursorType.adOpenForwardOnly, ShareSelection.ScanProfileConstants.LockType.adLockReadOnly)

            If objRecordset.State Then
                ' A forward-only recordset that is at EOF right after opening has no rows.
                HasData_ls = Not objRecordset.EOF

                objRecordset.Close()
            End If

            objConnection.Close()
        End If

        objConnection = Nothing
        objRecordset = Nothing


exit1:
        mGlob.CloseRecordset(objRecordset)
        mGlob.CloseConnection(objConnection)
        Exit Function

Err1:
        WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, "mfunctions-DomainScanner", "HasData")
        Resume exit1

    End Function

    ''' <summary>
    ''' Purpose : To check the data present in tables.
    ''' Input  Parameters : 1) DB String
    ''' Output parameters : None
    ''' Return : True if data is present.
    ''' </summary>
    ''' <param name="AStr_Query"></param>
    ''' <param name="AStr_DbFullName"></param>
    ''' <returns></returns>
    ''' <remarks>W.R.T NTFS Manager 2.2</remarks>
    Public Function HasData(ByRef AStr_Query As String, ByRef AStr_DbFullName As String) As Boolean
        'Declare variables
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing

        ' Branches on BackEndDatabase. For Access, AStr_DbFullName is a file path. For SQL Server
        ' it is the database name given to OpenDBConnectionEx. Any other backend, or any
        ' exception, leaves the result False.
        Try

            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then

                objConnection = CreateObject("ADODB.Connection")
                objRecordset = CreateObject("ADODB.Recordset")

                objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_DbFullName)

                If objConnection.State Then

                    objRecordset.Open(AStr_Query, objConnection, ShareSelection.ScanProfileConstants.CursorType.adOpenForwardOnly, ShareSelection.ScanProfileConstants.LockType.adLockReadOnly)

                    If objRecordset.State Then
                        HasData = Not objRecordset.EOF

                        objRecordset.Close()
                    End If

                    objConnection.Close()

                End If
                'close connection and recordset
                mGlob.CloseRecordset(objRecordset, True)
                mGlob.CloseConnection(objConnection)

            ElseIf (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL) Then

                'Open a database connection
                If mGlob.OpenDBConnectionEx(objConnection, AStr_DbFullName) Then

                    If mGlob.OpenRecordsetEx(objConnection, objRecordset, AStr_Query) Then

                        If objRecordset.State Then

                            'Check for values in recordset
                            HasData = Not objRecordset.EOF

                            mGlob.CloseRecordsetEx(objRecordset)

                        End If

                    End If

                    mGlob.CloseDBConnectionEx(objConnection)

                End If
            End If

        Catch ex As Exception
            'standard error message
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, "mfunctions-DomainScanner", "HasData", "")

        Finally

            ' The close helpers run here as well, so they fire even when an exception skipped the
            ' closes above. On a normal path they are therefore called a second time.
            mGlob.CloseReportDbObjects(objConnection, objRecordset)

        End Try

    End Function
    ''' <summary>
    ''' Despite its name, this fills a DataGridView with the accounts of one server from
    ''' tblAllAccounts. Under On Error Resume Next a failing statement is skipped, so a failed query
    ''' leaves the grid unbound rather than raising.
    ''' </summary>
    Public Sub LoadAllAccountsListToListView_t(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strFilter As String, ByRef strDBName As String)
        On Error Resume Next
        Dim strSel As String
        Dim cmdSel As OleDbDataAdapter
        Dim cmdSelSQL As SqlDataAdapter
        Dim cnDB As OleDbConnection
        Dim cnDBSQL As SqlConnection
        Dim tmpDS As DataSet
        strSel = String.Empty

        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
            If ISEmpty(strFilter) Then
                strSel = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName)
            Else
                ' strFilter is inserted as given between the parentheses, so the caller must pass
                ' a ready, quoted, comma-separated list. For example, "'User','Group'" gives "in
                ' ('User','Group')". Rows are ordered by name only when a filter is given.
                strSel = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName) & " And [Account Type] in " & "(" & strFilter & ")" & " order by [Account Name]"
            End If
        ElseIf (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL) Then
            If ISEmpty(strFilter) Then
                ' On SQL Server, strDBName is used as the database qualifier and the connection is
                ' opened with an empty string. On Access, strDBName is the file passed to
                ' OpenOLEDBConnection.
                strSel = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[tblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName)
            Else
                strSel = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[tblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName) & " And [Account Type] in " & "(" & strFilter & ")" & " order by [Account Name]"
            End If
        End If

        'Initialize Object Variables
        cnDB = Nothing
        cmdSel = Nothing
        cnDBSQL = Nothing

        'Dereference the DataGridView
        objgrdview.DataSource = Nothing

        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
            'Open SelectedDomains Database
            If OpenOLEDBConnection(cnDB, strDBName) Then

                'Get all the accounts from tblAllAccounts
                cmdSel = New OleDbDataAdapter(strSel, cnDB)
                tmpDS = New DataSet
                cmdSel.Fill(tmpDS, "ResultTable")

                'Show all the Results in Grid
                objgrdview.DataSource = tmpDS.Tables("ResultTable")
            End If
            'close oledb connections
            CloseOLEDBConnection(cnDB)

        ElseIf (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL) Then
            'Open SQL Connection
            If OpenSQLConnection(cnDBSQL, String.Empty) Then

                'Get all the accounts from tblAllAccounts
                cmdSelSQL = New SqlDataAdapter(strSel, cnDBSQL)
                tmpDS = New DataSet
                cmdSelSQL.Fill(tmpDS, "ResultTable")

                'Show all the Results in Grid
                objgrdview.DataSource = tmpDS.Tables("ResultTable")

                'close DataAdapter object
                cmdSelSQL = Nothing
            End If
            'close SQL connection
            CloseSQLConnection(cnDBSQL)

        End If


    End Sub
    Private Sub AddSelectedRowsToListView(ByRef o As System.Windows.Forms.ListView, ByRef arow As System.Windows.Forms.DataGridViewRow)


        'Add the given Row collection to ListView
        'In this, displayname is given in the first column. Type in second and Sid in third.
        'Only Display and type columns will be shown in front end. 

        Try
            Dim objlvitem As ListViewItem
            ' Cell 0 holds the account name and is used as both key and text. Cell 1 holds the
            ' type, and cell 2 holds the server, which is stored in the type subitem's Tag. A
            ' Nothing cell value makes ToString throw, which is logged; if it is cell 1 or 2, the
            ' item stays in the list without its type column.
            objlvitem = o.Items.Add(arow.Cells(0).Value.ToString(), arow.Cells(0).Value.ToString(), "")

            'Check whether the count is greater 1. if count is greater, this means user item already added
            'along with sid in listview.
            If objlvitem.SubItems.Count > 1 Then
                'Display name column, first column in the Datagrid view contains sid which is used as a key. this contains,
                'the displayname. so accessing displayname from txt.
                objlvitem.SubItems(0).Text = arow.Cells(1).Value.ToString()
                objlvitem.SubItems(0).Tag = arow.Cells(2).Value.ToString()
            Else
                Dim SubItem_objlvitem As ListViewItem.ListViewSubItem
                SubItem_objlvitem = New ListViewItem.ListViewSubItem

                'Account Type
                SubItem_objlvitem.Text = arow.Cells(1).Value.ToString()

                'ServerName
                SubItem_objlvitem.Tag = arow.Cells(2).Value.ToString()
                ' A freshly added item has exactly one subitem, its own text, so this branch is
                ' the one normally taken. Inserting at index 1 makes the subitem the "Account
                ' Type" column.
                objlvitem.SubItems.Insert(1, SubItem_objlvitem)

            End If
        Catch ex As Exception
            'Standard error message
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, "mfunctions-DomainScanner", "AddSelectedRowsToListView", String.Empty)
        End Try

    End Sub

    ''' <summary>
    ''' Purpose : Function checks for the existence of list item
    ''' Input  Parameters : 1) Account name as Listview caption
    ''' Output parameters : None
    ''' Return : True if account name exists in the listview.
    ''' </summary>
    ''' <param name="objListView"></param>
    ''' <param name="strAccountName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ListItemPresent(ByVal objListView As ListView, ByVal strAccountName As String) As Boolean

        ' Matches on the item key, not the display text. ListView key lookup ignores case, so
        ' "CORP\Jdoe" and "corp\jdoe" count as the same account. An empty name, or any error under
        ' Resume Next, returns False.
        On Error Resume Next
        Dim objli As New System.Windows.Forms.ListViewItem

        'The name should not be empty

        If Not ISEmpty(strAccountName) Then
            'Search the present listview for the account name.
            Err.Clear()
            If objListView.Items.ContainsKey(strAccountName) Then
                ListItemPresent = True
            End If

        End If

    End Function

    Private Sub RemoveItemIndex(ByRef objlstview As System.Windows.Forms.ListView, ByRef listindex As Integer)
        'Remove the item of the given index.
        objlstview.Items.RemoveAt(listindex)
    End Sub

    ''' <summary>
    ''' Purpose : Function to remove selected items
    ''' Input  Parameters : 1) Selected items.
    ''' Output parameters : None
    ''' Return : None
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdRemoveAccntFromList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveAccountButton.Click

        ' After each removal, the item that moved into the removed index is selected. If the last
        ' item was removed, the new last item is selected instead. For example, removing index 4
        ' of 5 items selects index 3.
        Dim lngListviewSelectedIndex As Integer
        Dim objSelectedItem As ListViewItem

        lngListviewSelectedIndex = 0

        Try
            If lvwSelectedAccounts.Items.Count > 0 Then

                If lvwSelectedAccounts.SelectedItems.Count > 0 Then

                    'Enumerate the selected items and remove them from list view.
                    For Each objSelectedItem In lvwSelectedAccounts.SelectedItems

                        lngListviewSelectedIndex = objSelectedItem.Index
                        RemoveItemIndex(lvwSelectedAccounts, objSelectedItem.Index)
                        If lvwSelectedAccounts.Items.Count > 0 Then
                            If lvwSelectedAccounts.Items.Count > lngListviewSelectedIndex Then
                                lvwSelectedAccounts.Items(lngListviewSelectedIndex).Selected = True
                            Else
                                lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                            End If
                        End If
                    Next

                Else

                    ' With no selection, Remove only selects the last item rather than deleting
                    ' anything.
                    If lvwSelectedAccounts.Items.Count > 0 Then
                        lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                    End If
                End If
            End If

            ' The Remove button stays enabled exactly while the list has items.
            If lvwSelectedAccounts.Items.Count > 0 Then
                RemoveAccountButton.Enabled = True
            Else
                RemoveAccountButton.Enabled = False
            End If

        Catch ex As Exception
            'Standard error message
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, "mfunctions-DomainScanner", "cmdRemove_Click", String.Empty)
        End Try

    End Sub

    Public Overrides Sub Deactivate()
    End Sub

    Public Overrides Sub Save()
        ' The accounts and profile name are copied into UserProfInfoObject before the base save
        ' runs, so the base class sees the current list.
        StoreSelectedAccounts()
        MyBase.Save()
    End Sub

    Private Sub CmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddAccountButton.Click
        'Declare variables
        Dim strAccountName As String
        Dim islegalchar As Boolean
        Dim KV As String = String.Empty

        Try
            ' An empty or blank name leaves islegalchar False, so it gets the format message
            ' below.
            strAccountName = Trim(AccountNameTextBox.Text)

            If Not String.IsNullOrEmpty(strAccountName) Then

                ' "Everyone" has no backslash and would fail the Domain\Account format check, so
                ' it is accepted as is, in any casing.
                If Not String.Equals("Everyone", strAccountName, StringComparison.InvariantCultureIgnoreCase) Then
                    islegalchar = IsValidAccountName(strAccountName)
                Else
                    islegalchar = True
                End If

            End If
            If islegalchar = True Then

                'check for the existence of item in the list view
                If ListItemPresent(lvwSelectedAccounts, strAccountName) = False Then
                    ' The key is lower-cased while the display text keeps the typed casing. The
                    ' key-based duplicate check ignores case either way.
                    lvwSelectedAccounts.Items.Add(LCase(strAccountName), strAccountName, "")
                    AccountNameTextBox.Text = String.Empty
                Else
                    ErrorShow(Quotes(strAccountName) & " already exists in the list.", AccountNameTextBox, "NTFS Security Manager", ToolTipIcon.Info)
                End If
            Else
                'Display message if invalid account name is specified.
                ErrorShow("Enter a valid account name in Domain Name\Account Name format.", AccountNameTextBox, "NTFS Security Manager", ToolTipIcon.Info)
            End If

            If lvwSelectedAccounts.Items.Count > 0 Then
                RemoveAccountButton.Enabled = True
                ' The first item is selected after every add, not the newly added one. With
                ' ascending sorting, indexes shift on each insert.
                lvwSelectedAccounts.Items(0).Selected = True
            Else
                RemoveAccountButton.Enabled = False
            End If

            'Set focus back at Text box 
            If AccountNameTextBox.Enabled Then AccountNameTextBox.Focus()

        Catch ex As Exception
            'report to log file
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, "mfunctions-DomainScanner", "cmdAddAccount_Click", String.Empty)
        End Try

    End Sub

    ''' <summary>
    ''' Rules, applied to the trimmed name. The first backslash must not be the first or last
    ''' character. There must be no space right before or after it, and only one backslash. The
    ''' account part must not be ".", none of the characters in HasInvalidAccountNameChars may
    ''' appear, and the domain part must differ from the account part. For example, "CORP\jdoe"
    ''' passes. "\jdoe", "CORP\", "CORP \jdoe", "tmp\\B", "SRV\." and "CORP\CORP" all fail.
    ''' </summary>
    Public Function IsValidAccountName(ByVal strAccountName As String) As Boolean

        'Declare variables
        'W.R.T NTFS Manager 2.2

        Dim blnIsValidAccountName As Boolean
        Dim intseparatorIndex As Short
        Dim strAccountType As String
        Dim strAccount As String
        Dim TmpAccountName As String
        Try

            'Initialize variables
            blnIsValidAccountName = False

            'Initialize variables
            TmpAccountName = Trim(strAccountName)
            ' The index is stored in a Short. A name whose separator lies beyond 32767 characters
            ' overflows, which is logged and returns False.
            intseparatorIndex = TmpAccountName.IndexOf("\")

            If Not String.IsNullOrEmpty(TmpAccountName) Then
                If intseparatorIndex > 0 AndAlso intseparatorIndex <> TmpAccountName.Length - 1 Then


                    strAccountType = TmpAccountName.Substring(0, intseparatorIndex)
                    strAccount = TmpAccountName.Substring(intseparatorIndex + 1)

                    'Make the details for ex, domain name, account name, server name etc...
                    If (strAccountType.EndsWith(Space(1)) = False) AndAlso (strAccount.StartsWith(Space(1)) = False) Then

                        strAccount = Trim(strAccountType) & "\" & Trim(strAccount)

                        '\ should not occur more than once. e.g tmp\\B will give invalid account name.
                        If strAccount.IndexOf("\") = strAccount.LastIndexOf("\") AndAlso strAccount.Substring(strAccount.IndexOf("\") + 1) <> "." Then

                            If Not HasInvalidAccountNameChars(strAccount) Then

                                ' With exactly one backslash guaranteed above, the left Mid is the
                                ' domain and the right Mid is the account.
                                If Mid(strAccount, 1, (InStr(1, strAccount, "\") - 1)) <> Mid(strAccount, InStrRev(strAccount, "\") + 1) Then
                                    blnIsValidAccountName = True
                                End If

                            End If

                        End If

                    End If

                End If

            End If


        Catch ex As Exception
            'Report to standard error log file
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, "mfunctions-DomainScanner", "IsValidAccountNamer", String.Empty)
            blnIsValidAccountName = False
        Finally
            IsValidAccountName = blnIsValidAccountName
        End Try

    End Function

    ''' <summary>
    ''' ' Function checks for Invalid characters in the given name
    ''' </summary>
    ''' <param name="strAccountName"></param>
    ''' <returns></returns>
    ''' <remarks>W.R.T. NTFS Manager 2.2</remarks>
    Public Function HasInvalidAccountNameChars(ByVal strAccountName As String) As Boolean
        ' The backslash is left out of the list because it is the Domain\Account separator. A
        ' Nothing name raises, is logged, and leaves the result False.
        Try
            HasInvalidAccountNameChars = False

            If strAccountName.IndexOfAny(New [Char]() {"/"c, """"c, "["c, "]"c, ":"c, "|"c, "<"c, _
                                                       ">"c, "+"c, "="c, ";"c, ","c, "?"c, "*"c, "@"c}) = -1 Then
                HasInvalidAccountNameChars = False
            Else
                HasInvalidAccountNameChars = True
            End If

        Catch ex As Exception

            'standard error message
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, "mfunctions-DomainScanner", "HasInvalidAccountNameChars", String.Empty)

        End Try

    End Function

    ''' <summary>
    ''' Purpose : Store selected accounts
    ''' Input  Parameters : 1) Account items from the listview.
    ''' Output parameters : None
    ''' Return : None
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub StoreSelectedAccounts()

        ' The dictionary is cleared and rebuilt from the list every time. Each key is the item's
        ' display text. The value is [type, Tag of the type subitem] for items with a type column,
        ' and an empty list for typed-in accounts. LoadSelectedItems reads back the same shape.
        Try
            Dim objlistitem As ListViewItem

            'Store the profile name and the accounts of the ListView in the cache dictionary.
            UserProfInfoObject.ProfileName = ProfileNameTextBox.Text.Trim()
            UserProfInfoObject.SelectedUserAccounts.Clear()

            If lvwSelectedAccounts.Items.Count > 0 Then
                For Each objlistitem In lvwSelectedAccounts.Items

                    'Add the accounts in the listview to variable.
                    If Not UserProfInfoObject.SelectedUserAccounts.ContainsKey(objlistitem.Text) Then

                        If objlistitem.SubItems.Count > 1 Then
                            Dim llist As List(Of String) = New List(Of String)()
                            llist.Add(objlistitem.SubItems(1).Text)
                            ' Tag is an Object. It is converted to String on add, and a Nothing
                            ' Tag is added as Nothing.
                            llist.Add(objlistitem.SubItems(1).Tag)
                            UserProfInfoObject.SelectedUserAccounts.Add(objlistitem.Text, llist)
                            llist = Nothing
                        Else
                            Dim llist As List(Of String) = New List(Of String)()
                            UserProfInfoObject.SelectedUserAccounts.Add(objlistitem.Text, llist)
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            'Report to standard error log file
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, "mfunctions-DomainScanner", "StoreSelectedAccounts", String.Empty)
        End Try

    End Sub

    ''' <summary>
    ''' Called from the constructor and again from Load. Clearing the columns first keeps repeated
    ''' calls from adding duplicate columns.
    ''' </summary>
    Public Sub InitializeItems()
        ' Ascending sorting keeps the items in name order as they are added, so item indexes
        ' change on every insert.
        lvwSelectedAccounts.Sorting = Windows.Forms.SortOrder.Ascending
        lvwSelectedAccounts.Sort()

        'Clear select items in domain listview
        lvwSelectedAccounts.HideSelection = False
        lvwSelectedAccounts.LabelEdit = False
        lvwSelectedAccounts.FullRowSelect = True
        lvwSelectedAccounts.View = Windows.Forms.View.Details

        lvwSelectedAccounts.Columns.Clear()
        lvwSelectedAccounts.Columns.Add("Account Name")
        lvwSelectedAccounts.Columns.Add("Account Type")
        'set colum width
        lvwSelectedAccounts.Columns(0).Width = CInt(TwipsToPixelsX(PixelsToTwipsX(CDbl(lvwSelectedAccounts.Width)) * 0.6))
        lvwSelectedAccounts.Columns(1).Width = CInt(TwipsToPixelsX(PixelsToTwipsX(CDbl(lvwSelectedAccounts.Width)) * 0.4))
    End Sub
    ''' <summary>
    ''' Returns the row count of strTableName, optionally filtered by strCondition, which is
    ''' appended as a raw WHERE clause. It returns 0 when no row comes back and -1 after a logged
    ''' error. On a normal path the connection helpers are called again at exit1, because cnDB is
    ''' still set.
    ''' </summary>
    Public Function GetRecordCount(ByVal strTableName As String, ByVal strDatabase As String, Optional ByVal strCondition As String = "") As Integer
        'purpose : To get the number of records present in a given table
        On Error GoTo Err1
        'Input  Parameters : 1) Name of the table
        '                    2) Database Name
        '                    3) Condition (ie., Where Fieldname = "Fieldname")
        'Output parameters : None
        'Return : Number of records

        'Variable decalaration
        Dim cnDB As Object = Nothing
        Dim rsCount As Object = Nothing
        Dim blnIsConnectionOpen As Boolean = False
        Dim blnDontCloseRs As Boolean = False
        Dim intRecordCount As Integer

        'Initialize variables
        intRecordCount = 0

        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then

            blnIsConnectionOpen = NTFSManagerCommon.mGlob.OpenConnection(cnDB, strDatabase)
        Else

            blnIsConnectionOpen = NTFSManagerCommon.mGlob.OpenDBConnectionEx(cnDB, strDatabase)

        End If

        If blnIsConnectionOpen Then
            rsCount = cnDB.Execute("Select distinct count(*) as Field1 from " & strTableName & IIf(Len(strCondition) > 0, " Where " & strCondition, ""))

            If Not rsCount Is Nothing Then
                If rsCount.State Then
                    If Not rsCount.EOF Then
                        intRecordCount = rsCount.Fields("Field1").Value
                    End If

                    If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        Call NTFSManagerCommon.mGlob.CloseRecordset(rsCount, blnDontCloseRs)
                    Else
                        Call NTFSManagerCommon.mGlob.CloseRecordsetEx(rsCount)
                    End If
                End If
            End If

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                Call NTFSManagerCommon.mGlob.CloseConnection(cnDB)
            Else
                Call NTFSManagerCommon.mGlob.CloseDBConnectionEx(cnDB)
            End If
        End If
exit1:
        GetRecordCount = intRecordCount

        If Not cnDB Is Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                Call NTFSManagerCommon.mGlob.CloseConnection(cnDB)
            Else
                Call NTFSManagerCommon.mGlob.CloseDBConnectionEx(cnDB)
            End If

        End If
        If Not rsCount Is Nothing Then

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                Call NTFSManagerCommon.mGlob.CloseRecordset(rsCount, blnDontCloseRs)
            Else
                Call NTFSManagerCommon.mGlob.CloseRecordsetEx(rsCount)
            End If
        End If
        Exit Function
Err1:

        If ISEmpty(UserProfInfoObject.ErrorLogFileName) = False Then
            Call WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, "mfunctions-DomainScanner", "GetRecordCount")
        End If
        intRecordCount = -1
        Resume exit1
    End Function

    ''' <summary>
    ''' Counts rows whose [Profile Name] equals strProfileName. The name is passed as a positional
    ''' "?" parameter, not spliced into the SQL. It returns -1 after a logged error.
    ''' </summary>
    Private Function GetProfileRecordCount(ByVal strTableName As String, ByVal strDatabase As String, ByVal strProfileName As String) As Integer
        'Counts the records of the given table whose profile name matches, passing the name as a command parameter
        Dim cnDB As Object = Nothing
        Dim cmdCount As Object = Nothing
        Dim rsCount As Object = Nothing
        Dim blnIsConnectionOpen As Boolean = False
        Dim intRecordCount As Integer = 0

        Try
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                blnIsConnectionOpen = NTFSManagerCommon.mGlob.OpenConnection(cnDB, strDatabase)
            Else
                blnIsConnectionOpen = NTFSManagerCommon.mGlob.OpenDBConnectionEx(cnDB, strDatabase)
            End If

            If blnIsConnectionOpen Then
                cmdCount = CreateObject("ADODB.Command")
                cmdCount.ActiveConnection = cnDB
                cmdCount.CommandText = "Select distinct count(*) as Field1 from " & strTableName & " Where [Profile Name] = ?"
                'adVarWChar = 202, adParamInput = 1
                cmdCount.Parameters.Append(cmdCount.CreateParameter("ProfileName", 202, 1, Math.Max(Len(strProfileName), 1), strProfileName))
                rsCount = cmdCount.Execute()

                If Not rsCount Is Nothing Then
                    If rsCount.State Then
                        If Not rsCount.EOF Then
                            intRecordCount = rsCount.Fields("Field1").Value
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            If ISEmpty(UserProfInfoObject.ErrorLogFileName) = False Then
                Call WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, "mfunctions-DomainScanner", "GetRecordCount")
            End If
            intRecordCount = -1
        Finally
            If Not rsCount Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    Call NTFSManagerCommon.mGlob.CloseRecordset(rsCount, False)
                Else
                    Call NTFSManagerCommon.mGlob.CloseRecordsetEx(rsCount)
                End If
            End If
            cmdCount = Nothing
            If Not cnDB Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    Call NTFSManagerCommon.mGlob.CloseConnection(cnDB)
                Else
                    Call NTFSManagerCommon.mGlob.CloseDBConnectionEx(cnDB)
                End If
            End If
        End Try

        Return intRecordCount
    End Function

    ''' <summary>
    ''' Picks the saved-profiles table name for the backend. Any nonzero count, including the error
    ''' value -1, means the profile exists.
    ''' </summary>
    Private Function IsSavedProfileExists(ByVal strDbFullName As String, ByVal strProfileName As String) As Boolean
        'Variable declaration
        Dim strTable As String

        'Initialize variables
        strTable = String.Empty

        Try
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                strTable = "[tblUserSavedProfiles]"
            Else
                strTable = "[SCPRUSERtblUserSavedProfiles]"
            End If

            'Check for the profile name
            If GetProfileRecordCount(strTable, strDbFullName, strProfileName) Then
                IsSavedProfileExists = True
            Else
                IsSavedProfileExists = False
            End If

        Catch ex As Exception
            'standard error message
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, "mfunctions-DomainScanner", "IsSavedProfileExists", Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Purpose : Reload the selected controls.
    ''' Input  Parameters : None
    ''' Output parameters : None
    ''' Return : None
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Load()

        ' Only LoadProfile mode repopulates the page from the stored profile. In other modes the
        ' list is left as it is. An exception before MyBase.Load skips the base load.
        Try
            'Initialize the local variables
            Dim strSelectedUserAccount As String
            Dim strAccountType As List(Of String)

            'If operation is load profile, add all the selected accounts of the profile into listview.
            If UserProfInfoObject.OperationMode = UserProfileInfo.Modes.Edit Then

                InitializeItems()
                'Clear the listview
                lvwSelectedAccounts.Items.Clear()

                'Add the selected accounts to the listview.
                For Each strSelectedUserAccount In UserProfInfoObject.SelectedUserAccounts.Keys()
                    strAccountType = New List(Of String)
                    ' TryGetValue replaces the new list with the stored one. That list can be
                    ' empty for accounts that were typed in.
                    UserProfInfoObject.SelectedUserAccounts.TryGetValue(strSelectedUserAccount, strAccountType)
                    Call LoadSelectedItems(lvwSelectedAccounts, strSelectedUserAccount, strAccountType)
                Next

                If lvwSelectedAccounts.Items.Count > 0 Then
                    RemoveAccountButton.Enabled = True
                End If

                'Assign the value to profile name from the dictionary variable. This gives the selected Profile Name
                ProfileNameTextBox.ReadOnly = True
                ProfileNameTextBox.BackColor = Color.White
                ProfileNameTextBox.Text = UserProfInfoObject.ProfileName
            End If

            MyBase.Load()

        Catch ex As Exception
            'Report to standard error log file
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, "mfunctions-DomainScanner", "Load", Nothing)
        End Try

    End Sub
    ''' <summary>
    ''' Rebuilds one item from the shape written by StoreSelectedAccounts. Element 0 becomes the
    ''' "Account Type" text and element 1 its Tag. A Nothing or shorter list leaves those values
    ''' empty.
    ''' </summary>
    Public Sub LoadSelectedItems(ByRef objlistview As System.Windows.Forms.ListView, ByRef strAccountName As String, ByVal strAccounType As List(Of String))

        Dim objlvitem As New ListViewItem

        Try

            'check for item presence in listview.
            If ListItemPresent(objlistview, strAccountName) = False Then

                'Adding the item to listview. Display, server and account type will be shown.
                objlvitem = objlistview.Items.Add(strAccountName, strAccountName, "")

                'Assign type and server values in listview.
                'Here, type and account type will be shown in the front end.
                'Serve name will be taken as a server name.

                If objlvitem.SubItems.Count > 1 Then

                    If strAccounType IsNot Nothing AndAlso strAccounType.Count > 0 Then
                        objlvitem.SubItems(0).Text = strAccounType(0).ToString()
                        If strAccounType.Count >= 2 Then
                            objlvitem.SubItems(0).Tag = strAccounType(1).ToString()
                        End If
                    End If
                Else
                    Dim SubItem_objlvitem As ListViewItem.ListViewSubItem
                    SubItem_objlvitem = New ListViewItem.ListViewSubItem

                    'Account Type
                    If strAccounType IsNot Nothing AndAlso strAccounType.Count > 0 Then
                        SubItem_objlvitem.Text = strAccounType(0).ToString()
                        If strAccounType.Count >= 2 Then
                            SubItem_objlvitem.Tag = strAccounType(1).ToString()
                        End If
                    End If
                    objlvitem.SubItems.Insert(1, SubItem_objlvitem)
                    SubItem_objlvitem = Nothing
                End If

            End If


        Catch ex As Exception
            'report to log file
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, "mfunctions-DomainScanner", "LoadSelectedItems", Nothing)
        End Try

    End Sub
    Private Sub txtSpecifyAccountName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles AccountNameTextBox.KeyDown
        Try
            'when enter key is pressed, the account is added.
            If e.KeyCode = Keys.Return AndAlso AccountNameTextBox.Focused Then
                'Enter key press sends the call to Add button click
                CmdAdd_Click(New System.Object(), New System.EventArgs())
            End If

        Catch ex As Exception
            'Report to standard error log file
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, "mfunctions-DomainScanner", "txtSpecifyAccountName_KeyDown", Nothing)
        End Try
    End Sub

    Private Sub txtFind_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try

            If e.KeyCode = Keys.Return Then
            End If

        Catch ex As Exception
            'Report to standard error log file
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, "mfunctions-DomainScanner", "txtFind_KeyDown", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Purpose : Function to perform browse and select operation.
    ''' Input  Parameters : Click on Browse button
    ''' Output parameters : None
    ''' Return : None
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdBrowse_Click_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BrowseButton.Click

        'w.r.t NTFS Manager 2.2

        Dim frmDomServ As New frmAccLoadDlg
        Dim DiagResult As DialogResult = Nothing

        Try
            'Loads all servers and associated domains from active directory to listview.
            DiagResult = frmDomServ.ShowDialog()

            ' Accounts are collected only when the dialog returns OK. Cancel leaves the list
            ' unchanged.
            If DiagResult = Windows.Forms.DialogResult.OK Then
                'Loop through each and every item in the treeview and collect the selected domains.
                'Take only selected servers under each domain.
                CollectSelectedUsers(frmDomServ.tvwUserListServers, False, False)
            End If
            frmDomServ.Dispose()
            frmDomServ = Nothing

            If lvwSelectedAccounts.Items.Count > 0 Then
                RemoveAccountButton.Enabled = True
                lvwSelectedAccounts.Items(0).Selected = True
            Else
                RemoveAccountButton.Enabled = False
            End If
        Catch ex As Exception
            'Report to standard error log file
            Call mGlob.WriteToLog(Err.Number, Err.Description, "mfunctions-DomainScanner", "cmdBrowse_Click_Click")
        End Try

    End Sub
    ''' <summary>
    ''' A node counts as a selected account when its ImageKey is "checked1" and its Tag is neither
    ''' "server" nor "scanserver". Only tags that start with the marker prefix are added. The tag
    ''' with the marker removed and trimmed becomes the "Account Type" text.
    ''' </summary>
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As System.Windows.Forms.TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        'purpose : Collect the checked nodes whose image index is 5.  5 represents check box
        'Input  Parameters : 1) Treeview to be processed.
        '                     2) Value of current node.
        'Output parameters : None
        'Return : None

        'Variable declaration
        Dim objTreeViewNode As System.Windows.Forms.TreeNode
        Dim lonServerFirstSlash As Integer
        Dim boltagvalue As Boolean
        Dim strServerDetails As String
        Dim strDomainName As String
        Dim strDomain As String
        Dim strUserName As String
        Dim strPassword As String

        strDomainName = String.Empty
        strDomain = String.Empty
        strUserName = String.Empty
        strPassword = String.Empty
        lonServerFirstSlash = 0
        boltagvalue = False

        Try
            'Take all the nodes of treeview 'trvShareKey' 
            For Each objTreeViewNode In trvShareFolder.Nodes
                'if tag is not containing "\\" at the beginning or empty, the node contains domainname as text and !
                'should not be processed.
                If Not objTreeViewNode Is Nothing And objTreeViewNode.ImageKey = "checked1" And (Not (objTreeViewNode.Tag = "server" Or objTreeViewNode.Tag = "scanserver")) Then
                    strServerDetails = objTreeViewNode.Tag
                End If
                ' so if node is checked, tag is not empty and there are \\ in the beginning of tag, the user or group account is a selected node.
                If objTreeViewNode.ImageKey = "checked1" And (Not (objTreeViewNode.Tag = "server" Or objTreeViewNode.Tag = "scanserver")) Then

                    strUserName = objTreeViewNode.Tag
                    'Variable assignment

                    strDomainName = strUserName.Replace("*$^&@", "").Trim()

                    If Not (blnIsCanelled) Then
                        If (Not String.IsNullOrEmpty(strUserName) AndAlso strUserName.StartsWith("*$^&@")) Then
                            'Insert the value from PresentNode to the listview before removing tags but after adding domain.
                            AddCollectedUsersToListview(lvwSelectedAccounts, objTreeViewNode.Text, strDomainName, "")
                        End If
                    End If
                End If
                'Call the recursive function I.
                SearchSharesSubNodesUsers(objTreeViewNode, blnIsCanelled, blnCollect)
            Next objTreeViewNode
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "mfunctions-DomainScanner", "CollectSelectedUsers")
        End Try

    End Sub
    ''' <summary>
    ''' Recursive walk over a node and all its descendants, using the same checked-node and marker
    ''' rules as CollectSelectedUsers. Every child is examined both in the loop below and again when
    ''' recursed into. ListItemPresent prevents the duplicate adds.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As System.Windows.Forms.TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        'purpose : Collect the subnodes of the checked node
        'Input  Parameters : 1) Value of current node.
        'Output parameters : None
        'Return : None

        'Variable declaration
        Dim objTreeViewNode As System.Windows.Forms.TreeNode
        Dim strServerDetails As String
        Dim strServerFirstSlash As String
        Dim lonServerFirstSlash As Integer
        Dim boltagvalue As Boolean
        Dim strDomainName As String
        Dim strDomain As String
        Dim strUserName As String
        Dim strPassword As String

        'Initialize local variables
        strServerDetails = String.Empty
        strServerFirstSlash = String.Empty
        strDomainName = String.Empty
        strDomain = String.Empty
        strUserName = String.Empty
        strPassword = String.Empty
        lonServerFirstSlash = 0
        boltagvalue = False

        Try

            'Take all the checked nodes
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" And (Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver")) Then
                strServerDetails = PresentNode.Tag
            End If
            ' so if node is checked, tag is not empty and there are \\ in the beginning of tag, the node is a selected node.
            If PresentNode.ImageKey = "checked1" And (Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver")) Then
                strUserName = PresentNode.Tag

            End If
            ' When PresentNode is not a checked account node, strUserName stays empty and nothing
            ' is added for it.
            strDomainName = strUserName.Replace("*$^&@", "").Trim()
            If Not (blnIsCancelled) Then
                If (Not String.IsNullOrEmpty(strUserName) AndAlso strUserName.StartsWith("*$^&@")) Then
                    'Insert the value from PresentNode to the listview before removing tags but after adding domain.
                    AddCollectedUsersToListview(lvwSelectedAccounts, PresentNode.Text, strDomainName, PresentNode.Parent.Parent.Text)

                End If
            End If

            If PresentNode.Nodes.Count > 0 Then
                For Each objTreeViewNode In PresentNode.Nodes
                    If Not objTreeViewNode Is Nothing Then

                        'if tag is not containing "\\" at the beginning or empty, the node contains domainname as text and !
                        'should not be processed.

                        strServerFirstSlash = String.Empty

                        strServerFirstSlash = CType(objTreeViewNode.Tag, String)
                        strDomain = String.Empty

                        ' so if node is checked, tag is not empty and there are \\ in the beginning of tag, the node is a selected node.
                        If objTreeViewNode.ImageKey = "checked1" And (Not (objTreeViewNode.Tag = "server" Or objTreeViewNode.Tag = "scanserver")) Then
                            strUserName = objTreeViewNode.Tag

                            'Check whether selected or not. If it is selected, display that user at selected Listing
                            strDomainName = strUserName.Replace("*$^&@", "").Trim()
                            If Not (blnIsCancelled) Then
                                If (Not String.IsNullOrEmpty(strUserName) AndAlso strUserName.StartsWith("*$^&@")) Then
                                    'Insert the value from PresentNode to the listview before removing tags but after adding domain.
                                    AddCollectedUsersToListview(lvwSelectedAccounts, objTreeViewNode.Text, strDomainName, objTreeViewNode.Parent.Parent.Text)

                                End If
                            End If
                        End If
                    End If
                    'Call the recursive function I.
                    SearchSharesSubNodesUsers(objTreeViewNode, blnIsCancelled, blnCollect)
                Next objTreeViewNode
            End If

        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "mfunctions-DomainScanner", "SearchSharesSubNodes")
        End Try

    End Sub
    Private Sub AddCollectedUsersToListview(ByRef objListView As System.Windows.Forms.ListView, ByRef strUserName As String, ByRef strMainServer As String, ByVal strDomain As String)
        'purpose : Adds the given values to the listview.
        'Input  Parameters : 1) Listview
        '                    2) UserName
        '                    3) MainServerName
        'Output parameters : None
        'Return : None

        Try

            'Add the values sent as arguments to the listview object.
            'Check for the presence of the user in listview and then add it.
            If ListItemPresent(lvwSelectedAccounts, strUserName) = False Then


                ' An account already in the list, compared by key and ignoring case, is skipped.
                AddSelectedAccounts(lvwSelectedAccounts, strUserName, strMainServer, strDomain)

                'Set the focus back to added item.
                lvwSelectedAccounts.Items(strUserName).Selected = True

            End If

        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "mfunctions-DomainScanner", "AddCollectedUsersToListview")
        End Try

    End Sub
    ''' <summary>
    ''' The key and display text are both strName. strServerName becomes the "Account Type" column
    ''' text and strDomain its Tag, which StoreSelectedAccounts later saves as the second list
    ''' element.
    ''' </summary>
    Private Sub AddSelectedAccounts(ByRef objlstview As System.Windows.Forms.ListView, ByVal strName As String, ByVal strServerName As String, strDomain As String)

        Dim lstItem As System.Windows.Forms.ListViewItem

        'Both Key and displayname will be same.
        lstItem = objlstview.Items.Add(strName, strName, "")

        'Check whether the count is greater 1. if count is greater, this means user item already added
        'along with sid in listview.
        If lstItem.SubItems.Count > 1 Then
            'first is type and second is servername

            lstItem.SubItems(0).Text = strServerName
            lstItem.SubItems(0).Tag = strDomain
        Else
            Dim SubItem_objlvitem As ListViewItem.ListViewSubItem
            SubItem_objlvitem = New ListViewItem.ListViewSubItem

            'Account Type
            SubItem_objlvitem.Text = strServerName
            SubItem_objlvitem.Tag = strDomain
            lstItem.SubItems.Insert(1, SubItem_objlvitem)

        End If
    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectedAccountsLabel.Click

    End Sub

    Private Sub txtSpecifyAccountName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AccountNameTextBox.TextChanged

    End Sub
End Class
End Namespace
