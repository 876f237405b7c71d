' Copies report criteria rows and custom list rows for scheduled tasks from one database
' connection to another through late-bound connection and recordset objects. Each routine opens
' the source (mTaskNewDb) and destination (mTaskOLDDbS), clears destination rows, and then inserts
' one destination row per source row using concatenated SQL. The mode argument decides which side
' is narrowed to one task: "Temp" filters the source and empties the whole destination table,
' while any other value reads the full source and deletes only that task's destination rows.
' Errors are logged and both routines fall through to a shared cleanup label.
Imports Pelvera.NTFSManager.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Microsoft.Win32

Namespace ReportScheduling
Partial Module DomainTreeHelpers
#Region "Method to Move criteria information of reports for tasks"
    ''' <summary>
    ''' Copies InfotblCriteria1 and InfotblCriteria2 in turn; the destination is only touched if
    ''' both connections open, so a failed second open leaves the destination unchanged.
    ''' </summary>
    Private Sub MoveCriteriaInfoOfReportsForTaskSQL(ByRef mode As String, ByRef mTaskNewDb As String, ByRef mTaskOLDDbS As String, Optional ByRef mTaskName As String = "")
        ' Any runtime error jumps to the handler, which logs it and resumes at CleanUp, so callers
        ' never see a failure.
        On Error GoTo err_Handler 'SET THE ERROR HANDLER
        Dim QSQL1 As String, QSQL2 As String
        Dim RsRept As Object = Nothing, Cn As Object = Nothing, Cn1 As Object = Nothing
        Dim tableName1 As String, tableName2 As String

        If OpenDBConnectionEx(Cn, mTaskNewDb) = True Then
            If OpenDBConnectionEx(Cn1, mTaskOLDDbS) = True Then
                ' For example, with mode "Temp" and task "T1", only T1's source rows are read and
                ' every destination row is deleted first; with another mode, all source rows are
                ' read and only T1's destination rows are deleted.
                If mode = "Temp" Then
                    tableName1 = "[InfotblCriteria1]"
                    tableName2 = "[InfotblCriteria2]"
                    QSQL1 = "Select * from " & tableName1 & " Where [TaskName] = " & Quotes(mTaskName)
                    QSQL2 = "Select * from " & tableName2 & " Where [TaskName] = " & Quotes(mTaskName)
                    Cn1.Execute("Delete from " & tableName1, , mGlob.adExecuteNoRecords)
                    Cn1.Execute("Delete from " & tableName2, , mGlob.adExecuteNoRecords)
                Else
                    tableName1 = "[InfotblCriteria1]"
                    tableName2 = "[InfotblCriteria2]"
                    QSQL1 = "Select * from " & tableName1
                    QSQL2 = "Select * from " & tableName2
                    Cn1.Execute("Delete from " & tableName1 & " Where [TaskName] =" & Quotes(mTaskName), , mGlob.adExecuteNoRecords)
                    Cn1.Execute("Delete from " & tableName2 & " Where [TaskName] =" & Quotes(mTaskName), , mGlob.adExecuteNoRecords)
                End If
                ' The recordset variable is closed after this loop so it can be reused for the
                ' second table's query.
                If OpenRecordsetEx(Cn, RsRept, QSQL1) = True Then
                    Do While Not RsRept.EOF '=False
                        ' With an empty task name the TaskName column is left out of the insert,
                        ' so copied rows carry no task.
                        If ISEmpty(mTaskName) = False Then
                            Cn1.Execute("Insert into " & tableName1 & "([TaskName],[ReportID],[Criteria1]) values(" & Quotes(mTaskName) & "," & Quotes(RsRept("ReportID").value) & "," & Quotes(RsRept("Criteria1").value) & ")")
                        Else
                            Cn1.Execute("Insert into " & tableName1 & "([ReportID],[Criteria1]) values(" & Quotes(RsRept("ReportID").value) & "," & Quotes(RsRept("Criteria1").value) & ")")
                        End If
                        RsRept.MoveNext()
                    Loop
                    RsRept.Close()
                End If
                If OpenRecordsetEx(Cn, RsRept, QSQL2) = True Then
                    Do While Not RsRept.EOF '=False
                        If ISEmpty(mTaskName) = False Then
                            Cn1.Execute("Insert into " & tableName2 & "([TaskName],[ReportID],[Criteria2]) values(" & Quotes(mTaskName) & "," & Quotes(RsRept("ReportID").value) & "," & Quotes(RsRept("Criteria2").value) & ")")
                        Else
                            Cn1.Execute("Insert into " & tableName2 & "([ReportID],[Criteria2]) values(" & Quotes(RsRept("ReportID").value) & "," & Quotes(RsRept("Criteria2").value) & ")")
                        End If
                        RsRept.MoveNext()
                    Loop
                    CloseRecordsetEx(RsRept)
                End If
                ' The destination connection is closed before the source, inside the nesting in
                ' which they were opened.
                CloseDBConnectionEx(Cn1)
            End If
            CloseDBConnectionEx(Cn)
        End If
