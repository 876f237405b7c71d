' Copies the scheduled-report export settings of a task from one database to another, working only
' when the back end is the MDB option. The sub opens a source and a destination ADO connection,
' clears the destination's matching rows, reads the source rows forward-only, and writes each one
' back as a SQL INSERT built from quoted field values. The report type picks the scope: "Temp"
' empties the whole destination table but copies only the named task's rows. Any other type
' deletes only the named task's rows and copies every source row. Errors are logged, and cleanup
' runs through one shared exit label.
Imports NTFSManagerCommon

Namespace ReportScheduling

    Partial Module DomainTreeHelpers

        ''' <summary>
        ''' cnnFrom is the source connection string and cnnTo the destination. strTaskName, when
        ''' given, is written into every copied row's TaskName column in place of the source value.
        ''' IsDeleteExisting chooses which column set is copied.
        ''' </summary>
        Private Sub MoveExportInfoOfReportsForTask(ByRef strReportType As String, ByRef cnnFrom As String, _
        ByRef cnnTo As String, ByRef IsDeleteExisting As Boolean, Optional ByRef strTaskName As String = "")

            ' Any runtime error jumps to ProcError, which logs it and resumes at ProcExit, so
            ' every object opened here is closed on both paths.
            On Error GoTo ProcError

            ' cnnADO reads from the source (cnnFrom), and cnnADOFrom writes to the destination
            ' (cnnTo), whatever the variable names suggest.
            Dim cnnADO As Object = Nothing
            Dim cnnADOFrom As Object = Nothing
            Dim rsReports As Object = Nothing
            ' These flags stay False unless the MDB branch runs, so any other back end skips all
            ' work and falls straight to ProcExit.
            Dim IsConectionOpened As Boolean
            Dim IsConectionOpenedFrom As Boolean
            Dim IsRecordsetOpened As Boolean

            Dim strDestTblReportsInfo As String = String.Empty
            Dim strReportTypeSelectQuery As String = String.Empty

            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then

                cnnADO = CreateObject("ADODB.Connection")
                cnnADOFrom = CreateObject("ADODB.Connection")
                rsReports = CreateObject("ADODB.Recordset")

                ' Both connections must open before anything is deleted. If either fails, no
                ' destination row is touched.
                IsConectionOpened = OpenConnection(cnnADO, cnnFrom)
                IsConectionOpenedFrom = OpenConnection(cnnADOFrom, cnnTo)

            End If

            If (IsConectionOpened = True) Then
                If (IsConectionOpenedFrom = True) Then


                    Dim strDSTable As String = String.Empty

                    ' Example: with strReportType "Temp" and task "Nightly", the destination table
                    ' is emptied and only source rows whose TaskName is 'Nightly' are copied. With
                    ' "Main" and the same task, only 'Nightly' rows are removed from the
                    ' destination, then all source rows are copied and stamped 'Nightly'.
                    If (strReportType = "Temp") Then

                        strDestTblReportsInfo = "tblScheduledReports"
                        strDSTable = strDestTblReportsInfo
                        strReportTypeSelectQuery = "Select * from " & strDestTblReportsInfo & " Where [TaskName] = " & Quotes(strTaskName)
                        ' This delete has no WHERE clause, so every row of the destination table
                        ' is removed, not just this task's rows.
                        cnnADOFrom.Execute("Delete from " & strDSTable, , mGlob.adExecuteNoRecords)

                    Else

                        strDestTblReportsInfo = "tblScheduledReports"
                        strDSTable = strDestTblReportsInfo
                        ' No filter on the source here: every report row, whatever its task, is
                        ' read and re-stamped with strTaskName below.
                        strReportTypeSelectQuery = "Select * from " & strDestTblReportsInfo
                        ' The delete runs before the source recordset is opened. If that open
                        ' fails, the destination is left with this task's rows removed and nothing
                        ' inserted.
                        cnnADOFrom.Execute("Delete from " & strDSTable & " Where [TaskName] =" & Quotes(strTaskName), , mGlob.adExecuteNoRecords)

                    End If

                    If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                        ' Opened forward-only and read-only, since the loop only walks rows once
                        ' and never edits the source.
                        IsRecordsetOpened = OpenRecordSet(rsReports, strReportTypeSelectQuery, cnnADO, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                    End If

                    If (IsRecordsetOpened = True) Then

                        Do While Not rsReports.EOF

                            ' When True, the INSERT leaves out File Name and Report Title, so
                            ' those destination columns get whatever the table supplies by
                            ' default. When False, all seventeen data columns are copied.
                            If (IsDeleteExisting = True) Then

                                ' With a task name, TaskName is the first column and its value is
                                ' strTaskName, not the source row's TaskName. With an empty name,
                                ' the column is omitted entirely.
                                If (ISEmpty(strTaskName) = False) Then
                                    ' Every value, including flags such as Export, Print and Is
                                    ' Zip, goes through Quotes, so each is written as a quoted
                                    ' literal whatever its source type.
                                    cnnADOFrom.Execute("Insert into " & strDSTable & "([TaskName],[Report Name],[Export],[Export Path],[Export Format],[Print],[Printer],[Email],[Email Format],[To Address],[From Address],[Mail Subject],[Mail Body],[SMTP Server],[Is Zip],[Display Name] ) values(" & Quotes(strTaskName) & "," & _
                                     Quotes(rsReports("Report Name").value) & "," & _
                                     Quotes(rsReports("Export").value) & "," & _
                                     Quotes(rsReports("Export Path").value) & "," & _
                                       Quotes(rsReports("Export Format").value) & "," & _
                                        Quotes(rsReports("Print").value) & "," & _
                                        Quotes(rsReports("Printer").value) & "," & _
                                       Quotes(rsReports("Email").value) & "," & _
                                       Quotes(rsReports("Email Format").value) & "," & _
                                       Quotes(rsReports("To Address").value) & "," & _
                                         Quotes(rsReports("From Address").value) & "," & _
                                       Quotes(rsReports("Mail Subject").value) & "," & _
                                       Quotes(rsReports("Mail Body").value) & "," & _
                                   Quotes(rsReports("SMTP Server").value) & "," & _
                                    Quotes(rsReports("Is Zip").value) & "," & Quotes(rsReports("Display Name").value) & ")")
                                Else
                                    ' Same as above but without TaskName, leaving that destination
                                    ' column to its default.
                                    cnnADOFrom.Execute("Insert into " & strDSTable & "([Report Name],[Export],[Export Path],[Export Format],[Print],[Printer],[Email],[Email Format],[To Address],[From Address],[Mail Subject],[Mail Body],[SMTP Server],[Is Zip],[Display Name] ) values(" & _
                                     Quotes(rsReports("Report Name").value) & "," & _
                                     Quotes(rsReports("Export").value) & "," & _
                                     Quotes(rsReports("Export Path").value) & "," & _
                                       Quotes(rsReports("Export Format").value) & "," & _
                                        Quotes(rsReports("Print").value) & "," & _
                                        Quotes(rsReports("Printer").value) & "," & _
                                       Quotes(rsReports("Email").value) & "," & _
                                       Quotes(rsReports("Email Format").value) & "," & _
                                       Quotes(rsReports("To Address").value) & "," & _
                                         Quotes(rsReports("From Address").value) & "," & _
                                       Quotes(rsReports("Mail Subject").value) & "," & _
                                       Quotes(rsReports("Mail Body").value) & "," & _
                                   Quotes(rsReports("SMTP Server").value) & "," & _
                                    Quotes(rsReports("Is Zip").value) & "," & Quotes(rsReports("Display Name").value) & ")")
                                End If

                            Else

                                ' Full column set. It adds File Name and Report Title, in that
                                ' order, between Printer and Email; the value list must keep the
                                ' same order as the column list.
                                If (ISEmpty(strTaskName) = False) Then
                                    cnnADOFrom.Execute("Insert into " & strDSTable & "([TaskName],[Report Name],[Export],[Export Path],[Export Format],[Print],[Printer],[File Name],[Report Title],[Email],[Email Format],[To Address],[From Address],[Mail Subject],[Mail Body],[SMTP Server],[Is Zip],[Display Name]) values(" & Quotes(strTaskName) & "," & _
                                     Quotes(rsReports("Report Name").value) & "," & _
                                     Quotes(rsReports("Export").value) & "," & _
                                     Quotes(rsReports("Export Path").value) & "," & _
                                       Quotes(rsReports("Export Format").value) & "," & _
                                        Quotes(rsReports("Print").value) & "," & _
                                        Quotes(rsReports("Printer").value) & "," & _
                                      Quotes(rsReports("File Name").value) & "," & _
                                       Quotes(rsReports("Report Title").value) & "," & _
                                       Quotes(rsReports("Email").value) & "," & _
                                       Quotes(rsReports("Email Format").value) & "," & _
                                       Quotes(rsReports("To Address").value) & "," & _
                                         Quotes(rsReports("From Address").value) & "," & _
                                       Quotes(rsReports("Mail Subject").value) & "," & _
                                       Quotes(rsReports("Mail Body").value) & "," & _
                                   Quotes(rsReports("SMTP Server").value) & "," & _
                                    Quotes(rsReports("Is Zip").value) & "," & Quotes(rsReports("Display Name").value) & ")")
                                Else
                                    ' Full column set without TaskName. Column and value positions
                                    ' must stay aligned when editing either list.
                                    cnnADOFrom.Execute("Insert into " & strDSTable & "([Report Name],[Export],[Export Path],[Export Format],[Print],[Printer],[File Name],[Report Title],[Email],[Email Format],[To Address],[From Address],[Mail Subject],[Mail Body],[SMTP Server],[Is Zip],[Display Name]) values(" & _
                                     Quotes(rsReports("Report Name").value) & "," & _
                                     Quotes(rsReports("Export").value) & "," & _
                                     Quotes(rsReports("Export Path").value) & "," & _
                                       Quotes(rsReports("Export Format").value) & "," & _
                                       Quotes(rsReports("Print").value) & "," & _
                                        Quotes(rsReports("Printer").value) & "," & _
                                          Quotes(rsReports("File Name").value) & "," & _
                                       Quotes(rsReports("Report Title").value) & "," & _
                                       Quotes(rsReports("Email").value) & "," & _
                                       Quotes(rsReports("Email Format").value) & "," & _
                                       Quotes(rsReports("To Address").value) & "," & _
                                         Quotes(rsReports("From Address").value) & "," & _
                                       Quotes(rsReports("Mail Subject").value) & "," & _
                                       Quotes(rsReports("Mail Body").value) & "," & _
                                   Quotes(rsReports("SMTP Server").value) & "," & _
                                    Quotes(rsReports("Is Zip").value) & "," & Quotes(rsReports("Display Name").value) & ")")
                                End If

                            End If
                            ' Advances the forward-only cursor. Without it the loop would insert
                            ' the same row forever.
                            rsReports.MoveNext()

                        Loop
                        ' Closed here on success. ProcExit still checks the variable afterward,
                        ' because it is not set to Nothing in this sub.
                        CloseRecordset(rsReports, True)
                    End If

                    ' The source connection is closed only when both connections opened. Otherwise
                    ' ProcExit handles it.
                    CloseConnection(cnnADO)

                End If

                ' Reached whenever the source opened, whether or not the destination did.
                CloseConnection(cnnADOFrom)

            End If

' Shared cleanup for normal and error exits. It acts on each object that was created, which
' happens only on the MDB path.
ProcExit:
            If (Not rsReports Is Nothing) Then
                CloseRecordset(rsReports, True)

            End If

            If (Not cnnADO Is Nothing) Then
                CloseConnection(cnnADO)

            End If

            If (Not cnnADOFrom Is Nothing) Then
                CloseConnection(cnnADOFrom)

            End If
            Exit Sub

ProcError:

            ' Logs the error number and text under the "mGlob" source name with this sub's name,
            ' then continues to cleanup without rethrowing, so callers are not told the copy
            ' failed.
            mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "MoveExportInfoOfReportsForTask")
            Resume ProcExit

        End Sub

    End Module
End Namespace
