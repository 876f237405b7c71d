' Loads the accounts recorded for a server into the selected-accounts list view, and saves or
' reloads the form's chosen domain controllers and workstations in a host table keyed by report
' name. Each data method picks its query and connection path from the back-end type. MDB uses
' ADODB objects created here; SQL uses the Ex helpers and a database-qualified or
' resource-prefixed table name. SaveSelectedHosts writes one row per entry in SelectedDC and
' SelectedWk, tagged "DC" or "WKC" in ProfileName, and LoadSelectedHosts reads those tags back to
' refill the same two dictionaries. The tree helpers search the nodes depth first and stop at the
' first checked one.
Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

#Region "Local Variable"
#End Region

#Region "Accounts List"

    ''' <summary>
    ''' Appends each account recorded for the server in the DC accounts table to
    ''' lvwSelectedAccounts, skipping names already listed and selecting each new item. Under On
    ''' Error Resume Next a failing statement is skipped and execution continues. The loop also
    ''' stops early once _isTaskSaved becomes True.
    ''' </summary>
    Public Sub AddDCAllAccountsListToListView(ByRef strServerName As String, ByRef strDBName As String)
        On Error Resume Next
        Dim objConn As Object
        Dim objRs As Object
        Dim strQuery As String = String.Empty
        objConn = Nothing
        objRs = Nothing

        ' Stored server names carry a leading "\\", so a server name of SRV1 matches rows whose
        ' ServerName is "\\SRV1". If the back end is neither MDB nor SQL, strQuery stays empty and
        ' neither branch below runs.
        If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then

            strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = " & mGlob.Quotes("\\" & strServerName)

        ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then

            strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] = " & mGlob.Quotes("\\" & strServerName)

        End If

        If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then

            objConn = CreateObject("ADODB.Connection")
            objRs = CreateObject("ADODB.Recordset")
            ' The MDB path creates its ADODB objects itself and opens a forward-only cursor, so
            ' the rows are read in a single pass.
            If mGlob.OpenConnection(objConn, strDBName) Then
                If mGlob.OpenRecordSet(objRs, strQuery, objConn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockBatchOptimistic) Then
                    Do While Not objRs.EOF
                        If _isTaskSaved Then Exit Do
                        If Not DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, objRs("Account Name").value.ToString) Then
                            AddAccountItem(lvwSelectedAccounts, objRs("Account Name").value.ToString, objRs("Account Type").value.ToString, objRs("ServerName").value.ToString)
                            ' Items.Add appends the new item, so Count - 1 indexes the item just
                            ' added.
                            lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                        End If
                        objRs.MoveNext()
                    Loop
                End If
            End If
            ' In the MDB branch the connection is closed whether or not it opened; in the SQL
            ' branch below it is closed only when the open call succeeded.
            mGlob.CloseConnection(objConn)

        ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then

            If mGlob.OpenDBConnectionEx(objConn, strDBName) Then
                If mGlob.OpenRecordsetEx(objConn, objRs, strQuery) Then
                    Do While Not objRs.EOF
                        If _isTaskSaved Then Exit Do
                        If Not DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, objRs("Account Name").value.ToString) Then
                            AddAccountItem(lvwSelectedAccounts, objRs("Account Name").value.ToString, objRs("Account Type").value.ToString, objRs("ServerName").value.ToString)
                            lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                        End If
                        objRs.MoveNext()
                    Loop
                End If
                mGlob.CloseDBConnectionEx(objConn)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Adds an item whose key and text are both the account name, with an empty image key. The
    ''' account type goes into the second column, and the server name goes into that subitem's Tag.
    ''' A freshly added item holds one subitem, its own text, so the Else branch is the one taken
    ''' and inserts the new subitem at index 1.
    ''' </summary>
    Private Sub AddAccountItem(ByRef lvw As System.Windows.Forms.ListView, ByVal strAccountName As String, ByVal strAccountType As String, ByVal strServerName As String)
        Dim lvItem As System.Windows.Forms.ListViewItem = lvw.Items.Add(strAccountName, strAccountName, "")
        If lvItem.SubItems.Count > 1 Then
            lvItem.SubItems(0).Text = strAccountType
            lvItem.SubItems(0).Tag = strServerName
        Else
            Dim lvSubItem As New System.Windows.Forms.ListViewItem.ListViewSubItem
            lvSubItem.Text = strAccountType
            lvSubItem.Tag = strServerName
            lvItem.SubItems.Insert(1, lvSubItem)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as AddDCAllAccountsListToListView, but it reads the all-accounts table
    ''' (tblAllAccounts for MDB, EnumerationtblAllAccounts for SQL). Names already in
    ''' lvwSelectedAccounts are skipped, so calling both methods for one server leaves each account
    ''' name listed once.
    ''' </summary>
    Public Sub AddAllWksAccountsListToListView(ByRef ServerName As String, ByRef strDBName As String)
        On Error Resume Next
        Dim objConn As Object
        Dim objRs As Object
        Dim strQuery As String = String.Empty
        objConn = Nothing
        objRs = Nothing

        If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then

            strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]= " & mGlob.Quotes("\\" & ServerName)

        ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then

            strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName]= " & mGlob.Quotes("\\" & ServerName)

        End If

        If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then

            objConn = CreateObject("ADODB.Connection")
            objRs = CreateObject("ADODB.Recordset")
            If mGlob.OpenConnection(objConn, strDBName) Then
                If mGlob.OpenRecordSet(objRs, strQuery, objConn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockBatchOptimistic) Then
                    Do While Not objRs.EOF
                        If _isTaskSaved Then Exit Do
                        If Not DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, objRs("Account Name").value.ToString) Then
                            AddAccountItem(lvwSelectedAccounts, objRs("Account Name").value.ToString, objRs("Account Type").value.ToString, objRs("ServerName").value.ToString)
                            lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                        End If
                        objRs.MoveNext()
                    Loop
                End If
            End If
            mGlob.CloseConnection(objConn)

        ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then

            If mGlob.OpenDBConnectionEx(objConn, strDBName) Then
                If mGlob.OpenRecordsetEx(objConn, objRs, strQuery) Then
                    Do While Not objRs.EOF
                        If _isTaskSaved Then Exit Do
                        If Not DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, objRs("Account Name").value.ToString) Then
                            AddAccountItem(lvwSelectedAccounts, objRs("Account Name").value.ToString, objRs("Account Type").value.ToString, objRs("ServerName").value.ToString)
                            lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                        End If
                        objRs.MoveNext()
                    Loop
                End If
                mGlob.CloseDBConnectionEx(objConn)
            End If

        End If
    End Sub

