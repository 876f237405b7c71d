' Saves the revoke wizard's selected shared folders and report-level options, and renames a task
' across host tables in the "Permission Manager" and "Power Search" databases. Every method checks
' ADConnectionManager.BackEndDatabase and takes either an Access branch (ADODB objects made with
' CreateObject) or a SQL Server branch, where most table names get a prefix from GetTableResName
' or strResName. The save methods clear the task's existing rows, then add new rows through a
' recordset opened empty. The rename methods match rows whose TaskName equals the form's
' _currentStatus field. Each method opens and closes its own connection, so they can be called in
' any order.
Imports NTFSManagerCommon
Imports Utilities

Namespace NTFSMANAGER
Partial Public Class frmRevokePermissionWizard
    Inherits System.Windows.Forms.Form

#Region "String Constants"

#End Region

#Region "Functions"
    ''' <summary>
    ''' Writes one row per list view item into the revoke shared-folders table for strTaskName,
    ''' after deleting that task's old rows, so saving twice replaces the list instead of
    ''' duplicating it. Item text is the UNC folder path and ImageKey holds the domain name.
    ''' Subfolder settings come from cServerOptions, keyed by lower-cased path, or else from
    ''' sub-items 1 and 2. blnIncludeFiles is written unchanged on every row.
    ''' </summary>
    Private Sub SaveRevokeSharedFolders(ByRef lvwServers As System.Windows.Forms.ListView, ByRef lngReportID As String, ByRef strTaskName As String, ByRef cServerOptions As Collection, ByRef strDBFullPath As String, ByVal strResName As String, Optional ByVal blnIncludeSubFolders As Boolean = False, Optional ByVal blnIncludeFiles As Boolean = False)
        ' With Resume Next, a failing statement is skipped and the loop goes on, so a bad item can
        ' still produce a row built from leftover values.
        On Error Resume Next
        Dim blnFolderRecordOpen, blnConnectionResult As Boolean
        Dim intCount As Short
        Dim conDB As Object
        Dim rsDB As Object
        Dim objSearchServerOptions As SharedFolderOptions
        Dim strServerName As String
        Dim strFolderPath As String
        Dim strDomainName As String
        Dim intFolderLevel As Int16
        Dim blnIncludeFolders As Boolean

        rsDB = Nothing

        conDB = Nothing

        strFolderPath = String.Empty
        strServerName = String.Empty
        strDomainName = String.Empty
        blnConnectionResult = False
        blnFolderRecordOpen = False
        ' A missing or empty list view returns before any delete, so the task's stored rows are
        ' left untouched.
        If lvwServers Is Nothing = True Then
            Exit Sub
        End If
        If lvwServers.Items.Count = 0 Then
            Exit Sub
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            conDB = CreateObject("ADODB.Connection")
            ' The delete runs before the connection below is opened. If that connection then
            ' fails, the task is left with no rows at all.
            mGlob.Zap("tblRevokeSharedFoldersList", strDBFullPath, "[TaskName] = " & mGlob.Quotes(strTaskName))
            blnConnectionResult = mGlob.OpenConnection(conDB, strDBFullPath)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ' On SQL Server the table name is strResName followed by the base name, inside one
            ' pair of brackets.
            mGlob.ZapSQLTable("[" & strResName & "tblRevokeSharedFoldersList]", strDBFullPath, "[TaskName] = " & mGlob.Quotes(strTaskName))
            blnConnectionResult = mGlob.OpenDBConnectionEx(conDB, strDBFullPath)
        End If

        If blnConnectionResult = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                rsDB = CreateObject("ADODB.Recordset")
                ' The "1=2" filter matches no rows, so the recordset opens empty but with the
                ' table's columns, ready for AddNew.
                blnFolderRecordOpen = mGlob.OpenRecordSet(rsDB, "Select * from [tblRevokeSharedFoldersList] where 1=2", conDB, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnFolderRecordOpen = mGlob.OpenRecordsetEx(conDB, rsDB, "Select * from [" & strResName & "tblRevokeSharedFoldersList] where 1=2")
            End If
            If blnFolderRecordOpen = True Then
                For intCount = 0 To lvwServers.Items.Count - 1
                    strFolderPath = lvwServers.Items(intCount).Text
                    ' Takes the server from a UNC path. For "\\SRV01\Share\Dir", InStr finds the
                    ' next backslash at 8, so Mid(path, 3, 5) gives "SRV01". A path with no
                    ' backslash after position 3 gives length -3, which raises an error; the
                    ' assignment is skipped and the previous item's server name stays.
                    strServerName = Mid(strFolderPath, 3, InStr(3, strFolderPath, "\") - 3)
                    strDomainName = lvwServers.Items(intCount).ImageKey
                    ' The variable is reset first because a missing key makes the Collection
                    ' lookup raise an error. Under Resume Next that leaves the variable Nothing,
                    ' not the previous item's options.
                    objSearchServerOptions = Nothing
                    ' The key is lower-cased, so cServerOptions must have been filled using
                    ' lower-cased paths for lookups to match.
                    objSearchServerOptions = cServerOptions(LCase(strFolderPath))
                    If objSearchServerOptions Is Nothing = False Then
                        blnIncludeFolders = objSearchServerOptions.IncludeSubFolders
                        intFolderLevel = objSearchServerOptions.SubFolderLevel
                    Else
                        ' Both sub-item reads need more than two sub-items. Without them,
                        ' blnIncludeFolders and intFolderLevel keep whatever the previous item
                        ' set, because they are declared outside the loop.
                        If lvwServers.Items(intCount).SubItems.Count > 2 Then
                            blnIncludeFolders = CBool(lvwServers.Items(intCount).SubItems(1).Text)
                        End If
                        If lvwServers.Items(intCount).SubItems.Count > 2 Then
                            ' The level text "All" is stored as 0. Any other text must convert to
                            ' a Short, such as "3" becoming 3.
                            If lvwServers.Items(intCount).SubItems(2).Text = "All" Then
                                intFolderLevel = 0
                            Else
                                intFolderLevel = CShort(lvwServers.Items(intCount).SubItems(2).Text)
                            End If
                        End If
                    End If
                    ' Each row is added and committed on its own, so rows before a failing item
                    ' are already saved.
                    rsDB.AddNew()
                    rsDB.Fields("TaskName").Value = strTaskName
                    rsDB.Fields("ReportID").Value = lngReportID
                    rsDB.Fields("ServerName").Value = strServerName
                    rsDB.Fields("Folder Path").Value = strFolderPath
                    rsDB.Fields("Folder Level").Value = intFolderLevel
                    rsDB.Fields("Include subFolders").Value = blnIncludeFolders
                    rsDB.Fields("Include Files").Value = blnIncludeFiles
                    rsDB.Fields("DomainName").Value = strDomainName
                    rsDB.Update()
                Next
                ' The recordset is closed only if it opened. The connection below is closed
                ' whenever it opened.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(rsDB, True)
                Else
                    mGlob.CloseRecordsetEx(rsDB)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conDB)
            Else
                mGlob.CloseDBConnectionEx(conDB)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stores one row of report-level options for strTaskName in the folder-permission options
    ''' table, with each Boolean saved as "Y" or "N". The SQL Server table uses the fixed prefix
    ''' "PowerSearch", not a resource-name lookup. Errors are logged and control resumes at
    ''' FuncExit.
    ''' </summary>
    Sub SaveFolderPermBuiltinReportLevelOptionsForSearch(ByVal strTaskName As String, ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByRef blnIncludeFiles As Boolean, ByRef blnExactPermissions As Boolean)
        On Error GoTo Err
        Dim rsDB, conDB As Object
        Dim blnConnection As Boolean
        blnConnection = False
        Dim blnRecordsetOpen As Boolean
        blnRecordsetOpen = False
        Dim strHideIdenticalPermissions As String
        Dim strIncludeFiles As String
        Dim strExactPermissions As String
        ' Nothing happens unless both the database path and the report ID are non-empty, as judged
        ' by mGlob.ISEmpty.
        If mGlob.ISEmpty(strDBFullPath) = False And mGlob.ISEmpty(strReportID) = False Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                conDB = CreateObject("ADODB.Connection")
                blnConnection = mGlob.OpenConnection(conDB, strDBFullPath)
            Else
                blnConnection = mGlob.OpenDBConnectionEx(conDB, strDBFullPath)
            End If
            If blnConnection = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    rsDB = CreateObject("ADODB.Recordset")
                    blnRecordsetOpen = mGlob.OpenRecordSet(rsDB, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE 1=2", conDB, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                Else
                    ' As in the Access branch, "1=2" returns an empty recordset that only gives
                    ' column layout for AddNew.
                    blnRecordsetOpen = mGlob.OpenRecordsetEx(conDB, rsDB, "SELECT * FROM [PowerSearchtblFolderPermReportLevelOptions] WHERE 1=2")
                End If
                If blnRecordsetOpen = True Then
                    ' For example, True, False, True become "Y", "N", "Y" in the three option
                    ' columns.
                    strHideIdenticalPermissions = IIf(blnHideIdenticalPermissions, "Y", "N")
                    strIncludeFiles = IIf(blnIncludeFiles, "Y", "N")
                    strExactPermissions = IIf(blnExactPermissions, "Y", "N")
                    rsDB.AddNew()
                    rsDB.Fields("TaskName").Value = strTaskName
                    rsDB.Fields("ReportID").Value = strReportID
                    rsDB.Fields("Hide Identical Permissions").Value = strHideIdenticalPermissions
                    rsDB.Fields("Include Files").Value = strIncludeFiles
                    rsDB.Fields("Show Exact Permissions").Value = strExactPermissions
                    ' The task's old options row is deleted only now, when the new one is ready to
                    ' be written, so only one row per task remains after the insert.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        ' The delete happens after AddNew has filled the pending row but before
                        ' Update commits it, so only that new row remains for the task.
                        mGlob.Zap("[tblFolderPermReportLevelOptions]", strDBFullPath, "[TaskName] = " & mGlob.Quotes(strTaskName))
                    Else
                        mGlob.ZapSQLTable("[PowerSearchtblFolderPermReportLevelOptions]", strDBFullPath, "[TaskName] = " & mGlob.Quotes(strTaskName))
                    End If
                    rsDB.Update()
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(rsDB, True)
                    Else
                        mGlob.CloseRecordsetEx(rsDB)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(conDB)
                Else
                    mGlob.CloseDBConnectionEx(conDB)
                End If
            End If
        End If
' Reached both after the normal path and by Resume from the error handler. Any recordset or
' connection object still assigned is passed to the matching close helper for the back end.
FuncExit:

        If rsDB Is Nothing = False Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseRecordset(rsDB, True)
            Else
                mGlob.CloseRecordsetEx(rsDB)
            End If
        End If
        If conDB Is Nothing = False Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conDB)
            Else
                mGlob.CloseDBConnectionEx(conDB)
            End If
        End If
        Exit Sub
' Logs the error number and description under this form and method name, then jumps to the cleanup
' block.
Err:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SaveFolderPermBuiltinReportLevelOptionsForSearch")
        Resume FuncExit
    End Sub
    ''' <summary>
    ''' Sets TaskName to strNewTaskName in the revoke hosts table of the "Permission Manager"
    ''' database, using one UPDATE statement. Rows are matched on _currentStatus. If the back end is
    ''' neither Access nor SQL Server, no connection opens and nothing runs.
    ''' </summary>
    Private Sub UpdateRevokeHostsTaskName(ByVal strOldTaskName As String, ByVal strNewTaskName As String)
        Dim blnConnection As Boolean
        Dim dbCon As Object = Nothing
        Dim rsDB As Object = Nothing
        blnConnection = False
        Dim blnRecordsetOpen As Boolean = False
        Dim strResName As String = String.Empty
        Dim strSQL As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                dbCon = CreateObject("ADODB.Connection")
                blnConnection = mGlob.OpenConnection(dbCon, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
                ' Access uses the file named by DbName, and its table name has no prefix.
                strSQL = "Update [tblRevokeHostsListForObjectEnum] Set [TaskName]=" & mGlob.Quotes(strNewTaskName) & "where [TaskName]=" & mGlob.Quotes(_currentStatus)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnConnection = mGlob.OpenDBConnectionEx(dbCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
                strResName = StartupHelpers.GObj_DataHandler.GetTableResName("Permission Manager")
                ' SQL Server uses SingleSQLDbName for the connection, and GetTableResName supplies
                ' the prefix placed inside the brackets.
                strSQL = "Update [" & strResName & "tblRevokeHostsListForObjectEnum] Set [TaskName]=" & mGlob.Quotes(strNewTaskName) & "where [TaskName]=" & mGlob.Quotes(_currentStatus)
            End If
            If blnConnection = True Then
                ' Execute sends the UPDATE straight to the database. No recordset is opened, so
                ' rsDB stays Nothing all through this method.
                dbCon.Execute(strSQL)
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(dbCon)
                Else
                    mGlob.CloseDBConnectionEx(dbCon)
                End If
            End If
        Catch ex As Exception
            ' Errors are logged with Err.Number and Err.Description, then CloseReportDbObjects
            ' receives the connection and the never-assigned rsDB.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "UpdateServersForSearchReports")
            mGlob.CloseReportDbObjects(dbCon, rsDB)
        End Try
    End Sub
    ''' <summary>
    ''' Renames the task in the hosts table of the "Power Search" database. Matching rows are edited
    ''' one at a time through an updatable recordset. On SQL Server the table name carries the
    ''' GetTableResName prefix.
    ''' </summary>
    Private Sub UpdateHostsTaskName(ByVal strOldTaskName As String, ByVal strNewTaskName As String)
        Dim blnConnection As Boolean
        Dim dbCon As Object = Nothing
        Dim rsDB As Object = Nothing
        blnConnection = False
        Dim blnRecordsetOpen As Boolean = False
        Dim strSQL As String
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                dbCon = CreateObject("ADODB.Connection")
                blnConnection = mGlob.OpenConnection(dbCon, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            Else
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    blnConnection = mGlob.OpenDBConnectionEx(dbCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
                End If
            End If
            If blnConnection = True Then
                strSQL = "Update [tblHostsListForObjectEnum] Set [TaskName]=" & mGlob.Quotes(strNewTaskName) & "where [TaskName]=" & mGlob.Quotes(_currentStatus)
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    rsDB = CreateObject("ADODB.Recordset")
                    ' Only the TaskName column of the matching rows is selected, since it is the
                    ' only field the loop below writes.
                    blnRecordsetOpen = mGlob.OpenRecordSet(rsDB, "Select [TaskName] from tblHostsListForObjectEnum where [Taskname]=" & mGlob.Quotes(_currentStatus), dbCon, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                Else
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        blnRecordsetOpen = mGlob.OpenRecordsetEx(dbCon, rsDB, "Select [TaskName] from [" & StartupHelpers.GObj_DataHandler.GetTableResName("Power Search") & "tblHostsListForObjectEnum] where [Taskname]=" & mGlob.Quotes(_currentStatus))
                    End If
                End If
                If blnRecordsetOpen = True Then
                    ' If no rows match _currentStatus, EOF is already true and the loop body never
                    ' runs.
                    While Not rsDB.EOF
                        rsDB("TaskName") = strNewTaskName
                        rsDB.Update()
                        rsDB.MoveNext()
                    End While
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(rsDB, True)
                    Else
                        mGlob.CloseRecordsetEx(rsDB)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(dbCon)
                Else
                    mGlob.CloseDBConnectionEx(dbCon)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "UpdateServersForSearchReports")
            mGlob.CloseReportDbObjects(dbCon, rsDB)
        End Try
    End Sub
    ''' <summary>
    ''' Renames the task in the revoke host input settings table of the "Permission Manager"
    ''' database, with a single UPDATE that matches _currentStatus. It is built like the revoke
    ''' hosts rename, including the resource-name prefix on SQL Server.
    ''' </summary>
    Private Sub UpdateRevokeReportHostSettings(ByVal strOldTaskName As String, ByVal strNewTaskName As String)
        Dim blnConnection As Boolean
        Dim dbCon As Object = Nothing
        Dim rsDB As Object = Nothing
        blnConnection = False
        Dim blnRecordsetOpen As Boolean = False
        Dim strResName As String = String.Empty
        Dim strSQL As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                dbCon = CreateObject("ADODB.Connection")
                blnConnection = mGlob.OpenConnection(dbCon, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
                ' The UPDATE changes every row whose TaskName equals _currentStatus in one
                ' statement, however many there are.
                strSQL = "Update [tblRevokeReportHostInputSettings] Set [TaskName]=" & mGlob.Quotes(strNewTaskName) & "where [TaskName]=" & mGlob.Quotes(_currentStatus)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnConnection = mGlob.OpenDBConnectionEx(dbCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
                strResName = StartupHelpers.GObj_DataHandler.GetTableResName("Permission Manager")
                strSQL = "Update [" & strResName & "tblRevokeReportHostInputSettings] Set [TaskName]=" & mGlob.Quotes(strNewTaskName) & "where [TaskName]=" & mGlob.Quotes(_currentStatus)
            End If
            If blnConnection = True Then
                ' If Execute throws, the connection is not closed here; the Catch block hands it
                ' to CloseReportDbObjects instead.
                dbCon.Execute(strSQL)
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(dbCon)
                Else
                    mGlob.CloseDBConnectionEx(dbCon)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "UpdateHostSettingsForSearchReports")
            mGlob.CloseReportDbObjects(dbCon, rsDB)
        End Try
    End Sub
    ''' <summary>
    ''' Renames the task in the host input settings table of the "Power Search" database. It opens a
    ''' recordset of the rows whose TaskName equals _currentStatus and writes strNewTaskName into
    ''' each row, one at a time. On SQL Server the table name gets the GetTableResName prefix for
    ''' "Power Search".
    ''' </summary>
    Private Sub UpdateReportHostSettings(ByVal strOldTaskName As String, ByVal strNewTaskName As String)
        Dim blnConnection As Boolean
        Dim dbCon As Object = Nothing
        Dim rsDB As Object = Nothing
        blnConnection = False
        Dim blnRecordsetOpen As Boolean = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                dbCon = CreateObject("ADODB.Connection")
                blnConnection = mGlob.OpenConnection(dbCon, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            Else
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    blnConnection = mGlob.OpenDBConnectionEx(dbCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
                End If
            End If
            If blnConnection = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    rsDB = CreateObject("ADODB.Recordset")
                    ' A forward-only cursor with optimistic locking lets each row be changed and
                    ' saved in place as the loop moves forward.
                    blnRecordsetOpen = mGlob.OpenRecordSet(rsDB, "Select [TaskName] from tblReportHostInputSettings where [Taskname]=" & mGlob.Quotes(_currentStatus), dbCon, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                Else
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        blnRecordsetOpen = mGlob.OpenRecordsetEx(dbCon, rsDB, "Select [TaskName] from [" & StartupHelpers.GObj_DataHandler.GetTableResName("Power Search") & "tblReportHostInputSettings] where [Taskname]=" & mGlob.Quotes(_currentStatus))
                    End If
                End If
                If blnRecordsetOpen = True Then
                    ' Each row is committed by its own Update before MoveNext, so an error partway
                    ' leaves earlier rows renamed.
                    While Not rsDB.EOF
                        rsDB("TaskName") = strNewTaskName
                        rsDB.Update()
                        rsDB.MoveNext()
                    End While
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(rsDB, True)
                    Else
                        mGlob.CloseRecordsetEx(rsDB)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(dbCon)
                Else
                    mGlob.CloseDBConnectionEx(dbCon)
                End If
            End If
        Catch ex As Exception
            ' Only logs the error here. The connection and recordset get no separate close call in
            ' this handler.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "UpdateHostSettingsForSearchReports")
        End Try
    End Sub

#End Region
End Class
End Namespace
