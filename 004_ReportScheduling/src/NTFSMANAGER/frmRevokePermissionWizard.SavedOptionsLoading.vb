' Restores a saved revoke report into the Revoke Permission wizard and loads account data from the
' back-end database. Each database routine checks ADConnectionManager.BackEndDatabase: the MDB
' branch uses ADODB or OleDb objects, and the SQL branch uses the Ex helpers or SqlClient with a
' table-name prefix. The report name selects the saved options, the ACE types and the permission
' names, and these are copied onto the form's radios, check boxes and permission tree. The
' recursive tree search checks permission nodes by case-insensitive text. The status updater's
' start event runs the account-loading work for the selected domain controllers and workstations.
#Region " Imports "

Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.FileIO
Imports System.Collections.Generic
Imports System.Drawing.Color
Imports System.ComponentModel
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports NTFSMANAGER.NTFSManagerCommon
Imports NTFSManagerCommon.mGlob
Imports System.Management
Imports Microsoft.VisualBasic.PowerPacks
Imports System.DirectoryServices
Imports System.Security.AccessControl
Imports Pelvera.Win32
Imports Pelvera.NTFSManager.Analyser
Imports System.Net.Mail
Imports Pelvera.Windows.Application.UI
Imports System.Security.Permissions
Imports System.Activities.Expressions
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports System.Collections.ObjectModel
Imports ReportScheduling

#End Region

