Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports Pelvera.DirectoryServices
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports Pelvera.NTFSManager.DomainScanner
Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmRevokePermissionWizard
    Inherits System.Windows.Forms.Form

#Region "Private Methods"

#Region "Viewing Reports Methods"

    Public Sub SaveAccountsListForScanProfileSQLRevoke(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        ' Any failing statement is skipped and execution carries on with the next one. Nothing is
        ' reported to the caller; a failed insert is logged after the loop.
        On Error Resume Next
        Dim lngCount As Integer
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        Dim strServerName As String
        'Delete the AccountsList table (if exists) for the given Task
        ZapSQLTable("[PermissionManagertblRevokeAccountsList]", strDBName, "[TaskName] = " & Quotes(strTaskName))
        If OpenDBConnectionEx(objConn, strDBName) Then
            ' The condition 1=2 returns no rows. The recordset is opened only for its schema, so
            ' new rows can be added without loading existing data.
            If OpenRecordsetEx(objConn, objRs, "Select * from [PermissionManagertblRevokeAccountsList] where 1=2") Then
                For lngCount = 0 To objListView.Items.Count - 1
                    objRs.AddNew()
                    ' A blank task name leaves TaskName at the column default instead of storing
                    ' whitespace.
                    If ISEmpty(Trim(strTaskName)) = False Then
                        objRs!TaskName.Value = strTaskName
                    End If
                    strServerName = String.Empty
                    ' The server name in the list's second column may carry a UNC prefix. "\\FS01"
                    ' is stored as "FS01", and names without the prefix are stored unchanged.
                    strServerName = objListView.Items(lngCount).SubItems(1).Tag
                    If String.IsNullOrEmpty(strServerName) = False Then
                        If strServerName.StartsWith("\\") Then
                            strServerName = strServerName.Remove(0, 2)
                        End If
                    End If
                    objRs("ServerName").Value = strServerName
                    objRs("Account Name").Value = objListView.Items(lngCount).Text
                    objRs("ReportID").Value = strReportID
                    objRs.Update()
                Next
                ' Checked here, before the closes below clear Err.
                If Err.Number <> 0 Then
                    WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SaveAccountsListForScanProfileSQLRevoke")
                End If
                CloseRecordsetEx(objRs)
            End If
            CloseDBConnectionEx(objConn)
        End If
        objRs = Nothing
    End Sub

#End Region

#End Region

#Region "Methods used during the enumeration stage in Interactive Profile"

#Region "Add Hosts For Permissions Reports in Interactive Scan Profile - DB"

    ''' <summary>
    ''' Replaces every host row for this task and enum object type with one row per host in
    ''' objHostList. An empty list leaves only the delete.
    ''' </summary>
    Private Sub AddHostsForScanProfile(ByRef strEnumObjectType As String, ByRef objHostList As List(Of String), ByVal strTaskName As String, ByVal intHostOption As Integer, ByVal strProfileName As String)
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        Dim blnOK As Boolean = False
        Dim strReportName As String
        Dim strTempHostName As String
        Dim blnIsAdded As Boolean = False
        Dim blnFieldsAdded As Boolean = False
        Try

            'Receive the database type and then open the DB applicable to the type

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                'Access DB
                objConn = CreateObject("ADODB.Connection")
                ' For Access, the caller creates the ADODB connection object before opening it.
                ' The SQL Server helper receives objConn by reference instead.
                blnIsAdded = OpenConnection(objConn, GObj_DataHandler.DbName("Permission Manager"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                'Sql server DB
                blnIsAdded = OpenDBConnectionEx(objConn, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If

            ' When no connection opens, nothing is deleted or written. This includes a backend
            ' type that is neither Access nor SQL Server. No log entry is made.
            If blnIsAdded = True Then

                'Current Task Name
                strReportName = strTaskName

                'Receive the database type and then update the DB applicable to the type

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    'Access DB
                    'Remove all entries in the DB for the given task profile except for the server group option
                    objConn.Execute("Delete from [tblRevokeHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName) & " and [Enum Object Type] = " & Quotes(strEnumObjectType), , mGlob.adExecuteNoRecords)

                    'Add all the current server list entries into the DB for the given task profile
                    'Try opening the report view table
                    objRs = CreateObject("ADODB.Recordset")
                    ' The where 1=2 condition returns an empty recordset that is used only to
                    ' append rows. Forward-only with optimistic locking is enough for AddNew and
                    ' Update.
                    blnOK = OpenRecordSet(objRs, "Select * from tblRevokeHostsListForObjectEnum where 1=2", objConn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)

                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    'Sql server DB

                    'Remove all entries in the DB for the given task profile except for the server group option
                    objConn.Execute("Delete from [PermissionManagertblRevokeHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName) & " and [Enum Object Type] = " & Quotes(strEnumObjectType), , mGlob.adExecuteNoRecords)

                    'Add all the current server list entries into the DB for the given task profile
                    'Try opening the report view table
                    blnOK = OpenRecordsetEx(objConn, objRs, "Select * from [PermissionManagertblRevokeHostsListForObjectEnum] where 1=2")

                End If

                ' The delete has already run at this point. If the recordset fails to open, the
                ' task's rows for this object type stay removed and no new ones are written.
                If blnOK = True Then

                    For Each strHostName As String In objHostList

                        strTempHostName = strHostName

                        objRs.AddNew()

                        objRs("TaskName") = strTaskName

                        objRs("Host Name") = strTempHostName

                        objRs("Report Name") = strReportName

                        objRs("Enum Object Type") = strEnumObjectType

                        objRs("HostOption") = intHostOption

                        objRs("ProfileName") = strProfileName

                        objRs.Update()

                    Next

                    'Receive the database type and then close it by the applicable close function

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        'Access DB
                        blnFieldsAdded = True
                        ' Access recordsets are closed with blnFieldsAdded set to True because
                        ' rows were added. SQL Server uses its own close helper.
                        CloseRecordset(objRs, blnFieldsAdded)
                    Else
                        'Sql server DB
                        CloseRecordsetEx(objRs)
                    End If

                End If

                'Receive the database type and then close it by the applicable close function

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    'Access DB
                    CloseConnection(objConn)
                Else
                    'Sql server DB
                    CloseDBConnectionEx(objConn)
                End If

            End If
        Catch Ex As Exception
            ' This catch logs under the name passed here, so search the log for that string.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER" & "-" & "Main" & "-" & "frmRevokePermissionWizard", "AddHostsForPermissionsReportsInDBInteractiveScanProfile")
            mGlob.CloseReportDbObjects(objConn, objRs)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Stores a single row with an empty host name for the task and object type, after removing the
    ''' existing rows for that pair. Report Name is not set.
    ''' </summary>
    Private Sub AddAccountProfileToDBUserEnumeration(ByVal strTaskName As String, ByRef strEnumObjectType As String, ByVal strProfileName As String)
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        Dim blnOK As Boolean = False
        Dim strTaskName1 As String = String.Empty
        Dim blnIsAdded As Boolean = False
        Dim blnFieldsAdded As Boolean = False
        Try
            'Receive the database type and then open the DB applicable to the type
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                'Access DB
                objConn = CreateObject("ADODB.Connection")
                ' Any backend other than Access is treated as SQL Server here, unlike the host
                ' methods, which test for SQL Server explicitly.
                blnIsAdded = OpenConnection(objConn, GObj_DataHandler.DbName("Permission Manager"))
            Else
                'SQL server DB
                blnIsAdded = OpenDBConnectionEx(objConn, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If

            If blnIsAdded = True Then

                'Current Task Name
                strTaskName1 = strTaskName

                'Receive the database type and then update the DB applicable to the type
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    'Access DB
                    'Remove all entries in the DB for the given task profile except for the server group option
                    objConn.Execute("Delete from [tblRevokeHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName1) & " and [Enum Object Type] = " & Quotes(strEnumObjectType), , mGlob.adExecuteNoRecords)
                    'Add all the current server list entries into the DB for the given task profile
                    'Try opening the report view table
                    objRs = CreateObject("ADODB.Recordset")
                    blnOK = OpenRecordSet(objRs, "Select * from tblRevokeHostsListForObjectEnum where 1=2", objConn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    'SQL server DB

                    'Remove all entries in the DB for the given task profile except for the server group option
                    objConn.Execute("Delete from [PermissionManagertblRevokeHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName1) & " and [Enum Object Type] = " & Quotes(strEnumObjectType), , mGlob.adExecuteNoRecords)
                    'Add all the current server list entries into the DB for the given task profile
                    'Try opening the report view table
                    blnOK = OpenRecordsetEx(objConn, objRs, "Select * from [PermissionManagertblRevokeHostsListForObjectEnum] where 1=2")
                End If

                If blnOK = True Then

                    objRs.AddNew()

                    objRs("Host Name") = String.Empty

                    objRs("TaskName") = strTaskName1

                    objRs("Enum Object Type") = strEnumObjectType

                    ' HostOption is fixed at 2 here, while the host-list methods take it from the
                    ' caller.
                    objRs("HostOption") = 2

                    objRs("ProfileName") = strProfileName

                    objRs.Update()

                    'Receive the database type and then close it by the applicable close function
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        'Access DB
                        blnFieldsAdded = True
                        CloseRecordset(objRs, blnFieldsAdded)
                    Else
                        'SQL server DB
                        CloseRecordsetEx(objRs)
                    End If
                End If

                'Receive the database type and then close it by the applicable close function
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    'Access DB
                    CloseConnection(objConn)
                Else
                    'SQL server DB
                    CloseDBConnectionEx(objConn)
                End If

            End If
        Catch Ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER" & "-" & "Main" & "-" & "frmRevokePermissionWizard", "AddAccountProfileToDBUserEnumeration")
            mGlob.CloseReportDbObjects(objConn, objRs)
        End Try

    End Sub

#Region "Add Servers For Permissions Reports in Interactive"

    ''' <summary>
    ''' Each call deletes every row for the task and object type before inserting one host. Repeated
    ''' calls therefore leave only the last host.
    ''' </summary>
    Private Sub AddServersForPermissionsReportsInteractive(ByRef strHostName As String, ByRef strEnumObjectType As String, ByVal strTaskName As String, ByVal intHostOption As Integer, ByVal strProfileName As String)
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        Dim blnOK As Boolean = False
        Dim strTempHostName As String
        Dim strReportName As String = String.Empty
        Dim blnIsAdded As Boolean = False
        Dim blnFieldsAdded As Boolean = False
        Try
            'Receive the database type and then open the DB applicable to the type
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                'Access DB
                objConn = CreateObject("ADODB.Connection")
                blnIsAdded = OpenConnection(objConn, GObj_DataHandler.DbName("Permission Manager"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                'SQL server DB
                blnIsAdded = OpenDBConnectionEx(objConn, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If

            If blnIsAdded = True Then

                'Current Task Name
                strReportName = strTaskName
                'Receive the database type and then update the DB applicable to the type
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    'Access DB
                    'Remove all entries in the DB for the given task profile except for the server group option
                    objConn.Execute("Delete from [tblRevokeHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName) & " and [Enum Object Type] = " & Quotes(strEnumObjectType), , mGlob.adExecuteNoRecords)

                    'Add all the current server list entries into the DB for the given task profile
                    'Try opening the report view table
                    objRs = CreateObject("ADODB.Recordset")
                    blnOK = OpenRecordSet(objRs, "Select * from tblRevokeHostsListForObjectEnum where 1=2", objConn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)

                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    'SQL server DB

                    'Remove all entries in the DB for the given task profile except for the server group option
                    objConn.Execute("Delete from [PermissionManagertblRevokeHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName) & " and [Enum Object Type] = " & Quotes(strEnumObjectType), , mGlob.adExecuteNoRecords)

                    'Add all the current server list entries into the DB for the given task profile
                    'Try opening the report view table
                    blnOK = OpenRecordsetEx(objConn, objRs, "Select * from [PermissionManagertblRevokeHostsListForObjectEnum] where 1=2")

                End If

                If blnOK = True Then

                    strTempHostName = strHostName

                    objRs.AddNew()

                    objRs("TaskName") = strTaskName

                    objRs("Host Name") = strTempHostName

                    objRs("Report Name") = strReportName

                    objRs("Enum Object Type") = strEnumObjectType

                    objRs("HostOption") = intHostOption

                    objRs("ProfileName") = strProfileName

                    objRs.Update()

                    'Receive the database type and then close it by the applicable close function
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        'Access DB
                        blnFieldsAdded = True
                        CloseRecordset(objRs, blnFieldsAdded)
                    Else
                        'SQL server DB
                        CloseRecordsetEx(objRs)
                    End If
                End If

                'Receive the database type and then close it by the applicable close function
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    'Access DB
                    CloseConnection(objConn)
                Else
                    'SQL server DB
                    CloseDBConnectionEx(objConn)
                End If

                ' The host input option is saved whenever the connection opened, even if the row
                ' insert was skipped because the recordset failed to open.
                Dim eReportType As ReportHostInputOptionEnum = ReportHostInputOptionEnum.HostInputOptionFromNetwork

                'Save the host input option
                SavePermissionReportHostInputOption(strReportName, eReportType, Nothing, vbNullString, 0, True, strTaskName)

            End If
        Catch Ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER" & "-" & "Main" & "-" & "frmRevokePermissionWizard", "AddServersForPermissionsReportsInDBInteractive")
            mGlob.CloseReportDbObjects(objConn, objRs)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Returns True only after the selected profile's hosts have been handled. In the evaluation
    ''' edition it returns False for the placeholder entry, an empty selection, or a profile whose
    ''' domains exceed the limits. Any exception also returns False.
    ''' </summary>
    Private Function ValidateProfileAndStoreServers(ByVal strProfileType As String) As Boolean
        Dim objCustomUserGroupName As List(Of String) = New List(Of String)
        Dim blnIsReturned As Boolean = False
        Try
            If GB_FullVersion = False Then
                ' Both comparisons are evaluated because And does not short-circuit. With no
                ' selection, SelectedItem.ToString throws, and the catch makes the result False.
                If AccountComboBox.SelectedItem.ToString() <> "--Select a Profile--" And AccountComboBox.SelectedItem.ToString() <> String.Empty Then
                    If IsValidScanProfileDomainList(AccountComboBox.SelectedItem.ToString()) = False Then
                        ' The domain check must fail before the message is shown. The hosts are
                        ' then not stored.
                        ShowAppEvalDomainRestrictionMessage()
                        Return False
                    Else
                        Call GetComputerListView(AccountComboBox.SelectedItem.ToString(), objCustomUserGroupName)
                        ' Hosts are saved only when the profile yields at least one entry. An
                        ' empty profile leaves earlier saved rows untouched and still returns
                        ' True.
                        If objCustomUserGroupName.Count > 0 Then
                            SaveHostsToRevokeList(strProfileType, "Reports-Enumeration-UserGroups", objCustomUserGroupName, AccountComboBox.SelectedItem.ToString())
                        End If
                    End If

                    blnIsReturned = True
                End If
            Else

                ' The full version skips both the placeholder check and the domain restriction.
                Call GetComputerListView(AccountComboBox.SelectedItem.ToString(), objCustomUserGroupName)
                If objCustomUserGroupName.Count > 0 Then
                    SaveHostsToRevokeList(strProfileType, "Reports-Enumeration-UserGroups", objCustomUserGroupName, AccountComboBox.SelectedItem.ToString())
                End If
                blnIsReturned = True
            End If
        Catch Ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER" & "-" & "Main" & "-" & "frmRevokePermissionWizard", "ValidateProfileAndStoreServers")
        End Try
        Return blnIsReturned
    End Function

#End Region


#Region "Formerly in Form Wizard"

    ''' <summary>
    ''' Access-only counterpart of the SQL method above. It writes one row per list item to
    ''' tblAccountsList, after first removing that task's existing rows.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileSearch(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        On Error Resume Next
        Dim lngCount As Integer
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        'Delete the AccountsList table (if exists) for the given Task
        Zap("tblAccountsList", strDBName, "[TaskName] = " & Quotes(strTaskName))
        objConn = CreateObject("ADODB.Connection")
        If OpenConnection(objConn, strDBName) Then
            objRs = CreateObject("ADODB.Recordset")
            If OpenRecordSet(objRs, "Select * from [tblAccountsList] where 1=2", objConn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic) Then
                Dim strServerName As String
                For lngCount = 0 To objListView.Items.Count - 1
                    objRs.AddNew()
                    If ISEmpty(Trim(strTaskName)) = False Then
                        objRs!TaskName.Value = strTaskName
                    End If
                    strServerName = String.Empty
                    strServerName = objListView.Items(lngCount).SubItems(1).Tag
                    If String.IsNullOrEmpty(strServerName) = False Then
                        If strServerName.StartsWith("\\") Then
                            strServerName = strServerName.Remove(0, 2)
                        End If
                    End If
                    objRs("ServerName").Value = strServerName
                    objRs("Account Name").Value = objListView.Items(lngCount).Text
                    objRs("ReportID").Value = strReportID
                    objRs.Update()
                Next
                ' Checked here, before the closes below clear Err.
                If Err.Number <> 0 Then
                    WriteToLog(Err.Number, Err.Description, "NTFSMANAGER" & "-" & "Main" & "-" & "frmRevokePermissionWizard", "SaveAccountsListForScanProfileSearch")
                End If
                CloseRecordset(objRs, True)
            End If
            CloseConnection(objConn)
        End If
    End Sub

#End Region

End Class
End Namespace
