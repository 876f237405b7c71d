' Saves and renames Power Search wizard task settings in whichever back end
' ADConnectionManager.BackEndDatabase selects. That is an Access (MDB) file reached through COM
' ADODB objects and mGlob.OpenConnection/OpenRecordSet, or SQL reached through
' mGlob.OpenDBConnectionEx/OpenRecordsetEx. The save methods delete a task's rows with Zap or
' ZapSQLTable, then add new rows through a recordset that was opened empty. The rename methods
' move rows whose TaskName equals the form field _lastDomainName to a new name, either with one
' UPDATE statement or by walking a recordset. Each method opens and closes its own connection, and
' errors go to mGlob.WriteToLog rather than back to the caller.
Imports NTFSManagerCommon
Imports NTFSManagerCommon.WMIWrapper
Imports UnManagedMethods
Imports System.Diagnostics.CodeAnalysis
Imports Pelvera.Win32.DLLImport
Imports Pelvera.NTFSManager.Common
Imports ReportScheduling


Namespace NTFSMANAGER
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Stores one row of report-level options for a task. The task's existing rows are deleted
    ''' just before the new row is written, so each call replaces the saved options rather than
    ''' adding to them. If strDBFullPath or strReportID is empty, nothing is deleted or written. The
    ''' ByRef flags are only read here and are never changed.
    ''' </summary>
    Public Sub SaveFolderPermBuiltinReportLevelOptionsForSearch(ByVal strTaskName As String, ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByRef blnIncludeFiles As Boolean, ByRef blnExactPermissions As Boolean)
        ' Every later step picks the MDB or SQL helper again from BackEndDatabase, so the open,
        ' read and close calls always match the same back end.
        Dim L_objRS As Object = Nothing
        Dim L_objConn As Object = Nothing
        Dim L_blnOpen As Boolean = False
        Dim L_blnRSOpen As Boolean = False
        ' These three hold the text "Y" or "N" that is written to the table, not Boolean values,
        ' despite their prefix.
        Dim L_blnShowExactPermissions As String
        Dim L_blnIncludeFiles As String
        Dim L_blnHideIdenticalPermissions As String
        ' Any runtime error jumps to ErrHandler, which logs it and resumes at CleanUp, so this Sub
        ' never raises an error to its caller.
        On Error GoTo ErrHandler
        ' And does not short-circuit, so ISEmpty runs on both values; both must be non-empty for
        ' anything to happen.
        If Not mGlob.ISEmpty(strDBFullPath) And Not mGlob.ISEmpty(strReportID) Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' Only the MDB branch creates the ADODB.Connection here; the SQL branch hands
                ' L_objConn, still Nothing, to OpenDBConnectionEx.
                L_objConn = CreateObject("ADODB.Connection")
                L_blnOpen = mGlob.OpenConnection(L_objConn, strDBFullPath)
            Else
                L_blnOpen = mGlob.OpenDBConnectionEx(L_objConn, strDBFullPath)
            End If
            If L_blnOpen = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    L_objRS = CreateObject("ADODB.Recordset")
                    ' The condition 1=2 matches no rows, so the recordset carries only the table's
                    ' columns; it serves as an empty target for AddNew without loading existing
                    ' data.
                    L_blnRSOpen = mGlob.OpenRecordSet(L_objRS, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE " & "1" & "=2", L_objConn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                Else
                    ' On SQL the table name has the fixed prefix "PowerSearch", whereas the rename
                    ' methods below build their prefix from GetTableResName.
                    L_blnRSOpen = mGlob.OpenRecordsetEx(L_objConn, L_objRS, "SELECT * FROM [PowerSearchtblFolderPermReportLevelOptions] WHERE " & "1" & "=2")
                End If
                If L_blnRSOpen = True Then
                    ' IIf maps each flag to a letter, for example blnHideIdenticalPermissions =
                    ' True gives "Y" and False gives "N".
                    L_blnHideIdenticalPermissions = IIf(blnHideIdenticalPermissions = True, "Y", "N")
                    L_blnIncludeFiles = IIf(blnIncludeFiles = True, "Y", "N")
                    L_blnShowExactPermissions = IIf(blnExactPermissions = True, "Y", "N")
                    ' The fields set below stay pending in the recordset until Update; nothing
                    ' reaches the table before then.
                    L_objRS.AddNew()
                    L_objRS("TaskName").Value = strTaskName
                    L_objRS("ReportID").Value = strReportID
                    L_objRS("Hide Identical Permissions").Value = L_blnHideIdenticalPermissions
                    L_objRS("Include Files").Value = L_blnIncludeFiles
                    L_objRS("Show Exact Permissions").Value = L_blnShowExactPermissions
                    ' The task's old row is deleted only now, when the new one is ready to be
                    ' written.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        ' Zap is given the database path rather than L_objConn. If Update then
                        ' fails, this delete is not undone here, and the task is left with no
                        ' options row.
                        Call mGlob.Zap("[tblFolderPermReportLevelOptions]", strDBFullPath, "[TaskName] = " & mGlob.Quotes(strTaskName))
                    Else
                        Call mGlob.ZapSQLTable("[PowerSearchtblFolderPermReportLevelOptions]", strDBFullPath, "[TaskName] = " & mGlob.Quotes(strTaskName))
                    End If
                    ' Update writes the pending AddNew row, so after this the table holds exactly
                    ' one row for the task.
                    L_objRS.Update()
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Call mGlob.CloseRecordset(L_objRS)
                    Else
                        Call mGlob.CloseRecordsetEx(L_objRS)
                    End If

                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call mGlob.CloseConnection(L_objConn)
                Else
                    Call mGlob.CloseDBConnectionEx(L_objConn)
                End If
            End If
        End If
' Execution falls into CleanUp on the normal path as well as from ErrHandler. Any recordset or
' connection that is still not Nothing reaches the close helpers here, including ones already
' closed above.
CleanUp:
        If L_objRS IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call mGlob.CloseRecordset(L_objRS)
            Else
                Call mGlob.CloseRecordsetEx(L_objRS)
            End If
        End If
        If L_objConn IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call mGlob.CloseConnection(L_objConn)
            Else
                Call mGlob.CloseDBConnectionEx(L_objConn)
            End If
        End If
        Exit Sub
ErrHandler:
        ' The log entry records the error's number and description together with the form and
        ' method names, so a failed save is visible only in the log.
        Call mGlob.WriteToLog(Err().Number, Err().Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SaveFolderPermBuiltinReportLevelOptionsForSearch")
        Resume CleanUp
    End Sub


    ''' <summary>
    ''' Renames every row in tblHostsListForObjectEnum whose TaskName equals _lastDomainName to
    ''' strNewTaskName, using one UPDATE statement. The strTaskName argument is not read.
    ''' </summary>
    Private Sub ReplaceTaskNameOnServers(ByVal strTaskName As String, ByVal strNewTaskName As String)
        Dim L_objConn As Object = Nothing
        Dim L_objRS As Object = Nothing
        Dim L_blnOpen As Boolean = False
        Dim L_blnRSOpen As Boolean = False
        Dim L_StrQuery As String = String.Empty
        Dim L_strTableNameRes As String = String.Empty
        Try
            ' If the back end is neither MDB nor SQL, L_blnOpen stays False and the method does
            ' nothing.
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                L_objConn = CreateObject("ADODB.Connection")
                L_blnOpen = mGlob.OpenConnection(L_objConn, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
                ' mGlob.Quotes wraps both names before they are placed into the statement text.
                L_StrQuery = "Update [tblHostsListForObjectEnum] Set [TaskName]=" & mGlob.Quotes(strNewTaskName) & "where [TaskName]=" & mGlob.Quotes(_lastDomainName)
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                L_blnOpen = mGlob.OpenDBConnectionEx(L_objConn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
                L_strTableNameRes = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
                ' On SQL the table name is the result of GetTableResName followed by
                ' "tblHostsListForObjectEnum"; with a prefix of "Abc" the statement targets
                ' [AbctblHostsListForObjectEnum].
                L_StrQuery = "Update [" & L_strTableNameRes & "tblHostsListForObjectEnum] Set [TaskName]=" & mGlob.Quotes(strNewTaskName) & "where [TaskName]=" & mGlob.Quotes(_lastDomainName)
            End If
            If (L_blnOpen = True) Then
                ' Execute runs the UPDATE directly on the connection. If no row matches
                ' _lastDomainName, zero rows change and no error is raised.
                L_objConn.Execute(L_StrQuery)
                If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    Call mGlob.CloseConnection(L_objConn)
                Else
                    Call mGlob.CloseDBConnectionEx(L_objConn)
                End If
            End If
        Catch excp As Exception
            ' Errors are only logged. The caller gets no sign that the rename did not happen.
            mGlob.WriteToLog(Err().Number, Err().Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "UpdateServersForSearchReports")
        End Try
    End Sub

    ''' <summary>
    ''' Renames rows in tblHostsListForObjectEnum from _lastDomainName to strNewTaskName one row at
    ''' a time through an updatable recordset, rather than with a single statement.
    ''' </summary>
    Private Sub ReplaceTaskNameInHostList(ByVal strTaskName As String, ByVal strNewTaskName As String)
        Dim L_objConn As Object = Nothing
        Dim L_objRS As Object = Nothing
        Dim L_blnOpen As Boolean = False
        Dim L_blnRSOpen As Boolean = False
        Try
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                L_objConn = CreateObject("ADODB.Connection")
                L_blnOpen = mGlob.OpenConnection(L_objConn, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                L_blnOpen = mGlob.OpenDBConnectionEx(L_objConn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            If (L_blnOpen = True) Then
                Dim strQuery As String
                strQuery = "Update [tblHostsListForObjectEnum] Set [TaskName]=" & mGlob.Quotes(strNewTaskName) & "where [TaskName]=" & mGlob.Quotes(_lastDomainName)
                If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    L_objRS = CreateObject("ADODB.Recordset")
                    ' The MDB query selects only the TaskName column of matching rows, opened
                    ' forward-only with optimistic locking so each row can be changed as the loop
                    ' passes it.
                    L_blnRSOpen = mGlob.OpenRecordSet(L_objRS, "Select [TaskName] from tblHostsListForObjectEnum where [Taskname]=" & mGlob.Quotes(_lastDomainName), L_objConn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                    ' On SQL the table prefix comes from GetTableResName, the same way
                    ' ReplaceTaskNameOnServers builds it.
                    L_blnRSOpen = mGlob.OpenRecordsetEx(L_objConn, L_objRS, "Select [TaskName] from [" & StartupHelpers.GObj_DataHandler.GetTableResName("Power Search") & "tblHostsListForObjectEnum] where [Taskname]=" & mGlob.Quotes(_lastDomainName))
                End If
                If (L_blnRSOpen = True) Then
                    ' Each pass sets TaskName, writes it with Update, then moves on. An empty
                    ' result set means EOF is True at once and no row changes.
                    While Not L_objRS.EOF
                        L_objRS("TaskName") = strNewTaskName
                        L_objRS.Update()
                        L_objRS.MoveNext()
                    End While
                    If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                        Call mGlob.CloseRecordset(L_objRS)
                    Else
                        Call mGlob.CloseRecordsetEx(L_objRS)
                    End If
                End If
                If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    Call mGlob.CloseConnection(L_objConn)
                Else
                    Call mGlob.CloseDBConnectionEx(L_objConn)
                End If
            End If
        Catch excp As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "UpdateServersForSearchReports")
        End Try
    End Sub

    ''' <summary>
    ''' Renames rows in tblReportHostInputSettings from _lastDomainName to strNewTaskName with one
    ''' UPDATE statement. It follows the same steps as ReplaceTaskNameOnServers, only on a different
    ''' table.
    ''' </summary>
    Private Sub ReplaceTaskNameInReportSettings(ByVal strTaskName As String, ByVal strNewTaskName As String)
        Dim L_objConn As Object = Nothing
        Dim L_objRS As Object = Nothing
        Dim L_blnOpen As Boolean = False
        Dim L_blnRSOpen As Boolean = False
        Dim L_StrQuery As String = String.Empty
        Dim L_strTableNameRes As String = String.Empty
        Try
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                L_objConn = CreateObject("ADODB.Connection")
                L_blnOpen = mGlob.OpenConnection(L_objConn, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
                L_StrQuery = "Update [tblReportHostInputSettings] Set [TaskName]=" & mGlob.Quotes(strNewTaskName) & "where [TaskName]=" & mGlob.Quotes(_lastDomainName)
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                L_blnOpen = mGlob.OpenDBConnectionEx(L_objConn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
                L_strTableNameRes = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
                ' As in ReplaceTaskNameOnServers, the SQL table name is built from the
                ' GetTableResName prefix.
                L_StrQuery = "Update [" & L_strTableNameRes & "tblReportHostInputSettings] Set [TaskName]=" & mGlob.Quotes(strNewTaskName) & "where [TaskName]=" & mGlob.Quotes(_lastDomainName)
            End If
            If (L_blnOpen = True) Then
                ' Matching rows are renamed in a single statement; with zero matches nothing
                ' changes.
                L_objConn.Execute(L_StrQuery)
                If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    Call mGlob.CloseConnection(L_objConn)
                Else
                    Call mGlob.CloseDBConnectionEx(L_objConn)
                End If
            End If
        Catch excp As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "UpdateHostSettingsForSearchReports")
        End Try
    End Sub

    ''' <summary>
    ''' Renames rows in tblReportHostInputSettings from _lastDomainName to strNewTaskName by walking
    ''' an updatable recordset of matching rows, the same way ReplaceTaskNameInHostList works.
    ''' </summary>
    Private Sub SetTaskNameInReportSettings(ByVal strTaskName As String, ByVal strNewTaskName As String)
        Dim L_objConn As Object = Nothing
        Dim L_objRS As Object = Nothing
        Dim L_blnOpen As Boolean = False
        Dim L_blnRSOpen As Boolean = False
        Try
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                L_objConn = CreateObject("ADODB.Connection")
                L_blnOpen = mGlob.OpenConnection(L_objConn, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                L_blnOpen = mGlob.OpenDBConnectionEx(L_objConn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            If (L_blnOpen = True) Then
                If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    L_objRS = CreateObject("ADODB.Recordset")
                    L_blnRSOpen = mGlob.OpenRecordSet(L_objRS, "Select [TaskName] from tblReportHostInputSettings where [Taskname]=" & mGlob.Quotes(_lastDomainName), L_objConn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                    L_blnRSOpen = mGlob.OpenRecordsetEx(L_objConn, L_objRS, "Select [TaskName] from [" & StartupHelpers.GObj_DataHandler.GetTableResName("Power Search") & "tblReportHostInputSettings] where [Taskname]=" & mGlob.Quotes(_lastDomainName))
                End If
                If (L_blnRSOpen = True) Then
                    ' Each row's TaskName is set and saved with Update before MoveNext; if nothing
                    ' matches, the loop body never runs.
                    While Not L_objRS.EOF
                        L_objRS("TaskName") = strNewTaskName
                        L_objRS.Update()
                        L_objRS.MoveNext()
                    End While
                    If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                        Call mGlob.CloseRecordset(L_objRS)
                    Else
                        Call mGlob.CloseRecordsetEx(L_objRS)
                    End If
                End If
                If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    Call mGlob.CloseConnection(L_objConn)
                Else
                    Call mGlob.CloseDBConnectionEx(L_objConn)
                End If
            End If
        Catch excp As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "UpdateHostSettingsForSearchReports")
        End Try
    End Sub


    ''' <summary>
    ''' Replaces the saved ACE type list for strTaskName: old rows are deleted, then one row
    ''' (TaskName, Name) is added for each string in L_objacetypes. An empty list leaves the task
    ''' with no rows, and duplicate strings give duplicate rows. The list is only read, even though
    ''' it is passed ByRef.
    ''' </summary>
    Private Sub SaveSelectedAceTypes(ByVal strTaskName As String, ByRef L_objacetypes As List(Of String))
        Dim L_objConn As Object = Nothing
        Dim L_objRS As Object = Nothing
        Dim L_blnOpen As Boolean = False
        Dim L_blnRSOpen As Boolean = False
        Dim aceType As String
        Try
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                'Delete existing entries for the given task name
                Call mGlob.Zap("tblSelectedAceTypes", StartupHelpers.GObj_DataHandler.DbName("Power Search"), "[TaskName] = " & mGlob.Quotes(strTaskName))
                L_objConn = CreateObject("ADODB.Connection")
                L_blnOpen = mGlob.OpenConnection(L_objConn, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            Else
                ' On SQL the table name has the fixed "PowerSearch" prefix, and the delete targets
                ' the database named by SingleSQLDbName.
                Call mGlob.ZapSQLTable("[PowerSearchtblSelectedAceTypes]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"), "[TaskName] = " & mGlob.Quotes(strTaskName))
                L_blnOpen = mGlob.OpenDBConnectionEx(L_objConn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            If (L_blnOpen = True) Then
                If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    L_objRS = CreateObject("ADODB.Recordset")
                    ' The condition 1=2 opens an empty recordset that exists only to receive
                    ' AddNew rows.
                    L_blnRSOpen = mGlob.OpenRecordSet(L_objRS, "Select * from [tblSelectedAceTypes] where" & " 1" & "=2", L_objConn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                Else
                    L_blnRSOpen = mGlob.OpenRecordsetEx(L_objConn, L_objRS, "Select * from [PowerSearchtblSelectedAceTypes] where" & " 1" & "=2")
                End If
                If (L_blnRSOpen = True) Then
                    For Each aceType In L_objacetypes
                        Err().Clear()
                        If (Err.Number = 0) Then
                            ' Each item gets its own AddNew and Update, so items written before a
                            ' failure stay saved when a later Update throws.
                            L_objRS.AddNew()
                            L_objRS("TaskName") = strTaskName
                            L_objRS("Name") = aceType
                            L_objRS.Update()
                        End If
                    Next
                    If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                        Call mGlob.CloseRecordset(L_objRS)
                    Else
                        Call mGlob.CloseRecordsetEx(L_objRS)
                    End If
                End If
                If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    Call mGlob.CloseConnection(L_objConn)
                Else
                    Call mGlob.CloseDBConnectionEx(L_objConn)
                End If
            End If
        Catch excp As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SaveSelectedAceList")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the saved basic-permission list for strTaskName in the same way
    ''' SaveSelectedAceTypes does. The names come from the form's BasicPermissions member instead of
    ''' an argument.
    ''' </summary>
    Private Sub SaveSelectedBasicPermissions(ByVal strTaskName As String)
        Dim L_objConn As Object = Nothing
        Dim L_objRS As Object = Nothing
        Dim L_blnOpen As Boolean = False
        Dim L_blnRSOpen As Boolean = False
        Dim Basicpermission As String
        Try
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                'Delete existing entries for the given task name
                Call mGlob.Zap("tblSelectedBasicPermissions", StartupHelpers.GObj_DataHandler.DbName("Power Search"), "[TaskName] = " & mGlob.Quotes(strTaskName))
                L_objConn = CreateObject("ADODB.Connection")
                L_blnOpen = mGlob.OpenConnection(L_objConn, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            Else
                Call mGlob.ZapSQLTable("[PowerSearchtblSelectedBasicPermissions]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"), "[TaskName] = " & mGlob.Quotes(strTaskName))
                L_blnOpen = mGlob.OpenDBConnectionEx(L_objConn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            If (L_blnOpen = True) Then
                If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    L_objRS = CreateObject("ADODB.Recordset")
                    ' The empty 1=2 result set gives the table's columns for AddNew without
                    ' reading existing rows.
                    L_blnRSOpen = mGlob.OpenRecordSet(L_objRS, "Select * from [tblSelectedBasicPermissions] where" & " 1" & "=2", L_objConn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                Else
                    L_blnRSOpen = mGlob.OpenRecordsetEx(L_objConn, L_objRS, "Select * from [PowerSearchtblSelectedBasicPermissions] where" & " 1" & "=2")
                End If
                If (L_blnRSOpen = True) Then
                    ' One row is written for each entry in BasicPermissions, in the order that
                    ' member yields them.
                    For Each Basicpermission In BasicPermissions
                        If (Err.Number = 0) Then
                            ' Each row is added and written on its own, so entries saved before an
                            ' error stay in the table.
                            L_objRS.AddNew()
                            L_objRS("TaskName") = strTaskName
                            L_objRS("Name") = Basicpermission
                            L_objRS.Update()
                        End If
                    Next
                    If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                        Call mGlob.CloseRecordset(L_objRS)
                    Else
                        Call mGlob.CloseRecordsetEx(L_objRS)
                    End If
                End If
                If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    Call mGlob.CloseConnection(L_objConn)
                Else
                    Call mGlob.CloseDBConnectionEx(L_objConn)
                End If
            End If
        Catch excp As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SaveSelectedBasicPermissions")
        End Try
    End Sub

End Class
End Namespace
