' Copies a task's schedule, domain-scan and host-input settings from one database to another, row
' by row, through late-bound ADODB connection and recordset objects. ResetTaskSettings opens the
' source, then the target, and runs up to four delete-then-copy passes that share one recordset
' object. Each pass reads from the source with a forward-only, read-only cursor and writes each
' row to the target with its own INSERT. The mode argument sets each pass's scope: "Temp" reads
' only the named task's rows but clears the whole target table, while any other mode reads every
' source row but clears only the named task's target rows. The three Boolean flags decide which
' passes after the schedule pass run.
Imports Microsoft.Win32
Imports Pelvera.Common.NTFSManagerKernel
Imports System.Security.AccessControl
Imports System.Runtime.InteropServices
Imports Pelvera.Common.HostObject
Imports Pelvera.NTFSManager
Imports System.Security.Principal
Imports Pelvera.Common.Cryptography
Imports Pelvera.Common.CSV
Imports Pelvera.Common.Serviceutils

Namespace ReportScheduling
Partial Module DomainTreeHelpers
    ''' <summary>
    ''' The parameters are ByRef, but none is assigned here, so the caller's variables keep their
    ''' values. Once both connections open, the schedule pass runs first. Scan options and the hosts
    ''' list follow only when copyDomainSettings is set and taskName is not empty. Host input
    ''' settings come last, when any flag is set.
    ''' </summary>
    Private Sub ResetTaskSettings(ByRef mode As String, ByRef sourceConnectionString As String, ByRef targetConnectionString As String, ByRef copyDomainSettings As Boolean, Optional ByRef taskName As String = "", Optional ByRef includeHostInput As Boolean = False, Optional ByRef includeProfiles As Boolean = False)
        ' With On Error Resume Next, a failing statement is skipped and execution goes on. A
        ' failed delete or insert therefore does not end the sub: later rows and passes still run,
        ' and no error reaches the caller.
        On Error Resume Next
        Dim targetConnection As Object
        Dim recordSet As Object = Nothing
        Dim sourceConnection As Object = CreateObject("ADODB.Connection")
        targetConnection = CreateObject("ADODB.Connection")
        recordSet = CreateObject("ADODB.Recordset")
        ' The target is opened only inside the branch where the source opened, and each connection
        ' is closed inside the branch that opened it.
        If OpenConnection(sourceConnection, sourceConnectionString) Then
            If OpenConnection(targetConnection, targetConnectionString) Then
                Dim targetScanOptionTable, targetHostInputTable, targetHostsListTable, targetSchedulesTable, hostInputQuery, hostsListQuery, selectQuery, scanOptionTable, hostInputTable, hostsListTable, schedulesTable As String
                ' Take task "Weekly" with 3 matching source rows: in Temp mode the whole target
                ' table is emptied, so it ends with just those 3 rows. Other modes read every
                ' source schedule but delete only Weekly's target rows before inserting.
                If mode = "Temp" Then
                    schedulesTable = "tblSchedules"
                    targetSchedulesTable = schedulesTable
                    selectQuery = "Select * from " & schedulesTable & " Where [TaskName] = " & Quotes(taskName)
                    targetConnection.Execute("Delete from " & targetSchedulesTable, , mGlob.adExecuteNoRecords)
                Else
                    schedulesTable = "tblSchedules"
                    targetSchedulesTable = schedulesTable
                    selectQuery = "Select * from " & schedulesTable
                    targetConnection.Execute("Delete from " & targetSchedulesTable & " Where [TaskName] =" & Quotes(taskName), , mGlob.adExecuteNoRecords)
                End If
                If OpenRecordSet(recordSet, selectQuery, sourceConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) Then
                    Do While Not recordSet.EOF
                        ' Both branches issue the same INSERT apart from spacing, so
                        ' copyDomainSettings does not change which schedule values are written.
                        If copyDomainSettings = True Then
                            If Not ISEmpty(taskName) Then
                                ' Host Input Option goes through Nvl with 0 as fallback and is
                                ' appended without Quotes, unlike the text columns.
                                targetConnection.Execute("Insert into " & targetSchedulesTable & "([TaskName],[Src Name],[RLevel],[STab],[Host Input Option]) values(" & Quotes(taskName) & "," & Quotes(recordSet("Src Name").value) & "," & Quotes(recordSet("RLevel").value) & "," & Quotes(recordSet("STab").value) & "," & Nvl(recordSet("Host Input Option").value, 0) & ")")
                            Else
                                ' With no task name, the TaskName column is left out of the
                                ' insert, so no value is supplied for it.
                                targetConnection.Execute("Insert into " & targetSchedulesTable & "([Src Name],[RLevel],[STab],[Host Input Option]) values(" & Quotes(recordSet("Src Name").value) & "," & Quotes(recordSet("RLevel").value) & "," & Quotes(recordSet("STab").value) & "," & Nvl(recordSet("Host Input Option").value, 0) & ")")
                            End If
                        Else
                            If Not ISEmpty(taskName) Then
                                targetConnection.Execute("Insert into " & targetSchedulesTable & "([TaskName],[Src Name],[RLevel],[STab], [Host Input Option]) values(" & Quotes(taskName) & "," & Quotes(recordSet("Src Name").value) & "," & Quotes(recordSet("RLevel").value) & "," & Quotes(recordSet("STab").value) & "," & Nvl(recordSet("Host Input Option").value, 0) & ")")
                            Else
                                targetConnection.Execute("Insert into " & targetSchedulesTable & "([Src Name],[RLevel],[STab], [Host Input Option]) values(" & Quotes(recordSet("Src Name").value) & "," & Quotes(recordSet("RLevel").value) & "," & Quotes(recordSet("STab").value) & "," & Nvl(recordSet("Host Input Option").value, 0) & ")")
                            End If
                        End If
                        ' The loop ends only on EOF, so leaving out MoveNext would repeat the same
                        ' row forever.
                        recordSet.MoveNext()
                    Loop
                    ' Closing here lets the next pass reopen the same recordSet object, since an
                    ' ADO recordset cannot be opened again while it is still open.
                    recordSet.Close()
                End If
                ' Every row these two passes insert is stamped with taskName, so they run only for
                ' a named task with domain settings requested.
                If copyDomainSettings = True And ISEmpty(taskName) = False Then
                    If mode = "Temp" Then
                        scanOptionTable = "tblDomainScanOption"
                        targetScanOptionTable = scanOptionTable
                        hostsListTable = "tblDomainSummaryHostsList"
                        targetHostsListTable = "tbltmpDomainSummaryHostsList"
                        targetHostsListTable = hostsListTable
                        ' Both tables are read with the same task filter and are wholly cleared in
                        ' the target before either copy starts.
                        selectQuery = "Select * from " & scanOptionTable & " Where [TaskName] = " & Quotes(taskName)
                        hostsListQuery = "Select * from " & hostsListTable & " Where [TaskName] = " & Quotes(taskName)
                        targetConnection.Execute("Delete from " & targetScanOptionTable, , mGlob.adExecuteNoRecords)
                        targetConnection.Execute("Delete from " & targetHostsListTable, , mGlob.adExecuteNoRecords)
                    Else
                        scanOptionTable = "tblDomainScanOption"
                        targetScanOptionTable = scanOptionTable
                        hostsListTable = "tblDomainSummaryHostsList"
                        targetHostsListTable = hostsListTable
                        selectQuery = "Select * from " & scanOptionTable
                        hostsListQuery = "Select * from " & hostsListTable
                        targetConnection.Execute("Delete from " & targetScanOptionTable & " Where [TaskName] =" & Quotes(taskName), , mGlob.adExecuteNoRecords)
                        targetConnection.Execute("Delete from " & targetHostsListTable & " Where [TaskName] =" & Quotes(taskName), , mGlob.adExecuteNoRecords)
                    End If
                    ' Scan option rows are copied first, then hosts list rows, each through its
                    ' own open-read-close cycle on recordSet.
                    If OpenRecordSet(recordSet, selectQuery, sourceConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) Then
                        Do While Not recordSet.EOF
                            targetConnection.Execute("Insert into " & targetScanOptionTable & "([TaskName],[Report Name],[Domain Name],[Scan Option]) values(" & Quotes(taskName) & "," & Quotes(recordSet("Report Name").value) & "," & Quotes(recordSet("Domain Name").value) & "," & Quotes(recordSet("Scan Option").value) & ")")
                            recordSet.MoveNext()
                        Loop
                        recordSet.Close()
                    End If
                    If OpenRecordSet(recordSet, hostsListQuery, sourceConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) Then
                        Do While Not recordSet.EOF
                            targetConnection.Execute("Insert into " & targetHostsListTable & "([TaskName],[Domain Name],[Host Name]) values(" & Quotes(taskName) & "," & Quotes(recordSet("Domain Name").value) & "," & Quotes(recordSet("Host Name").value) & ")")
                            recordSet.MoveNext()
                        Loop
                        recordSet.Close()
                    End If
                End If
                ' Either includeHostInput or includeProfiles alone is enough to run this pass,
                ' even without domain settings. Unlike the domain pass, it also runs when taskName
                ' is empty.
                If copyDomainSettings Or includeHostInput Or includeProfiles Then
                    If mode = "Temp" Then
                        hostInputTable = "tblReportHostInputSettings"
                        targetHostInputTable = "tblReportHostInputSettings"
                        hostInputQuery = "SELECT * FROM " & hostInputTable & " WHERE [TaskName] = " & Quotes(taskName)
                        targetConnection.Execute("DELETE FROM " & targetHostInputTable, , mGlob.adExecuteNoRecords)
                    Else
                        hostInputTable = "tblReportHostInputSettings"
                        targetHostInputTable = "tblReportHostInputSettings"
                        hostInputQuery = "SELECT * FROM " & hostInputTable
                        targetConnection.Execute("DELETE FROM " & targetHostInputTable & " WHERE [TaskName] =" & Quotes(taskName), , mGlob.adExecuteNoRecords)
                    End If
                    If OpenRecordSet(recordSet, hostInputQuery, sourceConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) Then
                        Do While Not recordSet.EOF
                            ' Here Host Input Option is wrapped by Quotes like the other columns,
                            ' rather than passed through Nvl as in the schedule copy.
                            targetConnection.Execute("INSERT INTO " & targetHostInputTable & "([TaskName], [Report Name], [Host Input Option], [Profile Name], [Profile Type]) VALUES(" & Quotes(taskName) & "," & Quotes(recordSet("Report Name").value) & "," & Quotes(recordSet("Host Input Option").value) & "," & Quotes(recordSet("Profile Name").value) & "," & Quotes(recordSet("Profile Type").value) & ")")
                            recordSet.MoveNext()
                        Loop
                    End If
                End If
                ' Connections close in reverse order of opening: the target here, the source after
                ' it.
                CloseConnection(targetConnection)
            End If
            CloseConnection(sourceConnection)
        End If
        ' Clearing the late-bound references releases the COM objects this sub created.
        recordSet = Nothing
        sourceConnection = Nothing
        targetConnection = Nothing
    End Sub
End Module
End Namespace
