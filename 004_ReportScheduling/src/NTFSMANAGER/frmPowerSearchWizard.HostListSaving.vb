' Saves the Power Search wizard's selections into the Power Search database. Account names go from
' a list view into PowerSearchtblAccountsList, and host lists go into the
' hosts-for-object-enumeration table of either the Access (MDB) or SQL back end. Each save first
' removes the existing rows for the task (and, for host tables, the object type), then opens a
' recordset that returns no rows and appends one row per item, so a save replaces rather than
' merges. The back end is read from ADConnectionManager.BackEndDatabase at every branch, and each
' object is closed with the helper that matches how it was opened. ValidateProfileAndStoreServers
' turns the profile chosen in _cboFilter into a computer list and hands it to
' AddHostsForPermissionsReportsInDB.
#Region "Imports"

Imports Microsoft.VisualBasic.PowerPacks
Imports Microsoft.Win32
Imports System.Runtime.CompilerServices
Imports ReportScheduling


#End Region

Namespace NTFSMANAGER
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

#Region "Save Search - Shared"

#Region "Save Search - SQL"

    'Save the listview values for Permissions Report
    Public Sub SaveAccountsListSQLSearch(ByRef objListView As ListView, ByVal strTaskName As String, _
                                    ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)

        ' Both ADO objects are late-bound and start as Nothing, so the Catch can hand them to the
        ' close helpers even when the failure came before either was opened.
        Dim objADOCmd As Object = Nothing
        Dim objADORs As Object = Nothing
        Dim strSearchString As String = String.Empty
        Dim i As Integer

        Try

            'Clear existing rows of the task
            Call mGlob.ZapSQLTable("[PowerSearchtblAccountsList]", strDBName, "[TaskName] = " & mGlob.Quotes(strTaskName))

            'Open Connection
            If mGlob.OpenDBConnectionEx(objADOCmd, strDBName) = True Then

                'Open Recordset
                If mGlob.OpenRecordsetEx(objADOCmd, objADORs, "Select * from [PowerSearchtblAccountsList] where 1=2") = True Then

                    ' One row per list view item; with no items, the task's old rows are still
                    ' removed and nothing is added. Example: three accounts give three rows that
                    ' share the same ServerName and ReportID.
                    For i = 0 To objListView.Items.Count - 1

                        ' The recordset came from "where 1=2", which returns no rows, so it only
                        ' serves as an insert buffer that carries the table's columns.
                        objADORs.AddNew()

                        ' TaskName is written only when the name is non-blank after trimming;
                        ' otherwise the column keeps its default value.
                        If mGlob.ISEmpty(Trim(strTaskName)) = False Then
                            objADORs("TaskName").Value = strTaskName
                        End If

                        ' Every row gets the single host passed in; the list view supplies only
                        ' the account name, taken from each item's Text.
                        objADORs("ServerName").Value = strHostName
                        objADORs("Account Name").Value = objListView.Items(i).Text
                        objADORs("ReportID").Value = strReportID

                        ' Update commits each row on its own, so a failure partway through leaves
                        ' the earlier rows in the table.
                        objADORs.Update()

                    Next

                    ' The recordset is closed only if it opened, but the connection is closed
                    ' whenever it opened.
                    Call mGlob.CloseRecordsetEx(objADORs)

                End If

                Call mGlob.CloseDBConnectionEx(objADOCmd)

            End If

        Catch ex As Exception
            ' Inside a Catch, Err carries the caught exception's number and description. Both
            ' close helpers are called here because the failure may have happened with either one
            ' still open; the error then reaches the caller.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SaveAccountsListSQLSearch")
            Call mGlob.CloseRecordsetEx(objADORs)
            Call mGlob.CloseDBConnectionEx(objADOCmd)
            ' A bare Throw rethrows the caught exception with its original stack trace.
            Throw
        Finally
            ' Runs on both the success and failure paths, dropping the local recordset reference.
            objADORs = Nothing
        End Try

    End Sub

    'Save the listview values for Scan profile Permissions Report
    Public Sub SaveAccountsListForScanProfileSQLSearch(ByRef objListView As ListView, ByVal strTaskName As String, _
                                    ByVal strReportID As String, ByVal strDBName As String)
        ' A failing statement is logged and stops the save; rows added before it remain saved, and
        ' the error reaches the caller once the connection is released.
        On Error GoTo ErrHandler

        ' There is no host parameter here; each row's host comes from that list view item's second
        ' column.
        Dim objADOCmd As Object = Nothing
        Dim objADORs As Object = Nothing
        Dim strSearchString As String = String.Empty
        Dim i As Integer
        Dim strHostName As String

        'Clear existing rows of the task
        Call mGlob.ZapSQLTable("[PowerSearchtblAccountsList]", strDBName, "[TaskName] = " & mGlob.Quotes(strTaskName))

        'Open Connection
        If mGlob.OpenDBConnectionEx(objADOCmd, strDBName) = True Then

            'Open Recordset
            If mGlob.OpenRecordsetEx(objADOCmd, objADORs, "Select * from [PowerSearchtblAccountsList] where 1=2") = True Then

                For i = 0 To objListView.Items.Count - 1

                    objADORs.AddNew()

                    If mGlob.ISEmpty(Trim(strTaskName)) = False Then
                        objADORs("TaskName").Value = strTaskName
                    End If

                    ' Reset for each row, so an item with no second column is saved with an
                    ' empty host rather than the previous row's.
                    strHostName = String.Empty
                    ' The host is read from the second column's Tag, not its Text. A missing Tag
                    ' leaves the string Nothing, which the next check handles.
                    If objListView.Items(i).SubItems.Count > 1 Then strHostName = objListView.Items(i).SubItems(1).Tag

                    ' The null or empty guard keeps StartsWith from being called on Nothing.
                    If String.IsNullOrEmpty(strHostName) = False Then
                        ' Only a leading UNC prefix is stripped. Example: "\\SRV01" becomes
                        ' "SRV01" and "\\SRV01\share" becomes "SRV01\share".
                        If strHostName.StartsWith("\\") = True Then
                            strHostName = strHostName.Remove(0, 2)
                        End If
                    End If

                    ' ServerName may be empty for items that have no usable second column.
                    objADORs("ServerName").Value = strHostName
                    objADORs("Account Name").Value = objListView.Items(i).Text
                    objADORs("ReportID").Value = strReportID

                    objADORs.Update()

                Next

                Call mGlob.CloseRecordsetEx(objADORs)

            End If

            Call mGlob.CloseDBConnectionEx(objADOCmd)

        End If

        ' Reached only on the success path; the error path leaves through ErrHandler.
        objADORs = Nothing

        ' Exit Sub stops successful runs from falling into ErrHandler.
        Exit Sub