' Reached both after normal completion and from the error handler, so it releases whatever was
' left open when an error interrupted the copy.
CleanUp:
        If Not RsRept Is Nothing Then CloseRecordsetEx(RsRept)
        If Not Cn Is Nothing Then CloseDBConnectionEx(Cn)
        If Not Cn1 Is Nothing Then CloseDBConnectionEx(Cn1)
        Exit Sub
err_Handler: 'THIS IS THE ERROR HANDLER
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "MoveCriteriaInfoOfReportsForTaskSQL")
        Resume CleanUp
    End Sub
#End Region
#Region "Method to Move custom data for tasks"
    ''' <summary>
    ''' Copies InfotbltCustomList rows from the source to the destination connection; only NodeText
    ''' and NodeTag come from the source rows.
    ''' </summary>
    Private Sub MoveCustomDataForTaskSQL(ByRef mode As String, ByRef mTaskNewDb As String, ByRef mTaskOLDDbS As String)
        On Error GoTo err_Handler 'SET THE ERROR HANDLER
        Dim QSQL1 As String
        Dim Cn As Object = Nothing, Cn1 As Object = Nothing, RsDtls As Object = Nothing
        Dim tableName As String

        If OpenDBConnectionEx(Cn, mTaskNewDb) = True Then
            If OpenDBConnectionEx(Cn1, mTaskOLDDbS) = True Then
                ' Uses the same mode rule as the criteria copy, but the task filter and the delete
                ' use the fixed name "Task" instead of a parameter.
                If mode = "Temp" Then
                    tableName = "[InfotbltCustomList]"
                    QSQL1 = "Select * from " & tableName & " Where [TaskName] = " & Quotes("Task")
                    Cn1.Execute("Delete from " & tableName, , mGlob.adExecuteNoRecords)
                Else
                    tableName = "[InfotbltCustomList]"
                    QSQL1 = "Select * from " & tableName
                    Cn1.Execute("Delete from " & tableName & " Where [TaskName] =" & Quotes("Task"), , mGlob.adExecuteNoRecords)
                End If
                If OpenRecordsetEx(Cn, RsDtls, QSQL1) = True Then
                    Do While Not RsDtls.EOF '=False
                        ' Every inserted row gets the literal TaskName "Task" and ReportID
                        ' "Report114", whatever the source row holds in those columns.
                        Cn1.Execute("Insert into " & tableName & "([TaskName],[ReportID],[NodeText],[NodeTag]) values(" & Quotes("Task") & "," & Quotes("Report114") & "," & Quotes(RsDtls("NodeText").value) & "," & Quotes(RsDtls("NodeTag").value) & ")")
                        RsDtls.MoveNext()
                    Loop
                    CloseRecordsetEx(RsDtls)
                End If
                CloseDBConnectionEx(Cn1)
            End If
            CloseDBConnectionEx(Cn)
        End If
CleanUp:
        If Not RsDtls Is Nothing Then CloseRecordsetEx(RsDtls)
        If Not Cn Is Nothing Then CloseDBConnectionEx(Cn)
        If Not Cn1 Is Nothing Then CloseDBConnectionEx(Cn1)
        Exit Sub
' Logs under this routine's name, then resumes at CleanUp so the open objects are still released.
err_Handler: 'THIS IS THE ERROR HANDLER
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "MoveCustomDataForTaskSQL")
        Resume CleanUp
    End Sub
#End Region

End Module
End Namespace