Namespace NTFSMANAGER
Partial Public Class frmRevokePermissionWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies one report's saved revoke options onto the wizard's radio buttons and check boxes.
    ''' Only four of the seven flags filled by GetSelectedRevokeOptions are read afterwards.
    ''' </summary>
    Private Sub LoadRevokeOptions(ByVal m_PermissionsReportName As String)
        Dim bFolderOnly As Boolean
        Dim bFolderAndFile As Boolean = False
        Dim bFoldersSubFolderFiles As Boolean = False
        Dim bTargetPath As Boolean = False
        Dim bNetShareonFolderPath As Boolean = False
        Dim bSkipReadOnly As Boolean = False
        Dim bInclueSubFolders As Boolean = False
        ' Every flag starts False and is passed by reference, so a flag the lookup does not set
        ' selects the Else branch below.
        Call GetSelectedRevokeOptions(m_PermissionsReportName, bFolderOnly, bFolderAndFile, bFoldersSubFolderFiles, bTargetPath, bNetShareonFolderPath, bSkipReadOnly, bInclueSubFolders)
        ' Choosing the files radio also empties lvwSelectedAccounts, so switching a report away
        ' from folder-only drops accounts already listed.
        If bFolderOnly = True Then
            ApplyToFolderRadio.Checked = True
        Else
            ApplyToFilesRadio.Checked = True
            lvwSelectedAccounts.Items.Clear()
        End If
        ' When the saved scope covers folders, subfolders and files, the scope group is locked so
        ' the restored choice cannot be changed there.
        If bFoldersSubFolderFiles = True Then
            ReplaceRadio.Checked = True
            ScopeGroupBox.Enabled = False
        Else
            InheritRadio.Checked = True
            ScopeGroupBox.Enabled = True
        End If
        ' Only the True branch enables the permission tree and the three check boxes. The Else
        ' branch leaves their Enabled state as it was.
        If bSkipReadOnly = True Then
            ApplyToAllRadio.Checked = True
            TreeViewPermissions.Enabled = True
            InheritCheckBox.Enabled = True
            DenyCheckBox.Enabled = True
            ReplaceCheckBox.Enabled = True
        Else
            ApplyToSubfoldersRadio.Checked = True
        End If
        ' This only ever sets ReplaceCheckBox; a False flag does not clear a check left from
        ' earlier.
        If bInclueSubFolders = True Then
            ReplaceCheckBox.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Reads the host or profile saved for a task and object type from tblHostsListForObjectEnum
    ''' and returns it through the ByRef parameters.
    ''' </summary>
    Private Sub LoadSelectedProfileForObjectEnum(ByRef m_intHostOption As Integer, ByVal m_strTaskName As String,
                          ByVal m_strEnumObjType As String, ByRef m_strProfileName As String)
        Dim l_bEOF As Boolean = False
        Dim l_connection As Object = Nothing
        Dim l_recordset As Object = Nothing
        Dim l_bState As Boolean = False
        Dim l_bOpen As Boolean = False
        Dim l_strSQLQuery As String = Nothing
        Dim strTableRes As String = String.Empty
        Try
            Cursor.Current = Cursors.WaitCursor
            ' For MDB, strTableRes stays empty, so the query names the table without a prefix. Any
            ' other backend value leaves l_bOpen False, and the method reads nothing.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                l_connection = CreateObject("ADODB.Connection")
                l_bOpen = OpenConnection(l_connection, GObj_DataHandler.DbName("Power Search"))
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                l_bOpen = OpenDBConnectionEx(l_connection, GObj_DataHandler.SingleSQLDbName("Power Search"))
                strTableRes = GObj_DataHandler.GetTableResName("Power Search")
            End If

            ' The task name and the object type are spliced into the SQL text through Quotes
            ' rather than passed as parameters.
            l_strSQLQuery = "Select distinct * from [" & strTableRes & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(m_strTaskName) & " And [Enum Object Type] = " & Quotes(m_strEnumObjType)

            If l_bOpen = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    l_recordset = CreateObject("ADODB.Recordset")
                    l_bState = OpenRecordSet(l_recordset, l_strSQLQuery, l_connection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                    l_bState = OpenRecordsetEx(l_connection, l_recordset, l_strSQLQuery)
                End If
                If l_bState = True Then
                    l_bEOF = l_recordset.EOF
                    ' Each row overwrites both outputs, so with several matches the last row read
                    ' wins. With no rows, the caller's values are left unchanged.
                    Do While Not l_recordset.EOF
                        ' A NULL HostOption counts as 0, which selects the Host Name column below.
                        If Not IsDBNull(l_recordset("HostOption").Value) Then
                            m_intHostOption = l_recordset("HostOption").Value
                        Else
                            m_intHostOption = 0
                        End If
                        ' A positive HostOption means a profile was saved. For example, HostOption
                        ' 2 returns ProfileName, while 0 or NULL returns Host Name. A NULL in the
                        ' chosen column gives "".
                        If m_intHostOption > 0 Then
                            If Not IsDBNull(l_recordset("ProfileName").Value) Then
                                m_strProfileName = l_recordset("ProfileName").Value
                            Else
                                m_strProfileName = ""
                            End If
                        Else
                            If Not IsDBNull(l_recordset("Host Name").Value) Then
                                m_strProfileName = l_recordset("Host Name").Value
                            Else
                                m_strProfileName = ""
                            End If
                        End If
                        l_recordset.MoveNext()
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Call CloseRecordset(l_recordset, True)
                    Else
                        Call CloseRecordsetEx(l_recordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call CloseConnection(l_connection)
                Else
                    Call CloseDBConnectionEx(l_connection)
                End If
            End If
            ' Passing 0 to LockWindowUpdate releases any window-drawing lock before the cursor is
            ' restored.
            Call LockWindowUpdate(0)
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            ' On failure, the error is logged and the shared helper closes whichever connection
            ' and recordset were opened.
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "LoadSelectedProfileForObjectEnum")
            mGlob.CloseReportDbObjects(l_connection, l_recordset)
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Writes the include-subfolder choice and the depth into columns 1 and 2 of an account row and
    ''' into the matching SharedFolderOptions entry. It does nothing if item is Nothing.
    ''' </summary>
    Private Sub UpdateAccountListItem(ByRef item As ListViewItem, ByRef m_strAccountName As String, ByRef bIncludeSubFolder As Boolean, ByRef bSubFolderLevel As Int16, ByRef colAllAccountsEnumHostForRevPerm As Microsoft.VisualBasic.Collection)
        Dim objRevokeHostSelOption As SharedFolderOptions
        If Not (item Is Nothing) Then
            ' The collection is keyed by the lowercased account name. A missing key makes
            ' Collection.Item throw, and this method has no handler.
            objRevokeHostSelOption = colAllAccountsEnumHostForRevPerm.Item(LCase(m_strAccountName))
            ' Column 1 shows the Boolean as text ("True" or "False"). Because column 1 exists
            ' after this step, the later Insert at index 2 appends.
            If item.SubItems.Count > 1 Then
                item.SubItems(1).Text = bIncludeSubFolder
            Else
                item.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, bIncludeSubFolder))
            End If
            If bIncludeSubFolder = True Then
                ' A depth of 3 shows "3" and stores level 3, and 0 shows "All" and stores 0. A
                ' negative depth matches neither branch, so column 2 and the options object stay
                ' unchanged.
                If bSubFolderLevel > 0 Then
                    If item.SubItems.Count > 2 Then
                        item.SubItems(2).Text = bSubFolderLevel
                    Else
                        item.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, bSubFolderLevel))
                    End If
                    objRevokeHostSelOption.IncludeSubFolders = bIncludeSubFolder
                    objRevokeHostSelOption.SubFolderLevel = bSubFolderLevel
                ElseIf bSubFolderLevel = 0 Then
                    If item.SubItems.Count > 2 Then
                        item.SubItems(2).Text = "All"
                    Else
                        item.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                    End If
                    objRevokeHostSelOption.IncludeSubFolders = bIncludeSubFolder
                    objRevokeHostSelOption.SubFolderLevel = 0
                End If
            ElseIf bIncludeSubFolder = False Then
                If item.SubItems.Count > 2 Then
                    item.SubItems(2).Text = "Not Applicable"
                Else
                    item.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "Not Applicable"))
                End If
                objRevokeHostSelOption.IncludeSubFolders = bIncludeSubFolder
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ticks the ACE-type check boxes from the report's saved list. The ElseIf order gives "Allow"
    ''' priority: a list holding both "Allow" and "Deny" ticks only InheritCheckBox, and "Both" is
    ''' reached only when neither is present.
    ''' </summary>
    Public Sub InitializeSelectedAceType(ByVal ReportName As String)
        Dim alSelectedAceType As New List(Of String)
        Try
            Call GetSelectedAceListforRevoke(ReportName, alSelectedAceType)
            If alSelectedAceType.Contains("Allow") Then
                InheritCheckBox.Checked = True
            ElseIf alSelectedAceType.Contains("Deny") Then
                DenyCheckBox.Checked = True
            ElseIf alSelectedAceType.Contains("Both") Then
                InheritCheckBox.Checked = True
                DenyCheckBox.Checked = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "InitializeSelectedAceType")
        End Try
    End Sub

    ''' <summary>
    ''' Ticks a tree node for each saved permission name, searching the whole TreeViewPermissions
    ''' tree once per name.
    ''' </summary>
    Public Sub InitializePermissionSelection(ByVal ReportName As String)
        Dim alSelectedPermissions As New List(Of String)
        Dim permString As String
        Try
            Call GetSelectedPermissionsforRevoke(ReportName, alSelectedPermissions)
            For Each permString In alSelectedPermissions
                Call SelectPermissions(TreeViewPermissions, permString)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "InitializePermissionSelection")
        End Try
    End Sub

    Public Sub IntializeReportInfo(ByVal ReportName As String, ByVal ReportDescription As String)
        Try
            NameTextBox.Text = ReportName
            NameTextBox.ReadOnly = True
            SearchTextBox.Text = ReportDescription
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "IntializeReportInfo")
        End Try
    End Sub

    ''' <summary>
    ''' Walks the top-level nodes and searches each subtree that does not match. Matches found in
    ''' earlier subtrees are ticked too, because the recursion does not stop this loop.
    ''' </summary>
    Public Sub SelectPermissions(ByRef trvItems As TreeView, ByVal ItemToSelect As String)
        'Find permtree view node and check;
        Dim SubNode As TreeNode
        Try
            For Each SubNode In trvItems.Nodes
                ' The comparison ignores case under invariant culture, so "full control" ticks a
                ' node labelled "Full Control". Setting Checked raises the TreeView's check
                ' events.
                If String.Equals(SubNode.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase) Then
                    SubNode.Checked = True
                    Exit For
                Else
                    Call SelectSubNodePermissions(SubNode, ItemToSelect)
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SelectPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first search below SubNode. Among the children, it ticks the first one whose text
    ''' matches and does not descend into that child.
    ''' </summary>
    Public Sub SelectSubNodePermissions(ByRef SubNode As TreeNode, ByVal ItemToSelect As String)
        Dim ChNode As TreeNode
        Try
            ' A node that is already ticked and matches is left as it is, and its children are not
            ' searched.
            If SubNode.Checked = True Then
                If String.Equals(SubNode.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase) Then
                    SubNode.Checked = True
                    Exit Sub
                End If
            End If
            ' Each child that does not match is searched recursively, so the search covers the
            ' whole subtree until a match ends a sibling loop.
            If SubNode.Nodes.Count > 0 Then
                For Each ChNode In SubNode.Nodes
                    If String.Equals(ChNode.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase) Then
                        ChNode.Checked = True
                        Exit For
                    Else
                        Call SelectSubNodePermissions(ChNode, ItemToSelect)
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SelectSubNodePermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Counts the rows in tblRevokeSearchReports for the given task name. It returns True only when
    ''' the count is 0, so an existing report, a failed connection or an error all return False.
    ''' </summary>
    Private Function IsValidSearchReport(ByVal strReportName As String) As Boolean
        Dim ConnectADO As Object = Nothing
        Dim Recordset As Object = Nothing
        Dim bOpen As Boolean = False
        Dim bEOF As Boolean = False
        Dim strtableres As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ConnectADO = CreateObject("ADODB.Connection")
                bOpen = OpenConnection(ConnectADO, GObj_DataHandler.DbName("Permission Manager"))
                If bOpen = True Then
                    Recordset = CreateObject("ADODB.Recordset")
                    ' The Recordset created above is replaced by the one that Execute returns, and
                    ' that recordset holds the single FldCount value.
                    Recordset = ConnectADO.Execute("Select count(*) as FldCount from [tblRevokeSearchReports] where [TaskName]=" & Quotes(strReportName))
                    If Recordset.state Then
                        If Recordset("FldCount").Value = 0 Then
                            bEOF = True
                        ElseIf Recordset("FldCount").Value > 0 Then
                            bEOF = False
                        End If
                    End If
                End If
            Else
                ' Unlike the other methods, this Else branch treats every backend other than MDB
                ' as SQL.
                bOpen = OpenDBConnectionEx(ConnectADO, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
                strtableres = GObj_DataHandler.GetTableResName("Permission Manager")
                If bOpen = True Then
                    Recordset = CreateObject("ADODB.Recordset")
                    Recordset = ConnectADO.Execute("Select count(*) as FldCount from [" & strtableres & "tblRevokeSearchReports] where [TaskName]=" & Quotes(strReportName))
                    If Recordset.state Then
                        If Recordset("FldCount").Value = 0 Then
                            bEOF = True
                        ElseIf Recordset("FldCount").Value > 0 Then
                            bEOF = False
                        End If
                    End If
                End If
            End If
            Call mGlob.CloseReportDbObjects(ConnectADO, Recordset)
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "IsValidSearchReport")
        End Try
        Return bEOF
    End Function

    ''' <summary>
    ''' Fills the Enumerator database with the users and groups of one domain, using the credentials
    ''' stored for that domain.
    ''' </summary>
    Private Sub CollectAllUserAndGroupAccounts(ByVal strReportName As String, ByVal strDomainName As String)
        Try
            Dim objEnumerator As NTFSManagerAnalyser.Enumerator
            ' Sets the resource and tab on the shared data handler before the enumerator receives
            ' that handler.
            GObj_DataHandler.GStr_Resource = "Reports"
            GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
            objEnumerator = New NTFSManagerAnalyser.Enumerator
            objEnumerator.GObj_DataHandler = GObj_DataHandler
            objEnumerator.ConnectionMGRObject = gobjConnectionMGR
            objEnumerator.PermissionsReportFolderNameWindowHandle = Me.Handle.ToInt32
            ' Makes sure the Enumerator database or tables exist before the enumerator runs.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            Dim strDomainUserName As String = String.Empty
            Dim strPassword As String = String.Empty
            ' The user name and password are filled by reference and passed straight to
            ' CollectUsersAndGroups.
            ADConnectionManager.GetUserNamePasswordForDomain(strDomainName, strDomainUserName, strPassword)
            objEnumerator.CollectUsersAndGroups(strReportName, strDomainName, strDomainUserName, strPassword, False)
            objEnumerator = Nothing
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "CollectAllUserAndGroupAccounts")
        End Try
    End Sub

    ''' <summary>
    ''' Binds the grid to the tblDCAllAccounts rows saved for one server. For MDB, strDBName is the
    ''' database opened. For SQL, it qualifies the table name and the connection is opened with "".
    ''' </summary>
    Public Sub LoadDCAllAccountsListToListView(ByRef objgrdview As System.Windows.Forms.DataGridView, ByRef strServerName As String, ByRef strDBName As String)
        ' With On Error Resume Next, a failing step is skipped and the next one runs, so the
        ' connection is still closed and no error reaches the caller.
        On Error Resume Next
        Dim strSqlStmt As String = String.Empty
        Dim objDataAdapter As OleDbDataAdapter
        Dim objConnection As OleDbConnection
        Dim objSqlConnection As SqlConnection
        Dim objdataset As DataSet
        Dim objSqlDataAdapter As SqlDataAdapter
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            strSqlStmt = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = ?"
        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
            ' Doubling any "]" keeps the database name inside its brackets in the three-part table
            ' name.
            strSqlStmt = "Select [Account Name],[Account Type],[ServerName] from [" & Replace(strDBName, "]", "]]") & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] = @ServerName"
        End If

        objConnection = Nothing
        objDataAdapter = Nothing
        objSqlConnection = Nothing
        ' The grid is unbound first, so a failed open leaves it empty instead of showing an
        ' earlier server's rows.
        objgrdview.DataSource = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If OpenOLEDBConnection(objConnection, strDBName) = True Then
                objDataAdapter = New OleDbDataAdapter(strSqlStmt, objConnection)
                ' OleDb matches the "?" placeholder by position, so this parameter name is not
                ' used. The stored value carries a "\\" prefix: server DC01 is looked up as
                ' "\\DC01".
                objDataAdapter.SelectCommand.Parameters.AddWithValue("@ServerName", "\\" & strServerName)
                objdataset = New DataSet
                objDataAdapter.Fill(objdataset, "ResultTable")
                objgrdview.DataSource = objdataset.Tables("ResultTable")
            End If
            Call CloseOLEDBConnection(objConnection)
        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
            If OpenSQLConnection(objSqlConnection, "") = True Then
                objSqlDataAdapter = New SqlDataAdapter(strSqlStmt, objSqlConnection)
                objSqlDataAdapter.SelectCommand.Parameters.AddWithValue("@ServerName", "\\" & strServerName)
                objdataset = New DataSet
                objSqlDataAdapter.Fill(objdataset, "ResultTable")
                objgrdview.DataSource = objdataset.Tables("ResultTable")
                objSqlDataAdapter = Nothing
            End If
            Call CloseSQLConnection(objSqlConnection, False)
        End If
    End Sub

    ''' <summary>
    ''' Only records the request in _cancelRequested; this handler does not stop any work itself.
    ''' </summary>
    Private Sub HandleProcessCancel(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessCancelEventArgs) Handles objStatusUpdater.ProcessCancel
        _cancelRequested = True
    End Sub

    ''' <summary>
    ''' Runs the work named in the event arguments while the status window shows a marquee with
    ''' cancel turned off. Unknown process names do nothing.
    ''' </summary>
    Private Sub HandleProcessStart(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        Dim strDCServerName As String
        Dim strWksName As String
        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True
        Try
            Select Case e.ProcessName
                Case "AddItems"
                    Call AddAllItems()
                Case "AddAllDCAccounts"
                    For Each strDCServerName In SelectedDC.Keys
                        ' IIf evaluates both arguments, so DbName and SingleSQLDbName are both
                        ' called on every pass, and the backend decides which name is used. Domain
                        ' controllers are processed before workstations.
                        Call AddDCAllAccountsListToListView(strDCServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")))
                    Next
                    For Each strWksName In SelectedWk.Keys
                        Call AddAllWksAccountsListToListView(strWksName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")))
                    Next
            End Select
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "objStatusUpdater_ProcessStart")
        End Try
    End Sub

    Public Sub AddAllItems()
        Try

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "AddAllItems")
        End Try
    End Sub
End Class
End Namespace