ErrHandler:
        ' The exception is captured first so the original error survives the logging and close
        ' calls, which may change Err.
        Dim exSave As Exception = Err.GetException()
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SaveAccountsListForScanProfileSQLSearch")
        Call mGlob.CloseRecordsetEx(objADORs)
        Call mGlob.CloseDBConnectionEx(objADOCmd)
        ' Throwing the captured exception passes the original error to the caller, with its stack
        ' trace restarted at this point.
        Throw exSave
    End Sub

#End Region

#End Region

#Region "Add permissions report host for interactive scan from network scan in Access/SQL DB"

    'Add permissions report hosts for interactive scan from network scan in Access/SQL DB
    Private Sub AddHostsForPermissionsReportsInDB(ByRef strObjectType As String, ByRef objHostList As List(Of String), _
                                                  ByVal strTaskName As String, ByVal intPHostName As Integer, ByVal strProfileName As String)

        ' blnOpen stays False when the back end is neither MDB nor SQL, and in that case nothing
        ' is deleted or written.
        Dim blnOpen As Boolean = False


        Dim objADOCmd As Object = Nothing
        Dim objADORs As Object = Nothing

        Dim blnOpenRs As Boolean = False

        Dim strHName As String
        Dim strRepName As String
        Dim strShortName As String
        Dim strHost As String

        Try


            ' For MDB, a new ADODB.Connection is created here and opened on the Power Search
            ' Access file. For SQL, OpenDBConnectionEx fills objADOCmd through its ByRef argument.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                'Open Connection
                objADOCmd = CreateObject("ADODB.Connection")
                blnOpen = mGlob.OpenConnection(objADOCmd, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnOpen = mGlob.OpenDBConnectionEx(objADOCmd, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If


            If blnOpen = True Then

                ' The task name is also stored as each row's Report Name.
                strRepName = strTaskName
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' The delete is limited to this task and object type, so rows the same task
                    ' holds under other enumeration types remain. The MDB table name has no
                    ' PowerSearch prefix.
                    objADOCmd.Execute("Delete from [tblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(strTaskName) & _
                                           " and [Enum Object Type] = " & mGlob.Quotes(strObjectType), , mGlob.adExecuteNoRecords)
                    objADORs = CreateObject("ADODB.Recordset")
                    ' A forward-only, optimistic recordset is enough because rows are only
                    ' appended, never read back.
                    blnOpenRs = mGlob.OpenRecordSet(objADORs, "Select * from tblHostsListForObjectEnum where 1=2", objADOCmd, _
                    DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)

                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    objADOCmd.Execute("Delete from [PowerSearchtblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(strTaskName) & _
                                      " and [Enum Object Type] = " & mGlob.Quotes(strObjectType), , mGlob.adExecuteNoRecords)
                    blnOpenRs = mGlob.OpenRecordsetEx(objADOCmd, objADORs, "Select * from [PowerSearchtblHostsListForObjectEnum] where 1=2")
                End If

                If blnOpenRs = True Then

                    ' One row per host string. Every row shares the same TaskName, object type,
                    ' HostOption and ProfileName.
                    For Each strHost In objHostList

                        strShortName = Nothing
                        ' Host Name is stored exactly as listed, including any domain or backslash
                        ' prefix.
                        strHName = strHost
                        strShortName = Mid$(strHName, InStr(strHName, "\") + 1)

                        objADORs.AddNew()

                        ' Fields are assigned through the late-bound Field object's default
                        ' property, which is the same as setting .Value.
                        objADORs("TaskName") = strTaskName
                        objADORs("Host Name") = strHName
                        objADORs("Report Name") = strRepName
                        objADORs("Enum Object Type") = strObjectType
                        objADORs("HostOption") = intPHostName
                        objADORs("ProfileName") = strProfileName
                        objADORs.Update()
                    Next

                    ' The recordset is closed with the helper that matches the back end that
                    ' opened it.
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Call mGlob.CloseRecordset(objADORs, True)
                    Else
                        Call mGlob.CloseRecordsetEx(objADORs)
                    End If

                End If

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call mGlob.CloseConnection(objADOCmd)
                Else
                    Call mGlob.CloseDBConnectionEx(objADOCmd)
                End If

            End If

        Catch ex As Exception
            ' Errors are logged and swallowed, so the caller gets no sign that the host rows were
            ' not saved. Both ADO objects go to CloseReportDbObjects, whichever of them was open.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddHostsForPermissionsReportsInDBInteractiveScanProfile")
            Call mGlob.CloseReportDbObjects(objADOCmd, objADORs)
        End Try

    End Sub

#End Region

#Region "Add accounts profile and paths list in Access/SQL DB"

    'Add account profile to DB
    Private Sub AddAccountProfileToDBUserEnumeration(ByVal strHostName As String, ByRef strObjectType As String, ByVal strProfileName As String)

        Dim objADOCmd As Object = Nothing
        Dim objADORs As Object = Nothing
        Dim blnOpen As Boolean = False
        Dim blnOpenRs As Boolean = False
        Dim strRepName As String = String.Empty
        Dim strTaskName As String = String.Empty
        Dim strHName As String = String.Empty

        Try


            ' Unlike the sibling methods, any back end that is not MDB takes the SQL path.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                'Open Connection
                objADOCmd = CreateObject("ADODB.Connection")
                blnOpen = mGlob.OpenConnection(objADOCmd, StartupHelpers.GObj_DataHandler.DbName("Power Search"))

            Else
                blnOpen = mGlob.OpenDBConnectionEx(objADOCmd, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If

            If blnOpen = True Then

                'Open Recordset
                strTaskName = strHostName
                ' The host name argument is copied into strTaskName and used as the task key for
                ' both the delete and the new row.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objADOCmd.Execute("Delete from [tblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(strTaskName) & _
                                           " and [Enum Object Type] = " & mGlob.Quotes(strObjectType), , mGlob.adExecuteNoRecords)
                    objADORs = CreateObject("ADODB.Recordset")
                    blnOpenRs = mGlob.OpenRecordSet(objADORs, "Select * from tblHostsListForObjectEnum where 1=2", objADOCmd, _
                    DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                Else
                    objADOCmd.Execute("Delete from [PowerSearchtblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(strTaskName) & _
                                   " and [Enum Object Type] = " & mGlob.Quotes(strObjectType), , mGlob.adExecuteNoRecords)
                    blnOpenRs = mGlob.OpenRecordsetEx(objADOCmd, objADORs, "Select * from [PowerSearchtblHostsListForObjectEnum] where 1=2")
                End If


                If blnOpenRs = True Then

                    ' A single row is written, with an empty Host Name, HostOption 2 and the
                    ' profile name, and no Report Name. HostOption 2 is also the value
                    ' ValidateProfileAndStoreServers passes for profile-based host lists.
                    objADORs.AddNew()

                    objADORs("Host Name") = String.Empty
                    objADORs("TaskName") = strTaskName
                    objADORs("Enum Object Type") = strObjectType
                    objADORs("HostOption") = 2
                    objADORs("ProfileName") = strProfileName

                    objADORs.Update()

                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Call mGlob.CloseRecordset(objADORs, True)
                    Else
                        Call mGlob.CloseRecordsetEx(objADORs)
                    End If

                End If

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call mGlob.CloseConnection(objADOCmd)
                Else
                    Call mGlob.CloseDBConnectionEx(objADOCmd)
                End If

            End If

        Catch ex As Exception
            ' Failures are logged and the objects closed; nothing is rethrown.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddAccountProfileToDBUserEnumeration")
            Call mGlob.CloseReportDbObjects(objADOCmd, objADORs)
        End Try

    End Sub

#End Region

#Region "Add Servers for permissions reports in Access/SQL DB for SQL Grouping"

    'Add server for permissions report to DB
    Private Sub AddServersForPermissionsReportsInDB(ByRef strHostName As String, ByRef strObjectType As String, _
                                                    ByVal strReportName As String, ByVal intPHostName As Integer, ByVal strProfileName As String)

        Dim objADOCmd As Object = Nothing
        Dim objADORs As Object = Nothing
        Dim strHName As String
        Dim strRepName As String = String.Empty
        Dim strTaskName As String = String.Empty

        Dim blnOpen As Boolean = False
        Dim blnOpenRs As Boolean = False

        Try


            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                'Open Connection
                objADOCmd = CreateObject("ADODB.Connection")
                blnOpen = mGlob.OpenConnection(objADOCmd, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnOpen = mGlob.OpenDBConnectionEx(objADOCmd, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If

            If blnOpen = True Then

                ' strTaskName copies the report name, so the TaskName and Report Name columns both
                ' end up holding the report name.
                strTaskName = strReportName

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' Earlier rows for this report and type are removed first, so after a
                    ' successful save the report holds exactly one server row of this type.
                    objADOCmd.Execute("Delete from [tblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(strReportName) & _
                                            " and [Enum Object Type] = " & mGlob.Quotes(strObjectType), , mGlob.adExecuteNoRecords)

                    objADORs = CreateObject("ADODB.Recordset")
                    blnOpenRs = mGlob.OpenRecordSet(objADORs, "Select * from tblHostsListForObjectEnum where 1=2", objADOCmd, _
                    DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)

                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                    objADOCmd.Execute("Delete from [PowerSearchtblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(strReportName) & _
                                            " and [Enum Object Type] = " & mGlob.Quotes(strObjectType), , mGlob.adExecuteNoRecords)

                    blnOpenRs = mGlob.OpenRecordsetEx(objADOCmd, objADORs, "Select * from [PowerSearchtblHostsListForObjectEnum] where 1=2")

                End If

                If blnOpenRs = True Then

                    ' The ByRef host argument is only read, never changed.
                    strHName = strHostName

                    objADORs.AddNew()

                    objADORs("TaskName") = strReportName
                    objADORs("Host Name") = strHName
                    objADORs("Report Name") = strTaskName
                    objADORs("Enum Object Type") = strObjectType
                    objADORs("HostOption") = intPHostName
                    objADORs("ProfileName") = strProfileName
                    objADORs.Update()

                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Call mGlob.CloseRecordset(objADORs, True)
                    Else
                        Call mGlob.CloseRecordsetEx(objADORs)
                    End If

                End If

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call mGlob.CloseConnection(objADOCmd)
                Else
                    Call mGlob.CloseDBConnectionEx(objADOCmd)
                End If

                ' Runs only after the connection opened and has been closed. It runs even if the
                ' recordset failed to open, and it records the report's host input option as
                ' coming from the network.
                Call DomainTreeHelpers.SavePermissionReportHostInputOption(strTaskName, NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork, Nothing, vbNullString, _
                                                                    0, True, strReportName)

            End If

        Catch ex As Exception
            ' The error is logged under this label and not rethrown, so the host input option call
            ' above is skipped whenever an earlier step fails.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddServersForPermissionsReportsInDBInteractive")
            Call mGlob.CloseReportDbObjects(objADOCmd, objADORs)
        End Try

    End Sub

#End Region

#Region "Validate profile and Add Servers for permissions reports in Access/SQL DB"

    'Validate the scan profile and store its servers
    Private Function ValidateProfileAndStoreServers(ByVal strReportName As String) As Boolean

        ' GetComputerListView fills this list in place with the computers for the chosen profile.
        Dim objStringCollection As New List(Of String)
        Dim blnReturn As Boolean = False
        Dim strObjectType As String

        Try

            ' When GB_FullVersion is False, the profile must be a real selection and must pass the
            ' domain list check before any hosts are stored.
            If NTFSManagerCommon.mGlob.GB_FullVersion = False Then

                ' The placeholder text or an empty selection leaves blnReturn False and writes
                ' nothing. A Nothing SelectedItem throws here, and the Catch turns that into a
                ' False result.
                If _cboFilter.SelectedItem.ToString <> "--Select a Profile--" And _cboFilter.SelectedItem.ToString <> String.Empty Then

                    ' An invalid profile domain list shows the restriction message and returns
                    ' False before any database work.
                    If DomainTreeHelpers.IsValidScanProfileDomainList(_cboFilter.SelectedItem.ToString) = False Then
                        DomainTreeHelpers.ShowAppEvalDomainRestrictionMessage()
                        blnReturn = False
                        Return False
                    Else

                        DomainTreeHelpers.GetComputerListView(_cboFilter.SelectedItem.ToString, objStringCollection)

                        ' An empty computer list still returns True but skips the save, so rows
                        ' already stored for this report and type are left untouched.
                        If objStringCollection.Count > 0 Then
                            strObjectType = "Reports-Enumeration-UserGroups"
                            ' The report name becomes the task name, HostOption 2 marks a
                            ' profile-based list, and the combo's text is stored as ProfileName.
                            AddHostsForPermissionsReportsInDB(strObjectType, objStringCollection, strReportName, 2, _cboFilter.SelectedItem.ToString)
                        End If

                        blnReturn = True

                    End If

                End If

            Else

                ' On this path neither the placeholder check nor the domain list check runs, so
                ' the selected text goes straight to GetComputerListView.
                DomainTreeHelpers.GetComputerListView(_cboFilter.SelectedItem.ToString, objStringCollection)

                If objStringCollection.Count > 0 Then
                    strObjectType = "Reports-Enumeration-UserGroups"
                    AddHostsForPermissionsReportsInDB(strObjectType, objStringCollection, strReportName, 2, _cboFilter.SelectedItem.ToString)
                End If

                blnReturn = True

            End If

        Catch ex As Exception
            ' Any exception is logged and leaves blnReturn False.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "ValidateProfileAndStoreServers")
        End Try

        ' True means the profile was accepted, whether or not any hosts were written.
        Return blnReturn

    End Function

#End Region

End Class
End Namespace
