' Holds the account-selection and report-lookup logic of the revoke permission wizard form,
' working against a backend that ADConnectionManager.BackEndDatabase sets to either an Access
' (MDB) file or SQL Server. Each method that queries data branches on that setting: the MDB path
' uses bare table names, while the SQL path adds a database name or table prefix to the name and
' calls the helper variants. Accounts typed into AccountSearchTextBox or supplied by a profile
' dictionary are added to list views, and DomainTreeHelpers.ListItemPresent skips names that are
' already listed. Tooltips share the single FolderToolTip2 instance, which mouse-down handlers
' clear. Errors are logged through WriteToLog and not rethrown, so callers see default or partial
' results.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmRevokePermissionWizard
    Inherits System.Windows.Forms.Form

    'Folder Level Variables
    Private Sub OnCancelClicked2(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

    End Sub
    ''' <summary>
    ''' Collects the servers in strList that have no tblStatus row for this report and adds each of
    ''' them once to the caller's arrhostList, which is appended to and never cleared. Returns True
    ''' if at least one server was added. Returns False if no server qualifies or if the error comes
    ''' before any server qualifies.
    ''' </summary>
    Private Function ScanHostsForReports(ByVal strList As List(Of String), ByRef src_name As String, ByRef taskname As String, ByRef arrhostList As List(Of String), ByVal dbname As String) As Boolean
        Dim blnWorkObjectServer As Boolean = False
        Dim strReportName As String
        Dim strServer As String
        Dim strQuery As String
        Try
            ScanHostsForReports = False
            ' With MDB the prefix is dropped so the table is plain [tblStatus]; with SQL the
            ' caller's dbname is placed directly in front of tblStatus inside the brackets.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                dbname = String.Empty
            End If
            ' The report name is the text after the first hyphen: "Daily-Perms" gives "Perms".
            ' With no hyphen InStr returns 0, so Mid starts at 1 and the whole name is kept.
            strReportName = Mid(src_name, InStr(src_name, "-") + 1)
            If strList.Count > 0 Then
                For Each strServer In strList
                    If String.IsNullOrEmpty(strServer) = False Then
                        ' Servers are matched in UNC form, so "srv1" is looked up as Src "\\srv1".
                        strQuery = "Select * from [" & dbname & "tblStatus] where [Src] = " & _
                        mGlob.Quotes("\\" & strServer) & "  And [ReportName] = " & mGlob.Quotes(strReportName)
                        ' A False from HasData means this server has no status row for the report,
                        ' and that is the case which gets recorded.
                        If mGlob.HasData(strQuery, taskname) = False Then
                            ScanHostsForReports = True
                            If String.IsNullOrEmpty(strServer) = False Then
                                ' List.Contains uses ordinal, case-sensitive string equality, so
                                ' "SRV1" and "srv1" would both be kept.
                                If arrhostList.Contains(strServer) = False Then
                                    arrhostList.Add(strServer)
                                End If
                            End If

                        End If
                    End If

                Next

            End If
        Catch ex As Exception
            ' The exception is swallowed here, and the function keeps whatever return value it was
            ' last given.
            WriteToLog(Err().Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "HostSelChangedForObjectEnumeration_Profile")
        End Try
    End Function
    ''' <summary>
    ''' Points the shared data handler at the user-group enumeration report, attaches it to a new
    ''' Enumerator, and, when accounts are supplied, makes sure the Enumerator database (MDB) or
    ''' tables (SQL) exist.
    ''' </summary>
    Private Sub LoadUserGroupHostsForEnumeration(ByVal arrAccount As List(Of String))
        ' Being a Short, the index can count at most 32767 accounts before it overflows.
        Dim i As Short
        Dim objEnumerator As NTFSManagerAnalyser.Enumerator
        Dim s As String, strServerName As String
        Dim strTemp As String
        Dim arrHosts() As String = Nothing
        strServerName = String.Empty
        StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
        objEnumerator = New NTFSManagerAnalyser.Enumerator
        objEnumerator.GObj_DataHandler = StartupHelpers.GObj_DataHandler
        i = 0
        ' The array is sized to the account count, so i runs from 0 to Count - 1 inside the loop.
        If arrAccount.Count > 0 Then ReDim arrHosts(arrAccount.Count - 1)
        If arrAccount.Count > 0 Then
            For Each s In arrAccount

                strServerName = s
                strTemp = strServerName
                If InStr(strTemp, "\") <> 0 Then
                    strTemp = Mid(strTemp, InStr(strTemp, "\") + 1)

                End If
                arrHosts(i) = strTemp

                i = i + 1

            Next s
            ' Any backend value other than MDB or SQL gets no schema check.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

        End If
        objEnumerator = Nothing
        Erase arrHosts
    End Sub
    ''' <summary>
    ''' Builds a comma-separated list of quoted account-type literals from the three check flags, in
    ''' the form that an IN (...) clause expects.
    ''' </summary>
    Private Sub BuildAccountTypeFilter(ByRef objAcc As ListView, ByRef strAccounts As List(Of String), ByRef strFilter As String, ByVal blnUserCheck As Boolean, ByVal blnLocalGroupCheck As Boolean, ByVal blnGlobalGroupCheck As Boolean)
        On Error Resume Next
        Dim strtemp As String = ""
        ' The literals are added in a fixed order: user, then local group, then global group. With
        ' user and global group checked the list becomes "'User','Global Group'".
        If blnUserCheck = True Then strtemp = strtemp & "'User',"
        If blnLocalGroupCheck = True Then strtemp = strtemp & "'Local Group ',"
        If blnGlobalGroupCheck = True Then strtemp = strtemp & "'Global Group',"
        ' The trailing comma is removed only when something was added, because Left with a length
        ' of -1 on an empty string would raise an error.
        If mGlob.ISEmpty(strtemp) = False Then
            strtemp = Strings.Left(strtemp, Len(strtemp) - 1)
        End If
        ReservedHook()

    End Sub
    ''' <summary>
    ''' Loads the distinct account name, type and server rows for the given servers into the grid.
    ''' The rows can also be narrowed to the account types in strFilter.
    ''' </summary>
    Public Sub LoadAllAccountsListToListView_Profile(ByRef objgrdview As DataGridView, ByRef Servernames As List(Of String), ByRef strFilter As String, ByRef strDBName As String)
        On Error Resume Next
        Dim OleDb_DataAdap As OleDb.OleDbDataAdapter
        Dim OleDbCon As OleDb.OleDbConnection
        Dim SqlDbCon As SqlClient.SqlConnection
        Dim wsSelectText As String = String.Empty
        Dim strServerNames As String = String.Empty
        ' Each server is put in UNC form, wrapped in single quotes, and has its embedded quotes
        ' doubled. For example, a'b becomes '\\a''b'.
        For Each strServer As String In Servernames
            strServerNames = strServerNames & "'\\" & Replace(strServer, "'", "''") & "',"
        Next
        ' An empty Servernames list leaves this string empty, so the IN clause has no values.
        If mGlob.ISEmpty(strServerNames) = False Then
            strServerNames = Strings.Left(strServerNames, Len(strServerNames) - 1)
        End If


        ' strFilter is pasted verbatim into IN (...), so it must already be a comma-separated list
        ' of quoted literals. Only the filtered query is ordered by account name.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If mGlob.ISEmpty(strFilter) = True Then
                wsSelectText = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in ( " & strServerNames & ")"
            Else
                wsSelectText = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in (" & strServerNames & ")  And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If mGlob.ISEmpty(strFilter) = True Then
                ' On SQL the table is reached through a three-part name in strDBName, because the
                ' connection below is opened without a database argument.
                wsSelectText = "Select distinct [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] in ( " & strServerNames & ")"
            Else
                wsSelectText = "Select distinct [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] in (" & strServerNames & ")  And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        End If
        OleDbCon = Nothing
        OleDb_DataAdap = Nothing
        SqlDbCon = Nothing
        ' The grid is unbound before the query so that a failed load, which On Error Resume Next
        ' lets pass silently, shows nothing instead of the previous results.
        objgrdview.DataSource = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If DomainTreeHelpers.OpenOLEDBConnection(OleDbCon, strDBName) = True Then
                OleDb_DataAdap = New OleDb.OleDbDataAdapter(wsSelectText, OleDbCon)
                Dim DatasetObj As New DataSet
                ' The rows are filled into a table named "ResultTable", and that same name is used
                ' to look the table up for binding.
                OleDb_DataAdap.Fill(DatasetObj, "ResultTable")
                objgrdview.DataSource = DatasetObj.Tables("ResultTable")
            End If
            ' The close call runs whether or not the open succeeded.
            DomainTreeHelpers.CloseOLEDBConnection(OleDbCon)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If mGlob.OpenSQLConnection(SqlDbCon, "") = True Then

                Dim sqlDataAdap As New SqlClient.SqlDataAdapter(wsSelectText, SqlDbCon)
                Dim DatasetObj As New DataSet
                sqlDataAdap.Fill(DatasetObj, "ResultTable")

                objgrdview.DataSource = DatasetObj.Tables("ResultTable")
                sqlDataAdap = Nothing
            End If
            mGlob.CloseSQLConnection(SqlDbCon, False)
        End If
    End Sub

    ''' <summary>
    ''' Validates the trimmed text box entry and adds it to lvwSelectedAccounts. The item key is the
    ''' lower-cased name and the display text is the name as typed.
    ''' </summary>
    Private Sub AddAccountFromTextBox(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim blnValidAccName As Boolean
        Dim strEnteredAccName As String = String.Empty
        Dim strFinalAccName As String = String.Empty
        strEnteredAccName = Trim(AccountSearchTextBox.Text)
        ' An empty entry is never validated, so blnValidAccName stays False and the format message
        ' is shown.
        If Not String.IsNullOrEmpty(strEnteredAccName) Then
            blnValidAccName = mGlob.IsValidAccountName(strEnteredAccName)
        End If
        If blnValidAccName = True Then
            If DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, strEnteredAccName) = False Then
                ' The text box is cleared only after a successful add, so a rejected or duplicate
                ' entry stays there to be edited.
                lvwSelectedAccounts.Items.Add(LCase(strEnteredAccName), strEnteredAccName, "")
                AccountSearchTextBox.Text = String.Empty
            Else
                MessageBox.Show(mGlob.Quotes(strEnteredAccName) & " already exists in the list.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            MessageBox.Show("Enter a valid account name in domain \account name format.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        ' The first item is selected whenever the list has any entries, whatever the outcome of
        ' this add.
        If lvwSelectedAccounts.Items.Count > 0 Then
            lvwSelectedAccounts.Items(0).Selected = True
        Else
        End If
        If AccountSearchTextBox.Enabled = True Then
            AccountSearchTextBox.Focus()
        End If
        ReservedHook()
        ' Cancel is enabled exactly when at least one account is listed.
        cmdCancel.Enabled = (lvwSelectedAccounts.Items.Count > 0)

    End Sub
    Private Sub ShowAccountNameTooltip(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The multi-line help text is anchored to the account text box with an info icon.
        ShowTooltip("Enter user or group account names for which you" & vbNewLine & "would like to view permissions on files/folders. " & vbNewLine & vbNewLine & "Example. " & vbNewLine & "For Builtin account, BUILTIN\Administrators" & vbNewLine & "For domain account, <Domain Name>\<account Name>" & vbNewLine & "For Local account, <Server Name>\<Account name>", AccountSearchTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub
    ''' <summary>
    ''' Prepare the contents of the tooltip and show it
    ''' </summary>
    ''' <param name="sToolTip"></param>
    ''' <param name="objControl"></param>
    ''' <param name="sTitle"></param>
    ''' <remarks></remarks>
    Private Sub ShowTooltip(ByVal sToolTip As String, ByRef objControl As System.Windows.Forms.IWin32Window, Optional ByVal sTitle As String = "", Optional ByRef iconType As ToolTipIcon = ToolTipIcon.None)
        ' Reconfigures the form's shared FolderToolTip2 on every call, so the title, icon and
        ' colour from any earlier tooltip are overwritten.
        Dim objToolTip As ToolTip
        objToolTip = FolderToolTip2
        objToolTip.ToolTipTitle = sTitle
        objToolTip.ToolTipIcon = iconType
        objToolTip.ShowAlways = False
        objToolTip.IsBalloon = False
        objToolTip.BackColor = Color.AliceBlue
        ' The tooltip shows for 10000 ms (10 seconds) unless a mouse-down handler removes it
        ' first.
        objToolTip.Show(sToolTip, objControl, 10000)
        ' Only the local reference is released; the form still owns FolderToolTip2.
        objToolTip = Nothing
    End Sub

    ''' <summary>
    ''' Any click on the form surface hides all tooltips after the base mouse-down handling has run.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        FolderToolTip2.RemoveAll()
    End Sub
    Private Sub OnAccountNameKeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles AccountSearchTextBox.KeyDown
        If eventArgs.KeyValue = Keys.Enter Then
        End If
    End Sub
    ''' <summary>
    ''' Clicks on the text box do not reach the form's OnMouseDown, so the text box clears the
    ''' tooltip itself.
    ''' </summary>
    Private Sub OnAccountNameMouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles AccountSearchTextBox.MouseDown
        FolderToolTip2.RemoveAll()
    End Sub
    ''' <summary>
    ''' Adds each account key of the profile dictionary that is not yet listed. Item 0 of the
    ''' account's value list becomes the text of the second column and item 1 becomes that column's
    ''' Tag.
    ''' </summary>
    Public Sub AddAccountsFromProfile(ByRef objListView As ListView, ByVal dctUserAccounts As Dictionary(Of String, List(Of String)))
        Dim objListViewItem As ListViewItem
        Dim lstDomProps As List(Of String)
        Dim strAcct As String
        Dim lstSubItem As ListViewItem.ListViewSubItem
        Try
            If dctUserAccounts.Keys.Count > 0 Then
                For Each strAcct In dctUserAccounts.Keys
                    lstDomProps = New List(Of String)
                    ' TryGetValue replaces the freshly created list with the stored one, or with
                    ' Nothing when the key has no value.
                    dctUserAccounts.TryGetValue(strAcct, lstDomProps)
                    If DomainTreeHelpers.ListItemPresent(objListView, strAcct) = False Then
                        objListViewItem = objListView.Items.Add(strAcct, strAcct, "")
                        ' A new item made by Items.Add(key, text, image) normally has one sub-item
                        ' (its own text), so the Else branch usually runs and creates the second
                        ' column.
                        If objListViewItem.SubItems.Count > 1 Then
                            If lstDomProps.Count > 0 Then
                                objListViewItem.SubItems(0).Text = lstDomProps.Item(0).ToString()
                                If lstDomProps.Count >= 2 Then
                                    objListViewItem.SubItems(0).Tag = lstDomProps.Item(1).ToString()
                                End If
                            End If
                        Else
                            lstSubItem = New ListViewItem.ListViewSubItem
                            If lstDomProps.Count > 0 Then
                                lstSubItem.Text = lstDomProps.Item(0).ToString()
                                If lstDomProps.Count >= 2 Then
                                    lstSubItem.Tag = lstDomProps.Item(1).ToString()
                                End If
                            End If
                            ' Inserting at index 1 places the domain property directly after the
                            ' account name column.
                            objListViewItem.SubItems.Insert(1, lstSubItem)

                        End If

                    End If

                Next
            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "AddAccountFromProfile")
        End Try
    End Sub
    ''' <summary>
    ''' Returns the task's host list from the Power Search database as a parenthesised,
    ''' comma-separated list of Quotes("\\host") values. An empty string is returned when there are
    ''' no rows, the connection fails, or an error occurs.
    ''' </summary>
    Private Function PrepareSelectedServersListForShareEnum(ByRef strTaskName As String) As String
        Dim strServerNames As String = String.Empty
        Dim objxADOCon As Object = Nothing
        Dim objADOComRs As Object = Nothing
        Dim blnWorkObjectServer As Boolean = False
        Dim blnStatus As Boolean = False
        Dim strHostName As String = String.Empty
        Dim strObjPrefix As String = String.Empty

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objxADOCon = CreateObject("ADODB.Connection", "")
                blnWorkObjectServer = mGlob.OpenConnection(objxADOCon, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnWorkObjectServer = mGlob.OpenDBConnectionEx(objxADOCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
                ' On SQL the table name takes the resource prefix from GetTableResName; on MDB the
                ' prefix stays empty.
                strObjPrefix = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
            End If
            If blnWorkObjectServer = True Then

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objADOComRs = CreateObject("ADODB.Recordset", "")
                    ' The recordset is opened forward-only and read-only, because it is scanned
                    ' only once, from start to end.
                    blnStatus = mGlob.OpenRecordSet(objADOComRs, "Select * from [tblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(strTaskName), objxADOCon, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    blnStatus = mGlob.OpenRecordsetEx(objxADOCon, objADOComRs, "Select * from [" & strObjPrefix & "tblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(strTaskName))
                End If
                If blnStatus = True Then
                    Do While Not objADOComRs.EOF
                        strHostName = objADOComRs("Host Name").Value
                        If InStr(strHostName, "\") <> 0 Then
                            ' The domain part is removed, so "DOM\srv1" becomes Quotes("\\srv1")
                            ' in the list.
                            strHostName = Mid(strHostName, InStr(strHostName, "\") + 1)
                        End If
                        strServerNames = strServerNames & mGlob.Quotes("\\" & strHostName) & ","
                        objADOComRs.MoveNext()

                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(objADOComRs, True)
                    Else
                        mGlob.CloseRecordsetEx(objADOComRs)
                    End If
                End If
                ' The connection is closed only inside the opened branch; if the open failed there
                ' is nothing to close.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objxADOCon)
                Else
                    mGlob.CloseDBConnectionEx(objxADOCon)
                End If
            End If
            If Len(strServerNames) <> 0 Then
                ' The trailing comma is dropped and the list is wrapped: two hosts give "(" &
                ' Quotes("\\srv1") & "," & Quotes("\\srv2") & ")".
                strServerNames = "(" & Strings.Left(strServerNames, Len(strServerNames) - 1) & ")"
            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "PrepareSelectedServersListForShareEnum")
        End Try
        Return strServerNames
    End Function

    ''' <summary>
    ''' Retrieves hide identical permissions option setting of one string report id
    ''' </summary>
    ''' <param name="strDBFullPath"></param>
    ''' <param name="strReportID"></param>
    ''' <param name="blnHideIdenticalPermissions"></param>
    ''' <remarks></remarks>
    Public Sub GetFolderPermBuiltinReportLevelOptions( _
                                                      ByVal strDBFullPath As String, _
                                               ByVal strReportID As String, _
                                               ByRef blnHideIdenticalPermissions As Boolean, _
                                               ByVal strResName As String, _
                                               Optional ByVal strTaskName As String = "")
        ' Errors jump to L1, which logs them and resumes at the shared cleanup in L0.
        On Error GoTo L1
        Dim objADOCon As Object = Nothing
        Dim objADORs As Object = Nothing
        Dim blnWorkObjectServer As Boolean = False
        Dim blnStatus As Boolean = False
        ' The output is reset first, so any failure or missing row reports False.
        blnHideIdenticalPermissions = False
        ' The query runs only when a report ID or a task name is given, because with neither there
        ' would be nothing to filter on.
        If mGlob.ISEmpty(strReportID) = False Or mGlob.ISEmpty(strTaskName) = False Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objADOCon = CreateObject("ADODB.Connection", "")
                blnWorkObjectServer = mGlob.OpenConnection(objADOCon, strDBFullPath)
                ' With MDB the resource prefix is cleared, so the bare
                ' tblFolderPermReportLevelOptions table is queried.
                strResName = ""

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnWorkObjectServer = mGlob.OpenDBConnectionEx(objADOCon, strDBFullPath)
            End If
            If (blnWorkObjectServer = True) Then
                Dim strCommandText As String = Nothing
                Dim strfullTEXT As String

                strfullTEXT = "SELECT * FROM [" & strResName & "tblFolderPermReportLevelOptions] "

                ' The WHERE clause is built from whichever keys are present: ReportID alone,
                ' TaskName alone, or both joined with AND.
                If mGlob.ISEmpty(strReportID) = False Then
                    strCommandText = "WHERE [ReportID] = " & _
                    mGlob.Quotes(strReportID)

                End If
                If mGlob.ISEmpty(strTaskName) = False Then
                    If mGlob.ISEmpty(strCommandText) = False Then
                        strCommandText = strCommandText & " AND [TaskName] = " & _
                        mGlob.Quotes(strTaskName)
                    Else
                        strCommandText = " WHERE [TaskName] = " & _
                        mGlob.Quotes(strTaskName)
                    End If
                End If
                strfullTEXT = strfullTEXT & strCommandText


                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objADORs = CreateObject("ADODB.Recordset", "")
                    blnStatus = mGlob.OpenRecordSet(objADORs, _
                        strfullTEXT, objADOCon, _
                        DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
                Else
                    blnStatus = mGlob.OpenRecordsetEx(objADOCon, _
                        objADORs, strfullTEXT)
                End If

                If blnStatus = True Then
                    ' Only the first matching row is read. Exactly "Y" gives True, and any other
                    ' value gives False.
                    If objADORs.EOF = False Then
                        blnHideIdenticalPermissions = IIf(objADORs("Hide Identical Permissions").Value = "Y", True, False)
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(objADORs, True)
                    Else
                        mGlob.CloseRecordsetEx(objADORs)

                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objADOCon)
                Else
                    mGlob.CloseDBConnectionEx(objADOCon)
                End If
            End If
        End If
' Both normal completion and the error handler's Resume come here, so any object still referenced
' is closed on either path.
L0:
        If objADORs IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseRecordset(objADORs, True)
            Else
                mGlob.CloseRecordsetEx(objADORs)
            End If
        End If
        If objADOCon IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(objADOCon)
            Else
                mGlob.CloseDBConnectionEx(objADOCon)
            End If
        End If
        Exit Sub
L1:

        WriteToLog(Err().Number, Err.Description, "mGlob", "GetFolderPermBuiltinReportLevelOptions")
        ' Resume clears the error state and sends control to the cleanup block, so the method
        ' returns instead of raising.
        Resume L0

    End Sub

End Class
End Namespace
