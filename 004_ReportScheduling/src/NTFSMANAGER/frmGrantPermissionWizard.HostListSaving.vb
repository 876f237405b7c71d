' Saves the grant-permission wizard's host and account selections to the database. The host-saving
' methods choose the Access (MDB) or SQL Server table by the configured backend and open a
' connection. They delete the rows already stored for the same task name and enum object type,
' then append new rows through an empty recordset. Finally they close the recordset and the
' connection with the routines that match that backend. ValidateProfileAndStoreServers gathers the
' selected profile's computers and passes them to SaveHostListToDb.
' SaveAccountsListForScanProfileSearch writes list-view accounts to tblAccountsList, and
' HasMultipleCheckedNodes counts checked tree nodes.
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmGrantPermissionWizard
    Inherits Form

#Region "Private Methods"
    ''' <summary>
    ''' Replaces the stored hosts for one report and host type with one row per string in isArray.
    ''' Every row carries the same report ID, host option and profile name. Errors are logged and
    ''' swallowed, so the caller cannot tell whether the save happened.
    ''' </summary>
    Private Sub AddHostsForPermissionsReportsInDBInteractiveScanProfile(ByRef pHostType As String, ByRef isArray As List(Of String), ByVal strReportID As String, ByVal arrHostOption As Integer, ByVal strProfileName As String)
        Dim objHostConnection As Object = Nothing
        Dim HostRS As Object = Nothing
        Dim HostArray As String
        Dim strServerName As String
        Dim strReportName As String = String.Empty
        Dim blnRetVal As Boolean = False
        Dim blnisRSOpenFine As Boolean
        Try
            ''Open an Account Names list Connection
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' Only the MDB branch creates the ADODB connection object before opening it; the
                ' SQL branch hands OpenDBConnectionEx the variable while it is still Nothing.
                objHostConnection = CreateObject("ADODB.Connection")
                blnRetVal = OpenConnection(objHostConnection, GObj_DataHandler.DbName("Permission Manager"))
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' If the backend is neither MDB nor SQL, blnRetVal stays False and the method
                ' writes nothing.
                blnRetVal = OpenDBConnectionEx(objHostConnection, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If
            ''Open recordset containing Computer Names If Connection Successful
            If blnRetVal = True Then
                ' The Report Name column gets the report ID, so TaskName and Report Name hold the
                ' same value on every row written here.
                strReportName$ = strReportID
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' Deleting first makes the save a replacement rather than an append. Rows for
                    ' this task with another Enum Object Type are left alone.
                    objHostConnection.Execute("Delete from [tblGrantHostsListForObjectEnum] where [TaskName] = " & Quotes(strReportID) & " and [Enum Object Type] = " & Quotes(pHostType), , mGlob.adExecuteNoRecords)
                    HostRS = CreateObject("ADODB.Recordset")
                    ' The condition 1=2 matches no rows, so the recordset opens empty with the
                    ' table's columns and serves only as a target for AddNew.
                    blnisRSOpenFine = OpenRecordSet(HostRS, "Select * from tblGrantHostsListForObjectEnum where 1=2", objHostConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    objHostConnection.Execute("Delete from [PermissionManagertblGrantHostsListForObjectEnum] where [TaskName] = " & Quotes(strReportID) & " and [Enum Object Type] = " & Quotes(pHostType), , mGlob.adExecuteNoRecords)
                    ' The SQL helper takes the connection first and the recordset second, the
                    ' reverse of OpenRecordSet in the MDB branch.
                    blnisRSOpenFine = OpenRecordsetEx(objHostConnection, HostRS, "Select * from [PermissionManagertblGrantHostsListForObjectEnum] where 1=2")
                End If
                ''Read Computer Names from Selected Objects list add to DB with ReportID
                ''Update this Report (with ReportID)
                ''in AccountsLists table (Hosts Db)

                If blnisRSOpenFine = True Then
                    ' An empty list adds no rows, but the delete above has already run, so the
                    ' stored hosts for this task and type end up cleared. Duplicate strings each
                    ' get their own row.
                    For Each strItem As String In isArray
                        'and Update the DB
                        strServerName = vbNullString
                        'Set/Get Account Name only ver2.0
                        HostArray$ = strItem
                        ' Keeps the text after the first backslash: "DOMAIN\PC01" gives InStr 7,
                        ' so Mid starts at 8 and yields "PC01". With no backslash InStr is 0, so
                        ' Mid starts at 1 and yields the whole string. The Host Name column below
                        ' receives the untrimmed item.
                        strServerName = Mid$(HostArray$, InStr(HostArray$, "\") + 1)
                        ' Each AddNew/Update pair writes one row immediately, so an exception
                        ' partway through leaves the rows already written in place.
                        HostRS.AddNew()
                        HostRS("TaskName") = strReportID
                        HostRS("Host Name") = HostArray$
                        HostRS("Report Name") = strReportName$
                        HostRS("Enum Object Type") = pHostType
                        HostRS("HostOption") = arrHostOption
                        HostRS("ProfileName") = strProfileName
                        HostRS.Update()
                    Next
                    ' The close routine must match the helper that opened the recordset, so it is
                    ' chosen by the same backend test.
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        blnisRSOpenFine = True
                        Call CloseRecordset(HostRS, blnisRSOpenFine)
                    Else
                        Call CloseRecordsetEx(HostRS)
                    End If
                End If
                ' The connection is closed only on this path, where opening reported success.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call CloseConnection(objHostConnection)
                Else
                    Call CloseDBConnectionEx(objHostConnection)
                End If
            End If

        Catch ex As Exception
            ' The legacy Err object supplies the number and description for the log.
            ' CloseReportDbObjects then releases whatever connection and recordset were created
            ' before the failure.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "AddHostsForPermissionsReportsInDBInteractiveScanProfile")
            mGlob.CloseReportDbObjects(objHostConnection, HostRS)
        End Try
    End Sub

    ''' <summary>
    ''' Stores one placeholder row for the task: Host Name is empty and HostOption is 2, recording
    ''' only the profile name. A later call with the same task and type deletes and replaces it.
    ''' </summary>
    Private Sub AddAccountProfileToDBUserEnumeration(ByVal strReportID As String, ByRef HostType As String, ByVal strProfileName As String)
        Dim objHostConnection As Object = Nothing
        Dim HostRS As Object = Nothing
        Dim blnRetVal As Boolean = False
        Dim blnisRSOpenFine As Boolean = False
        Dim strReportName As String = String.Empty
        Dim HostArray As String = String.Empty

        Dim strTaskName$ = String.Empty
        Dim blnPrimaryKey As Boolean
        Try
            ''Open an Account Names list Connection
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objHostConnection = CreateObject("ADODB.Connection")
                blnRetVal = OpenConnection(objHostConnection, GObj_DataHandler.DbName("Permission Manager"))
            Else
                ' Unlike the other host savers, any backend other than MDB takes the SQL path
                ' here.
                blnRetVal = OpenDBConnectionEx(objHostConnection, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If
            ''Open recordset containing Computer Names If Connection Successful
            If blnRetVal = True Then
                strTaskName$ = strReportID
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' Clears earlier rows for this task and type, so repeated calls keep only one
                    ' placeholder row.
                    objHostConnection.Execute("Delete from [tblGrantHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName$) & " and [Enum Object Type] = " & Quotes(HostType), , mGlob.adExecuteNoRecords)
                    HostRS = CreateObject("ADODB.Recordset")
                    blnisRSOpenFine = OpenRecordSet(HostRS, "Select * from tblGrantHostsListForObjectEnum where 1=2", objHostConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    objHostConnection.Execute("Delete from [PermissionManagertblGrantHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName$) & " and [Enum Object Type] = " & Quotes(HostType), , mGlob.adExecuteNoRecords)
                    blnisRSOpenFine = OpenRecordsetEx(objHostConnection, HostRS, "Select * from [PermissionManagertblGrantHostsListForObjectEnum] where 1=2")
                End If
                ''Read Computer Names from Selected Objects list add to DB with ReportID
                ''Update this Report (with ReportID)
                ''in AccountsLists table (Hosts Db)

                If blnisRSOpenFine = True Then
                    ' Report Name is not set on this row.
                    HostRS.AddNew()
                    HostRS("Host Name") = String.Empty
                    HostRS("TaskName") = strTaskName$
                    HostRS("Enum Object Type") = HostType
                    HostRS("HostOption") = 2
                    HostRS("ProfileName") = strProfileName
                    HostRS.Update()
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        blnPrimaryKey = True
                        Call CloseRecordset(HostRS, blnPrimaryKey)
                    Else
                        Call CloseRecordsetEx(HostRS)
                    End If
                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call CloseConnection(objHostConnection)
                Else
                    Call CloseDBConnectionEx(objHostConnection)
                End If
            End If

        Catch ex As Exception
            ' Failures are logged and not rethrown, so the caller continues as if the row were
            ' saved.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "AddAccountProfileToDBUserEnumeration")
            mGlob.CloseReportDbObjects(objHostConnection, HostRS)
        End Try
    End Sub


    ''' <summary>
    ''' Stores a single host row for the report, then records the report's host input option as
    ''' coming from the network.
    ''' </summary>
    Private Sub AddServersForPermissionsReportsInDBInteractive(ByRef pHostArray As String, ByRef pHostType As String, ByVal strReportID As String, ByVal arrHostOption As Integer, ByVal strProfileName As String)
        Dim objHostConnection As Object = Nothing
        Dim HostRS As Object = Nothing

        Dim strReportName As String = String.Empty
        Dim blnRetVal As Boolean = False
        Dim blnisRSOpenFine As Boolean = False

        Try
            ''Open an Account Names list Connection
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objHostConnection = CreateObject("ADODB.Connection")
                blnRetVal = OpenConnection(objHostConnection, GObj_DataHandler.DbName("Permission Manager"))
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnRetVal = OpenDBConnectionEx(objHostConnection, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If
            ''Open recordset containing Computer Names If Connection Successful
            If blnRetVal = True Then
                ' As in the list version, Report Name is filled with the report ID.
                strReportName$ = strReportID
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                    ' Any earlier hosts for this report and type are deleted, so after the call
                    ' the table holds just pHostArray for them.
                    objHostConnection.Execute("Delete from [tblGrantHostsListForObjectEnum] where [TaskName] = " & Quotes(strReportID) & " and [Enum Object Type] = " & Quotes(pHostType), , mGlob.adExecuteNoRecords)
                    HostRS = CreateObject("ADODB.Recordset")
                    blnisRSOpenFine = OpenRecordSet(HostRS, "Select * from tblGrantHostsListForObjectEnum where 1=2", objHostConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    objHostConnection.Execute("Delete from [PermissionManagertblGrantHostsListForObjectEnum] where [TaskName] = " & Quotes(strReportID) & " and [Enum Object Type] = " & Quotes(pHostType), , mGlob.adExecuteNoRecords)
                    blnisRSOpenFine = OpenRecordsetEx(objHostConnection, HostRS, "Select * from [PermissionManagertblGrantHostsListForObjectEnum] where 1=2")
                End If
                ''Read Computer Names from Selected Objects list no need to add to DB with ReportID
                ''Update this Report (with ReportID)
                ''in AccountsLists table (Hosts Db)
                Dim HostArray As String

                If blnisRSOpenFine = True Then
                    'and Update the DB
                    HostArray$ = pHostArray$
                    ' pHostArray is stored whole; no backslash splitting is done here.
                    HostRS.AddNew()
                    HostRS("TaskName") = strReportID
                    HostRS("Host Name") = HostArray$
                    HostRS("Report Name") = strReportName$
                    HostRS("Enum Object Type") = pHostType$
                    HostRS("HostOption") = arrHostOption
                    HostRS("ProfileName") = strProfileName
                    HostRS.Update()
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        blnisRSOpenFine = True
                        Call CloseRecordset(HostRS, blnisRSOpenFine)
                    Else
                        Call CloseRecordsetEx(HostRS)
                    End If
                End If
                ' The connection is closed before the input option is saved, so the save below
                ' does not run on this connection.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call CloseConnection(objHostConnection)
                Else
                    Call CloseDBConnectionEx(objHostConnection)
                End If

                ''Get this profile hosts = input option as NetOption
                Dim strNetOption As NTFSManagerCommon.ReportHostInputOptionEnum = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork
                ''Get all host input proifle name
                Dim strAccountNamesProfile As String = Nothing
                ' The following call saves the network input option with no profile name, 0 and
                ' True, passing strReportID as both the report name and the report ID. It runs
                ' only when the connection opened, and a failure in it is logged by the Catch
                ' below.
                Dim intConnectionOption As NTFSManagerCommon.ScanProfileTypeEnum = vbNullString

                ''Save it to DB
                SavePermissionReportHostInputOption(strReportName$, strNetOption, strAccountNamesProfile, intConnectionOption, 0, True, strReportID)
            End If

        Catch ex As Exception
            ' Logged and swallowed like the other host savers.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "AddServersForPermissionsReportsInDBInteractive")
            mGlob.CloseReportDbObjects(objHostConnection, HostRS)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True once the selected profile's hosts have been handled. It returns False when an
    ''' evaluation build has no usable profile selected or the profile's domains fail
    ''' IsValidScanProfileDomainList, and also when any exception occurs, including one from
    ''' SaveHostListToDb. If no item is selected, SelectedItem.ToString throws, and the method logs
    ''' the exception and returns False.
    ''' </summary>
    Private Function ValidateProfileAndStoreServers(ByVal strGrantPermission As String) As Boolean
        Dim AllChildNodes As New List(Of String)
        Dim bReturn As Boolean = False
        Try

            ' Only builds that are not full versions check for the placeholder text and validate
            ' the profile's domains. Full versions go straight to collecting hosts.
            If Not NTFSManagerCommon.mGlob.GB_FullVersion Then
                ' Both tests are always evaluated because And does not short-circuit. A
                ' placeholder or empty selection skips everything and leaves the result False.
                If Not _cboAccountType.SelectedItem.ToString = "--Select a Profile--" And _
                            Not _cboAccountType.SelectedItem.ToString = String.Empty Then
                    If Not IsValidScanProfileDomainList(_cboAccountType.SelectedItem.ToString()) Then
                        ' The restriction message is shown and False is returned before any host
                        ' is collected or saved.
                        ShowAppEvalDomainRestrictionMessage()
                        Return False
                    End If

                    ' Fills AllChildNodes with the computers for the selected profile name.
                    GetComputerListView(_cboAccountType.SelectedItem.ToString, AllChildNodes)
                    ' A profile with no computers saves nothing but still counts as success. The
                    ' stored rows for this task and type are left as they were, because the delete
                    ' in SaveHostListToDb is skipped too.
                    If AllChildNodes.Count > 0 Then
                        ' strGrantPermission becomes the TaskName and the literal becomes the Enum
                        ' Object Type, which together decide which rows are replaced.
                        Call SaveHostListToDb(strGrantPermission, "Reports-Enumeration-UserGroups", AllChildNodes, _cboAccountType.SelectedItem.ToString)
                    End If
                    bReturn = True
                End If
            Else
                ' The full-version path repeats the save without the placeholder check.
                GetComputerListView(_cboAccountType.SelectedItem.ToString, AllChildNodes)
                If AllChildNodes.Count > 0 Then
                    Call SaveHostListToDb(strGrantPermission, "Reports-Enumeration-UserGroups", AllChildNodes, _cboAccountType.SelectedItem.ToString)
                End If
                bReturn = True
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "ValidateProfileAndStoreServers")
        End Try
        ' bReturn is set only after the save returns, so an exception anywhere above leads here
        ' with False.
        Return bReturn
    End Function

    ''' <summary>
    ''' Writes one tblAccountsList row per list-view item into the given database, after Zap has
    ''' been called for the existing rows of this task. Each row holds the item's text as the
    ''' account, the server taken from SubItem 1's Tag and the report ID.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileSearch(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        ' A failing statement stops the save, and the error reaches the caller once the
        ' connection is released.
        Dim i As Integer
        Dim objAccountsConnection As Object = Nothing
        Dim AccountsRS As Object = Nothing
        Try
            ' Zap runs before the connection below is opened, using the same database and a
            ' TaskName condition.
            Call Zap("tblAccountsList", strDBName, "[TaskName] = " & Quotes(strTaskName))
            objAccountsConnection = CreateObject("ADODB.Connection")
            ' If the connection or recordset fails to open, the method returns quietly without
            ' writing rows.
            If OpenConnection(objAccountsConnection, strDBName) Then
                AccountsRS = CreateObject("ADODB.Recordset")
                ' Opening with 1=2 gives an empty, updatable recordset for appending.
                If OpenRecordSet(AccountsRS, "Select * from [tblAccountsList] where 1=2", objAccountsConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic) Then
                    Dim iedx As Integer = 0
                    ' Items are numbered from zero, so an empty list view runs no iterations and
                    ' adds no rows.
                    For i = iedx To objListView.Items.Count - 1
                        AccountsRS.AddNew()
                        ' A blank or whitespace-only task name leaves the TaskName column
                        ' unassigned on the new row.
                        If Not ISEmpty(Trim(strTaskName)) Then
                            AccountsRS("TaskName").Value = strTaskName
                        End If
                        Dim strServer As String = String.Empty
                        ' Tag is an Object, so it is converted to a String here. A Tag of Nothing
                        ' gives Nothing, which skips the prefix check and is written as is.
                        strServer = objListView.Items(i).SubItems(1).Tag
                        If Not String.IsNullOrEmpty(strServer) Then
                            ' Strips a UNC prefix: "\\SRV01" becomes "SRV01". Names without the
                            ' prefix are kept unchanged.
                            If strServer.StartsWith("\\") Then
                                strServer = strServer.Remove(0, 2)
                            End If
                        End If
                        AccountsRS("ServerName").Value = strServer
                        AccountsRS("Account Name").Value = objListView.Items(i).Text
                        AccountsRS("ReportID").Value = strReportID
                        AccountsRS.Update()
                    Next
                    Dim blnRecordset As Boolean = True
                    ' The recordset is closed before the connection, which stays open until the
                    ' line after the If.
                    Call CloseRecordset(AccountsRS, blnRecordset)
                End If
                Call CloseConnection(objAccountsConnection)
            End If
        Catch ex As Exception
            Call CloseRecordset(AccountsRS, True)
            Call CloseConnection(objAccountsConnection)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' A failure releases the connection and then reaches the caller.
    ''' ValidateProfileAndStoreServers catches it, and because bReturn is only set after the save,
    ''' it returns False.
    ''' </summary>
    Private Sub SaveHostListToDb(ByVal strEnumerationType As String, ByRef HostType As String, ByRef HostList As List(Of String), ByVal strProfileName As String)
        ' Connection handling follows the other host savers. The differences are that
        ' strEnumerationType becomes TaskName, no Report Name is stored and every row gets
        ' HostOption 2.
        Dim objHostConnection As Object = Nothing
        Dim HostRS As Object = Nothing
        Dim blnRetVal As Boolean = False
        Dim blnisRSOpenFine As Boolean = False

        Try
            ''Open an Account Names list Connection
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objHostConnection = CreateObject("ADODB.Connection")
                blnRetVal = OpenConnection(objHostConnection, GObj_DataHandler.DbName("Permission Manager"))
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnRetVal = OpenDBConnectionEx(objHostConnection, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If

            ''Open recordset containing Computer Names If Connection Successful
            If blnRetVal = True Then
                Dim strReportName As String
                Dim HostArray As String
                Dim strTaskName As String
                Dim blnSuccess As Boolean
                ' TaskName comes from the enumeration-type argument, not from a report ID.
                strTaskName = strEnumerationType

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' The delete is keyed on TaskName and Enum Object Type, so a second save for
                    ' the same pair replaces the first.
                    objHostConnection.Execute("Delete from [tblGrantHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName) & " and [Enum Object Type] = " & Quotes(HostType), , mGlob.adExecuteNoRecords)
                    HostRS = CreateObject("ADODB.Recordset")
                    ' The empty recordset from 1=2 is used only for adding rows.
                    blnisRSOpenFine = OpenRecordSet(HostRS, "Select * from tblGrantHostsListForObjectEnum where 1=2", objHostConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    objHostConnection.Execute("Delete from [PermissionManagertblGrantHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName) & " and [Enum Object Type] = " & Quotes(HostType), , mGlob.adExecuteNoRecords)
                    blnisRSOpenFine = OpenRecordsetEx(objHostConnection, HostRS, "Select * from [PermissionManagertblGrantHostsListForObjectEnum] where 1=2")
                End If
                ''Read Computer Names from Selected Objects list add to DB with ReportID
                ''Update this Report (with ReportID)
                ''in AccountsLists table (Hosts Db)

                If blnisRSOpenFine = True Then
                    ' Each list entry becomes one row. Duplicate entries give duplicate rows,
                    ' because nothing here checks for them.
                    For Each strItem As String In HostList
                        strReportName = vbNullString
                        ''and Update the Database
                        ''Set/Get Account Name only ver2.0
                        HostArray$ = strItem

                        ' The computed name after the backslash is not written; Host Name below
                        ' receives the full entry.
                        strReportName$ = Mid$(HostArray$, InStr(HostArray$, "\") + 1)
                        HostRS.AddNew()
                        HostRS("Host Name") = HostArray$
                        HostRS("TaskName") = strTaskName
                        HostRS("Enum Object Type") = HostType
                        HostRS("HostOption") = 2  ''I agree option
                        HostRS("ProfileName") = strProfileName
                        HostRS.Update()

                    Next
                    ' The close routine must match the backend-specific open above.
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        blnSuccess = True
                        Call CloseRecordset(HostRS, blnSuccess)
                    Else
                        Call CloseRecordsetEx(HostRS)
                    End If
                End If
                ' This close runs only on the success path. Failures are handled by
                ' CloseReportDbObjects in the Catch.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call CloseConnection(objHostConnection)
                Else
                    Call CloseDBConnectionEx(objHostConnection)
                End If
            End If
        Catch ex As Exception
            mGlob.CloseReportDbObjects(objHostConnection, HostRS)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns True as soon as more than one checked node is counted, and False for an empty tree
    ''' or a single checked node.
    ''' </summary>
    Private Function HasMultipleCheckedNodes(ByVal objTreeView As TreeView) As Boolean
        Dim iCount As Integer = 0
        Dim bSuccess As Boolean = False
        ' Only the root collection is looped here. Each root's subtree is handed to a helper
        ' together with the running count.
        For Each objNode As TreeNode In objTreeView.Nodes
            If objNode.Checked = True Then
                iCount = iCount + 1
                ' A checked root adds 1 before BasicenumChecked is called for it. An unchecked
                ' root goes to BasicenumChildNodesChecked without adding anything.
                BasicenumChecked(objNode, iCount)
            Else
                BasicenumChildNodesChecked(objNode, iCount)
            End If
            ' The count is tested after each root, so the loop stops early. Two checked roots give
            ' 1 and then 2, and the method exits with True on the second.
            If iCount > 1 Then
                bSuccess = True
                Exit For
            End If
        Next
        Return bSuccess
    End Function
#End Region
End Class
End Namespace
