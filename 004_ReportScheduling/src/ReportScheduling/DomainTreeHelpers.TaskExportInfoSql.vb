' Copies scheduled-report export settings from the InfotblScheduledReports table in one database
' to the same table in another. The single procedure opens both connections, clears the target
' rows that are about to be replaced, then reads the source rows and inserts each one into the
' target with its values quoted into literal SQL text. The rows copied and the rows cleared depend
' on the task mode. Any runtime error is logged, and the method exits through one cleanup label.
Option Strict Off
Option Explicit On

Imports Pelvera.NTFSManager.Common


Namespace ReportScheduling
Partial Module DomainTreeHelpers

    ''' <summary>
    ''' The column set depends on two flags. omitFileAndTitle drops File Name and Report Title. A
    ''' non-empty taskName adds a TaskName column filled with that name instead of the source row's
    ''' own value. No error reaches the caller; failures are only logged.
    ''' </summary>
    Private Sub MoveExportInfoOfReportsForTaskSQL(ByRef taskMode As String, ByRef sourceConnectionString As String, ByRef targetConnectionString As String, ByRef omitFileAndTitle As Boolean _
    , ByVal reserved1 As String, ByVal reserved2 As String, Optional ByRef taskName As String = "")

        ' Every failure below, including a failed Execute partway through the loop, jumps to
        ' PROC_ERR. Nothing in this method undoes deletes or inserts that have already run.
        On Error GoTo PROC_ERR


        ' These flags gate the work. If either connection fails to open, no delete or insert is
        ' run.
        Dim isSourceOpen As Boolean, isTargetOpen As Boolean
        Dim targetConnection, sourceRecords As Object
        Dim sourceConnection As Object = Nothing
        targetConnection = Nothing
        sourceRecords = Nothing
        Dim isRecordsetOpen As Boolean
        Dim targetTable, selectQuery As String

        Dim tableName As String = String.Empty
        targetTable = String.Empty
        selectQuery = String.Empty

        isSourceOpen = False : isTargetOpen = False : isRecordsetOpen = False


        isSourceOpen = OpenDBConnectionEx(sourceConnection, sourceConnectionString)
        isTargetOpen = OpenDBConnectionEx(targetConnection, targetConnectionString)

        If (isSourceOpen = True) Then

            If (isTargetOpen = True) Then

                ' In "Temp" mode, only the named task's rows are read from the source, and the
                ' whole target table is emptied. For example, with tasks A (2 rows) and B (3 rows)
                ' in the source and taskName A, the target ends with only A's 2 rows.
                If taskMode = "Temp" Then
                    tableName = "[InfotblScheduledReports]"
                    targetTable = tableName
                    selectQuery = "Select * from " & tableName & " Where [TaskName] = " & Quotes(taskName)
                    targetConnection.Execute("Delete from " + targetTable, , mGlob.adExecuteNoRecords)
                Else
                    ' Any other mode reads every source row but deletes only this task's rows in
                    ' the target. In the example above, the target loses its A rows and then
                    ' receives all 5 source rows. Each of them is tagged A when taskName is
                    ' non-empty.
                    tableName = "[InfotblScheduledReports]"
                    targetTable = tableName
                    selectQuery = "Select * from " & tableName
                    targetConnection.Execute("Delete from " + targetTable + " Where [TaskName] =" & Quotes(taskName), , mGlob.adExecuteNoRecords)
                End If

                ' The delete has already run before the source is read, so a failed select leaves
                ' the target with rows removed and none added.
                isRecordsetOpen = OpenRecordsetEx(sourceConnection, sourceRecords, selectQuery)
                If (isRecordsetOpen = True) Then

                    ' Each source row becomes one INSERT. Field values go through Quotes and are
                    ' joined into the statement text, not passed as parameters.
                    Do While Not sourceRecords.EOF

                        ' Both branches send the same columns apart from File Name and Report
                        ' Title. Those two are copied only when omitFileAndTitle is False.
                        If (omitFileAndTitle = True) Then

                            ' With an empty taskName, the TaskName column is left out, so the
                            ' target row gets whatever the target table supplies for it.
                            If ISEmpty(taskName) <> True Then
                                targetConnection.Execute("Insert into " + targetTable + "([TaskName],[Report Name],[Export],[Export Path],[Export Format],[Print],[Printer],[Email],[Email Format],[To Address],[From Address],[Mail Subject],[Mail Body],[SMTP Server],[Is Zip],[Display Name] ) values(" & Quotes(taskName) & "," & Quotes(sourceRecords("Report Name").value) & "," & Quotes(sourceRecords("Export").value) & "," & Quotes(sourceRecords("Export Path").value) & "," & Quotes(sourceRecords("Export Format").value) & "," & Quotes(sourceRecords("Print").value) & "," & Quotes(sourceRecords("Printer").value) & "," & Quotes(sourceRecords("Email").value) & "," & Quotes(sourceRecords("Email Format").value) & "," & Quotes(sourceRecords("To Address").value) & "," & Quotes(sourceRecords("From Address").value) & "," & Quotes(sourceRecords("Mail Subject").value) & "," & Quotes(sourceRecords("Mail Body").value) & "," & Quotes(sourceRecords("SMTP Server").value) & "," & Quotes(sourceRecords("Is Zip").value) & "," & Quotes(sourceRecords("Display Name").value) & ")")
                            Else
                                targetConnection.Execute("Insert into " + targetTable + "([Report Name],[Export],[Export Path],[Export Format],[Print],[Printer],[Email],[Email Format],[To Address],[From Address],[Mail Subject],[Mail Body],[SMTP Server],[Is Zip],[Display Name] ) values(" & Quotes(sourceRecords("Report Name").value) & "," & Quotes(sourceRecords("Export").value) & "," & Quotes(sourceRecords("Export Path").value) & "," & Quotes(sourceRecords("Export Format").value) & "," & Quotes(sourceRecords("Print").value) & "," & Quotes(sourceRecords("Printer").value) & "," & Quotes(sourceRecords("Email").value) & "," & Quotes(sourceRecords("Email Format").value) & "," & Quotes(sourceRecords("To Address").value) & "," & Quotes(sourceRecords("From Address").value) & "," & Quotes(sourceRecords("Mail Subject").value) & "," & Quotes(sourceRecords("Mail Body").value) & "," & Quotes(sourceRecords("SMTP Server").value) & "," & Quotes(sourceRecords("Is Zip").value) & "," & Quotes(sourceRecords("Display Name").value) & ")")
                            End If


                        Else

                            If ISEmpty(taskName) <> True Then
                                targetConnection.Execute("Insert into " + targetTable + "([TaskName],[Report Name],[Export],[Export Path],[Export Format],[Print],[Printer],[File Name],[Report Title],[Email],[Email Format],[To Address],[From Address],[Mail Subject],[Mail Body],[SMTP Server],[Is Zip],[Display Name]) values(" & Quotes(taskName) & "," & Quotes(sourceRecords("Report Name").value) & "," & Quotes(sourceRecords("Export").value) & "," & Quotes(sourceRecords("Export Path").value) & "," & Quotes(sourceRecords("Export Format").value) & "," & Quotes(sourceRecords("Print").value) & "," & Quotes(sourceRecords("Printer").value) & "," & Quotes(sourceRecords("File Name").value) & "," & Quotes(sourceRecords("Report Title").value) & "," & Quotes(sourceRecords("Email").value) & "," & Quotes(sourceRecords("Email Format").value) & "," & Quotes(sourceRecords("To Address").value) & "," & Quotes(sourceRecords("From Address").value) & "," & Quotes(sourceRecords("Mail Subject").value) & "," & Quotes(sourceRecords("Mail Body").value) & "," & Quotes(sourceRecords("SMTP Server").value) & "," & Quotes(sourceRecords("Is Zip").value) & "," & Quotes(sourceRecords("Display Name").value) & ")")
                            Else
                                targetConnection.Execute("Insert into " + targetTable + "([Report Name],[Export],[Export Path],[Export Format],[Print],[Printer],[File Name],[Report Title],[Email],[Email Format],[To Address],[From Address],[Mail Subject],[Mail Body],[SMTP Server],[Is Zip],[Display Name]) values(" & Quotes(sourceRecords("Report Name").value) & "," & Quotes(sourceRecords("Export").value) & "," & Quotes(sourceRecords("Export Path").value) & "," & Quotes(sourceRecords("Export Format").value) & "," & Quotes(sourceRecords("Print").value) & "," & Quotes(sourceRecords("Printer").value) & "," & Quotes(sourceRecords("File Name").value) & "," & Quotes(sourceRecords("Report Title").value) & "," & Quotes(sourceRecords("Email").value) & "," & Quotes(sourceRecords("Email Format").value) & "," & Quotes(sourceRecords("To Address").value) & "," & Quotes(sourceRecords("From Address").value) & "," & Quotes(sourceRecords("Mail Subject").value) & "," & Quotes(sourceRecords("Mail Body").value) & "," & Quotes(sourceRecords("SMTP Server").value) & "," & Quotes(sourceRecords("Is Zip").value) & "," & Quotes(sourceRecords("Display Name").value) & ")")
                            End If

                        End If
                        ' The cursor must advance on each pass, or the loop never reaches EOF.
                        sourceRecords.MoveNext()
                    Loop

                    CloseRecordsetEx(sourceRecords)


                End If

                ' The source connection is closed only when both connections opened. When only the
                ' source opened, it is left for PROC_EXIT to close.
                CloseDBConnectionEx(sourceConnection)

            End If

            CloseDBConnectionEx(targetConnection)

        End If


' Reached both after normal completion and, through Resume, after an error. Any object variable
' still set is passed to the close helpers here.
PROC_EXIT:

        If (sourceRecords IsNot Nothing) Then
            CloseRecordsetEx(sourceRecords)
        End If
        If (sourceConnection IsNot Nothing) Then
            CloseDBConnectionEx(sourceConnection)
        End If
        If (targetConnection IsNot Nothing) Then
            CloseDBConnectionEx(targetConnection)
        End If

        Exit Sub

PROC_ERR:
        ' The error number and description go to the shared log, tagged with this procedure's
        ' name.
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "MoveExportInfoOfReportsForTaskSQL")

        ' Resume clears the error state and continues at the cleanup block.
        Resume PROC_EXIT

    End Sub


End Module
End Namespace
