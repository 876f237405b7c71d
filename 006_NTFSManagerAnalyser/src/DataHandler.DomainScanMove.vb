' Copies per-domain scan settings and host lists from a source table into a destination table,
' tagging each copied row with the report name "Domains-Summary". Both methods open one connection
' and read the source through a recordset, then run one INSERT per source row on that same
' connection. Rows tied to a named task are copied only while that task still has a row in the
' prefixed tblScheduleMain table. Otherwise-unlinked rows are copied without a TaskName. The
' settings method logs a failing statement and goes on, while the hosts-list method stops at the
' first exception.
Imports NTFSManagerCommon
Imports Data
Partial Public Class DataHandler
    '****************************************************************************************************
    'Description        :   Handles all data transactions (database interactions) 
    '                       during use of the NTFSManager Solution
    '****************************************************************************************************
    '


#Region "Summary table write/update/read scheduling modules - part of SQL writing model changes"

#Region "Domains-Summary Table insertion"

    ''' <summary>
    ''' Copies settings in three passes: option-0 summary rows, option-1 summary rows, then all rows
    ''' belonging to other tasks. DBName is prepended inside the brackets, so a DBName of "Old"
    ''' checks [OldtblScheduleMain].
    ''' </summary>
    Private Sub MoveDomainScanSettingsToNewTable(ByRef sDBPath As String, ByRef sTableNameSource As String, ByRef sTableNameDestination As String, ByVal DBName As String)
        ' This is a safe way to backup current schedule data (Before the user starts another type of scan)
        Dim sSQL As String
        ' Any failing statement is logged, then execution resumes at the statement after it, so a
        ' bad row is skipped and the remaining rows are still copied.
        On Error GoTo ErrRoutine

        Dim rsTemp As Object = Nothing
        Dim rs As Object = Nothing
        Dim iTopCounter As Short
        Dim sInsert As String

        ' The column list is left open so that each insert either closes it or appends [TaskName]
        ' before its Values clause.
        sInsert = "Insert into " & sTableNameDestination & "([Domain Name], [Scan Option], [Report Name]"
        ' rsTemp holds the connection, and every later recordset and INSERT runs through it. If it
        ' cannot be opened, nothing is copied.
        If OpenDBConnectionEx(rsTemp, sDBPath) = False Then Exit Sub

        If rsTemp.State Then
            Dim bTaskExists As Boolean
            Dim bTaskName As Boolean

            iTopCounter = 0

            sSQL = "Select [TaskName], [Domain Name], [Option Number] from " & sTableNameSource & " Where [TaskName] = " & DatabaseModule.Quotes("summary") & " And [Option Number] = " & iTopCounter

            ' Pass one selects summary rows with option 0 and uses a client-side cursor, unlike
            ' the later passes.
            OpenRecordsetExWithLocation(rsTemp, rs, sSQL, mGlob.CursorLocationEnum.adUseClient)

            ' A source that could not be opened leaves rs closed (State 0), and its loop is skipped.
            While rs.State AndAlso rs.EOF = False
                ' The scan option is written from iTopCounter, which matches the filtered [Option
                ' Number]. TaskName is left out of these rows.
                sSQL = sInsert & ") Values(" & DatabaseModule.Quotes(rs("Domain Name").Value) & ", " & iTopCounter & ", " & DatabaseModule.Quotes("Domains-Summary") & ")"
                rsTemp.execute(sSQL, , mGlob.adExecuteNoRecords)
                rs.MoveNext()
            End While

            rs.Close()

            ' Evaluated once before pass two: it checks whether a "summary" task of type
            ' "Standard" is still scheduled, and the answer applies to every option-1 row.
            bTaskExists = DatabaseModule.HasData("Select [TaskName] from [" & DBName & "tblScheduleMain] where [TaskName] = " & DatabaseModule.Quotes("summary") & " And [TaskType] = " & DatabaseModule.Quotes("Standard"), sDBPath)

            iTopCounter = 1
            sSQL = "Select [TaskName], [Domain Name], [Option Number] from " & sTableNameSource & " Where [TaskName] = " & DatabaseModule.Quotes("summary") & " And [Option Number] = " & iTopCounter
            OpenRecordsetEx(rsTemp, rs, sSQL)
            While rs.State AndAlso rs.EOF = False
                'First check is for TopList=0 which is for summary report. Check first if anything exists for Summary
                'If Errors occur during summary and assignment then we do not create any new TopLists
                sSQL = "Select [TaskName] from [" & DBName & "tblDomSummaryHostsList] " & " where [TaskName] = " & DatabaseModule.Quotes("summary") & " and [Domain Name] = " & DatabaseModule.Quotes(rs("Domain Name").Value)
                ' Checks whether this domain has a summary hosts list.
                bTaskName = DatabaseModule.HasData(sSQL, sDBPath)

                ' Clearing sSQL lets a row be skipped. If a hosts list exists but the standard
                ' summary task is gone, sSQL stays Nothing, Len returns 0, and no insert runs. If
                ' no hosts list exists, the row is inserted without a TaskName whatever
                ' bTaskExists is.
                sSQL = Nothing
                If bTaskName = True Then
                    If bTaskExists = True Then sSQL = sInsert & ", [TaskName]) Values(" & DatabaseModule.Quotes(rs("Domain Name").Value) & ", " & iTopCounter & ", " & DatabaseModule.Quotes("Domains-Summary") & ", " & DatabaseModule.Quotes(rs("TaskName").Value) & ")"
                Else
                    sSQL = sInsert & ") Values(" & DatabaseModule.Quotes(rs("Domain Name").Value) & ", " & iTopCounter & ", " & DatabaseModule.Quotes("Domains-Summary") & ")"
                End If
                If Len(sSQL) > 0 Then rsTemp.execute(sSQL, , mGlob.adExecuteNoRecords)
                rs.MoveNext()
            End While

            rs.Close()

            'Final list for other
            OpenRecordsetEx(rsTemp, rs, "Select [TaskName], [Domain Name], [Option Number] from " & sTableNameSource & " Where [TaskName] <> " & DatabaseModule.Quotes("summary") & "")

            ' Pass three copies rows of every non-summary task, but only if that task name is
            ' still in tblScheduleMain. Here the option number comes from the row itself.
            While rs.State AndAlso rs.EOF = False
                If DatabaseModule.HasData("Select [TaskName] from [" & DBName & "tblScheduleMain] where [TaskName] = " & DatabaseModule.Quotes(rs("TaskName").Value), sDBPath) = True Then
                    sSQL = sInsert & ", [TaskName]) Values(" & DatabaseModule.Quotes(rs("Domain Name").Value) & ", " & DatabaseModule.Quotes(rs("Option Number").Value) & ", " & DatabaseModule.Quotes("Domains-Summary") & ", " & DatabaseModule.Quotes(rs("TaskName").Value) & ")"
                    rsTemp.execute(sSQL, , mGlob.adExecuteNoRecords)
                End If
                rs.MoveNext()
            End While

            ' The connection is closed only inside the branch where it was found open.
            rsTemp.Close()
        End If

        rs = Nothing
        rsTemp = Nothing
        Exit Sub
ErrRoutine:
        WriteToLog(Err.Number, Err.Description, "Datahandler", "MoveDomainScanSettingsToNewTable")
        ' Resume Next returns to the statement after the one that failed.
        Resume Next
    End Sub


    ''' <summary>
    ''' Copies host lists in two passes: hosts with no task, then hosts linked to a task that is
    ''' still scheduled.
    ''' </summary>
    Private Sub MoveDomainScanHostsListToNewTable(ByRef sDBPath As String, ByRef sTableNameSource As String, ByRef sTableNameDestination As String, ByVal DBName As String)
        ' This is a safe way to backup current schedule data (Before the user starts another type of scan)
        Dim rsTemp As Object = Nothing
        Dim rs As Object = Nothing
        Dim sInsert, sSQL As String

        Try
            ' Exit Try skips to Finally, so the references are still released when the connection
            ' fails.
            If OpenDBConnectionEx(rsTemp, sDBPath) = False Then Exit Try

            If rsTemp.State Then
                'Get all Hosts list to backup file
                sInsert = "Insert into " & sTableNameDestination & "([Domain Name], [Host Name], [Report Name]"

                'List of hosts in domains - summary
                OpenRecordsetEx(rsTemp, rs, "Select [TaskName], [Domain Name], [Host Name] from " & sTableNameSource & " where [TaskName] is null")
                ' Each pass checks the recordset state once, and a pass whose recordset did not
                ' open is skipped.
                If rs.State Then

                    While rs.EOF = False
                        sSQL = sInsert & ") Values(" & DatabaseModule.Quotes(rs("Domain Name").Value) & ", " & DatabaseModule.Quotes(rs("Host Name").Value) & ", " & DatabaseModule.Quotes("Domains-Summary") & ")"
                        rsTemp.execute(sSQL, , mGlob.adExecuteNoRecords)
                        rs.MoveNext()
                    End While

                    rs.Close()
                End If

                ' Create Summary toplists now

                OpenRecordsetEx(rsTemp, rs, "Select [TaskName], [Domain Name], [Host Name] from " & sTableNameSource & " where [TaskName] is not null order by [TaskName]")
                If rs.State Then
                    ' [TaskName] is appended once for the whole pass, because every row here has a
                    ' non-null TaskName. Ordering by TaskName groups each task's hosts together.
                    sInsert = sInsert & ", [TaskName]" ' Begin appending toplist names here
                    While rs.EOF = False
                        ' Each row triggers its own lookup in tblScheduleMain, so hosts of tasks
                        ' that no longer exist are dropped.
                        If DatabaseModule.HasData("Select [TaskName] from [" & DBName & "tblScheduleMain] where [TaskName] = " & DatabaseModule.Quotes(rs("TaskName").Value), sDBPath) = True Then
                            sSQL = sInsert & ") Values(" & DatabaseModule.Quotes(rs("Domain Name").Value) & ", " & DatabaseModule.Quotes(rs("Host Name").Value) & ", " & DatabaseModule.Quotes("Domains-Summary") & ", " & DatabaseModule.Quotes(rs("TaskName").Value) & ")"
                            rsTemp.execute(sSQL, , mGlob.adExecuteNoRecords)
                        End If
                        rs.MoveNext()
                    End While
                    rs.Close()

                End If

                rsTemp.Close()
            End If
            Exit Try
        Catch ex As Exception
            ' An exception abandons all remaining rows and passes; only the log entry records it.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MoveDomainScanHostsListToNewTableSQL")
        Finally
            ' Runs on every path, including the early Exit Try.
            rs = Nothing
            rsTemp = Nothing
        End Try
    End Sub

#End Region

#End Region

End Class