#End Region

#Region "Treeview Check Node/Uncheck Nodes Logic"

    ''' <summary>
    ''' Returns True when any node at any depth is checked, and False for an empty tree. Example:
    ''' root A is unchecked and its child B is checked, so MarkCheckedNodes(A) visits B, sets the
    ''' flag, and the loop exits.
    ''' </summary>
    Private Function HasCheckedNode2(ByRef tvw As System.Windows.Forms.TreeView) As Boolean

        HasCheckedNode2 = False
        Dim trd As Windows.Forms.TreeNode
        For Each trd In tvw.Nodes
            If trd.Checked Then
                HasCheckedNode2 = True
                Exit For
            Else
                MarkCheckedNodes(trd, HasCheckedNode2)
                If HasCheckedNode2 Then Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Recursive depth-first walk that shares one ByRef flag with its caller. It only ever sets the
    ''' flag to True and returns as soon as it is set, so the caller must pass it in as False.
    ''' </summary>
    Private Sub MarkCheckedNodes(ByVal trd As Windows.Forms.TreeNode, ByRef objRet As Boolean)

        If trd.Checked Then
            objRet = True
        Else
            Dim sChildNode As Windows.Forms.TreeNode
            For Each sChildNode In trd.Nodes
                MarkCheckedNodes(sChildNode, objRet)
                If objRet Then Exit Sub
            Next
        End If

    End Sub
#End Region

#Region "SaveSelectedHosts"

    ''' <summary>
    ''' Replaces the stored hosts for a report. It deletes rows matching the report name and
    ''' strType, then inserts one row per selected domain controller and workstation. The inserted
    ''' rows always get Enum Object Type "Reports-Enumeration-UserGroups", so a later delete removes
    ''' them only when strType equals that string. No error handler is set here, so failures
    ''' propagate to the caller.
    ''' </summary>
    Private Sub SaveSelectedHosts(ByVal strReportName As String, ByRef strType As String)

        '**********************************************************************************************************
        'This Sub takes care of entering the information regarding the servers in a table which is to be used for
        'enumeration
        '**********************************************************************************************************
        Dim objROMDB As Object = Nothing
        Dim objRs As Object = Nothing
        Dim bTableOpen As Boolean = False
        Dim bRecordSetOpen As Boolean = False
        Dim strAllHosts As String = String.Empty
        Dim strRes As String = String.Empty

        If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then

            ' strRes is filled only on the SQL path; on MDB it stays empty, so the bracketed table
            ' names below reduce to the plain table name.
            objROMDB = CreateObject("ADODB.Connection")
            bTableOpen = mGlob.OpenConnection(objROMDB, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))

        ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then

            bTableOpen = mGlob.OpenDBConnectionEx(objROMDB, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strRes = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")

        End If

        'Delete the old entries with the same record data
        GetSelectedServers(Me.DetailTreeView)
        If (bTableOpen) Then

            objROMDB.Execute("Delete from [" & strRes & "tblHostsListForObjectEnum] where [Report Name] = " & mGlob.Quotes(strReportName) & " and [Enum Object Type] = " & mGlob.Quotes(strType), , mGlob.adExecuteNoRecords)
            ' Each key is a server name and each value its domain. The stored host name joins them
            ' as domain\server, so domain CORP and server DC01 give "CORP\DC01".
            For Each StrSN As String In Me.SelectedDC.Keys

                strAllHosts = strReportName
                Dim strDomain As String = String.Empty
                Me.SelectedDC.TryGetValue(StrSN, strDomain)

                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then

                    objRs = CreateObject("ADODB.Recordset")
                    ' "where 1=2" returns no rows. It opens an empty recordset with the table's
                    ' columns so that AddNew can append a row. One recordset is opened, used and
                    ' closed per host.
                    bRecordSetOpen = mGlob.OpenRecordSet(objRs, "Select * from tblHostsListForObjectEnum where 1=2", objROMDB, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)

                ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then

                    bRecordSetOpen = mGlob.OpenRecordsetEx(objROMDB, objRs, "Select * from [" & strRes & "tblHostsListForObjectEnum] where 1=2")

                End If

                If bRecordSetOpen Then

                    Dim strCurrentState As String = Nothing
                    objRs.AddNew()
                    objRs("Host Name") = strDomain & "\" & StrSN
                    objRs("Report Name") = strAllHosts
                    objRs("Enum Object Type") = "Reports-Enumeration-UserGroups"
                    objRs("HostOption") = 0
                    ' ProfileName marks the row's origin; LoadSelectedHosts uses "DC" here and
                    ' "WKC" below to route each row back to SelectedDC or SelectedWk.
                    objRs("ProfileName") = "DC"
                    objRs.Update()
                    If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then

                        mGlob.CloseRecordset(objRs, True)

                    Else

                        mGlob.CloseRecordsetEx(objRs)

                    End If

                End If

            Next

            ' Same insert as the loop above, for the workstation dictionary, tagged "WKC".
            For Each StrSN As String In Me.SelectedWk.Keys

                strAllHosts = strReportName
                Dim strDomain As String = String.Empty
                Me.SelectedWk.TryGetValue(StrSN, strDomain)

                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then

                    objRs = CreateObject("ADODB.Recordset")
                    bRecordSetOpen = mGlob.OpenRecordSet(objRs, "Select * from tblHostsListForObjectEnum where 1=2", objROMDB, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)

                ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then

                    bRecordSetOpen = mGlob.OpenRecordsetEx(objROMDB, objRs, "Select * from [" & strRes & "tblHostsListForObjectEnum] where 1=2")
                End If

                If bRecordSetOpen Then

                    Dim strCurrentState As String = Nothing
                    objRs.AddNew()
                    objRs("Host Name") = strDomain & "\" & StrSN
                    objRs("Report Name") = strAllHosts
                    objRs("Enum Object Type") = "Reports-Enumeration-UserGroups"
                    objRs("HostOption") = 0
                    objRs("ProfileName") = "WKC"
                    objRs.Update()
                    If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then

                        mGlob.CloseRecordset(objRs, True)

                    Else

                        mGlob.CloseRecordsetEx(objRs)

                    End If
                End If
            Next

            ' The connection is closed with the helper that matches the back end that opened it.
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then

                mGlob.CloseConnection(objROMDB)

            Else

                mGlob.CloseDBConnectionEx(objROMDB)

            End If

        End If
    End Sub

#End Region

#Region "LoadSelectedHosts"

    ''' <summary>
    ''' Reads every row for the report name, whatever its Enum Object Type, and adds each host to
    ''' SelectedDC or SelectedWk. Entries already in the dictionaries are kept. Runtime errors are
    ''' skipped under On Error Resume Next.
    ''' </summary>
    Private Sub LoadSelectedHosts(ByRef strReportName As String)
        On Error Resume Next
        '*******************************************************************************
        'This sub is used to get the information about the servers from the temporary 
        'table and the information is entered into the server list box
        '*******************************************************************************
        Dim objROMDB As Object = Nothing
        Dim objRs As Object = Nothing
        Dim bTableOpen As Boolean = False
        Dim bRecordsetOpen As Boolean = False
        Dim strAllHosts As String = String.Empty
        Dim strRes As String = String.Empty

        ' The wait cursor is shown while the table is read and is set back to the default at the
        ' end.
        Cursor.Current = Cursors.WaitCursor
        If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then

            objROMDB = CreateObject("ADODB.Connection")
            bTableOpen = mGlob.OpenConnection(objROMDB, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))

        ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then

            bTableOpen = mGlob.OpenDBConnectionEx(objROMDB, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strRes = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")

        End If

        ' strRes is empty on the MDB path, as in SaveSelectedHosts, so the same query text serves
        ' both back ends.
        Dim strQuery As String = "Select * from [" & strRes & "tblHostsListForObjectEnum] where [Report Name] = " & mGlob.Quotes(strReportName)
        If (bTableOpen) Then

            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then

                objRs = CreateObject("ADODB.Recordset")
                bRecordsetOpen = mGlob.OpenRecordSet(objRs, strQuery, objROMDB, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)

            ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then

                bRecordsetOpen = mGlob.OpenRecordsetEx(objROMDB, objRs, strQuery)

            End If

            If bRecordsetOpen Then

                Dim bFlag As Boolean = objRs.EOF
                Do While Not objRs.EOF

                    Dim strDomainName As String = objRs("ProfileName").Value.ToString
                    Dim strHostName As String = objRs("Host Name").Value

                    ' Splits the host name at its first backslash: for "CORP\DC01" InStr returns
                    ' 5, so the server is Mid from 6, "DC01", and the domain is the first 4
                    ' characters, "CORP".
                    Dim strServerName As String = Mid(strHostName, InStr(strHostName, "\") + 1)
                    Dim strDomain As String = Mid(strHostName, 1, InStr(strHostName, "\") - 1)

                    ' Rows with a ProfileName other than "DC" or "WKC" are ignored. Server names
                    ' that are empty or already present as keys are skipped, so a repeated row
                    ' adds nothing.
                    If strDomainName = "DC" Then
                        If Not SelectedDC.ContainsKey(strServerName) And Not String.IsNullOrEmpty(strServerName) Then
                            SelectedDC.Add(strServerName, strDomain)
                        End If
                    ElseIf strDomainName = "WKC" Then
                        If Not SelectedWk.ContainsKey(strServerName) And Not String.IsNullOrEmpty(strServerName) Then
                            SelectedWk.Add(strServerName, strDomain)
                        End If
                    End If
                    objRs.MoveNext()

                Loop

                ' The recordset is closed with the helper that matches the back end before the
                ' connection is closed.
                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then

                    mGlob.CloseRecordset(objRs, True)

                Else

                    mGlob.CloseRecordsetEx(objRs)

                End If
            End If

            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then

                mGlob.CloseConnection(objROMDB)

            Else

                mGlob.CloseDBConnectionEx(objROMDB)

            End If
        End If

        mGlob.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub

#End Region

End Class
End Namespace
