' Copies report schedule rows from a Jet database table into a scheduled-task table, then adds one
' default HTML export task for each task and tab pair in tblSchedules. Both passes use late-bound
' ADO objects over one connection, which is why Option Strict is off. The first pass must run
' first, because it records the printer that the second pass writes into every generated row.
Option Strict Off
Option Explicit On

Imports Data
Imports NTFSManagerCommon

Partial Public Class DataHandler

#Region "Declarations"
    ''' <summary>
    ''' The two table names are concatenated straight into the SQL, so they must be valid table
    ''' names in the database at osfPath.
    ''' </summary>
    Private Sub ScheduleReportTasks(ByRef osfPath As String, ByRef TblDst As String, ByRef TblScheduledTask As String)
        Const DRIVER = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="
        Dim cn As Object = Nothing
        Dim rstEvnt As Object = Nothing
        Dim rstEvntTask As Object = Nothing
        Dim defaultPrinter As String = ""

        Try
        cn = CreateObject("ADODB.Connection")
        cn.Open(DRIVER & osfPath)

        If cn.State Then
            rstEvnt = CreateObject("ADODB.Recordset")
            ' Cursor type 0 is forward-only and lock type 1 is read-only. Rows with a null file
            ' name or report title are skipped.
            rstEvnt.Open("Select * from " & TblDst & " where [File Name] is not null and [Report Title] is not null", cn, 0, 1)
            If rstEvnt.State Then
                rstEvntTask = CreateObject("ADODB.Recordset")
                ' The condition 1=2 matches no rows, so this opens an empty updatable recordset
                ' (lock type 2) that is used only to append new rows.
                rstEvntTask.Open("Select * from " & TblScheduledTask & " where 1=2", cn, 0, 2)
                If rstEvntTask.State Then
                    While (Not rstEvnt.EOF)
                        rstEvntTask.AddNew()
                        rstEvntTask("TaskName") = rstEvnt("TaskName").value
                        rstEvntTask("Report Name") = rstEvnt("Src Name").value
                        rstEvntTask("Export") = rstEvnt("Export").value
                        rstEvntTask("Export Path") = rstEvnt("Export Path").value
                        rstEvntTask("Export Format") = rstEvnt("Export Format").value
                        rstEvntTask("Print") = rstEvnt("Print").value
                        rstEvntTask("Printer") = rstEvnt("Printer").value
                        rstEvntTask("File Name") = rstEvnt("File Name").value
                        rstEvntTask("Report Title") = rstEvnt("Report Title").value
                        rstEvntTask("Email") = rstEvnt("Email").value
                        rstEvntTask("Email Format") = rstEvnt("Email Format").value
                        rstEvntTask("To Address") = rstEvnt("To Address").value
                        rstEvntTask("From Address") = rstEvnt("From Address").value
                        rstEvntTask("Mail Subject") = rstEvnt("Mail Subject").value
                        rstEvntTask("Mail Body") = rstEvnt("Mail Body").value
                        rstEvntTask("SMTP Server") = rstEvnt("SMTP Server").value
                        rstEvntTask("Is Zip") = rstEvnt("Is Zip").value
                        rstEvntTask("Display Name") = rstEvnt("Display Name").value
                        rstEvntTask.Update()
                        ' Only the first non-null printer is kept. For source printers Null, "P1"
                        ' and "P2", defaultPrinter ends as "P1", because ISEmpty no longer reports
                        ' it empty after "P1".
                        If DatabaseModule.ISEmpty(defaultPrinter) AndAlso Not IsDBNull(rstEvnt("Printer").value) Then
                            defaultPrinter = rstEvnt("Printer").value
                        End If
                        rstEvnt.MoveNext()
                    End While
                    rstEvntTask.Close()
                End If
                rstEvnt.Close()
            End If

            ' The GROUP BY turns repeated TaskName and STab pairs into one row, so each pair gets
            ' exactly one task.
            rstEvnt.Open("Select [TaskName], [STab] from tblSchedules where [Option] is null group by [STab], [TaskName] order by [TaskName]", cn, 0, 1)
            If rstEvnt.State Then
                rstEvntTask.Open("Select * from " & TblScheduledTask & " where 1=2", cn, 0, 2)
                If rstEvntTask.State Then
                    While (Not rstEvnt.EOF)
                        rstEvntTask.AddNew()
                        rstEvntTask("TaskName") = rstEvnt("TaskName").Value
                        rstEvntTask("Report Name") = rstEvnt("STab").Value
                        ' Generated tasks always export as HTML to the Export path and never
                        ' print. Their printer comes from the first pass.
                        rstEvntTask("Export") = "Y"
                        rstEvntTask("Export Path") = mGlob.CurrentPath("Export", True)
                        rstEvntTask("Export Format") = "HTML"
                        rstEvntTask("Print") = "N"
                        rstEvntTask("Printer") = defaultPrinter
                        rstEvntTask.Update()
                        rstEvnt.MoveNext()
                    End While
                    rstEvntTask.Close()
                End If
                rstEvnt.Close()
            End If

            cn.Close()
        End If
        Finally
        ' Closing the connection also closes any recordset still open on it.
        If cn IsNot Nothing AndAlso cn.State Then cn.Close()
        ' Releasing the references lets the COM objects be freed whether the method ended normally
        ' or threw.
        rstEvnt = Nothing
        rstEvntTask = Nothing
        cn = Nothing
        End Try
    End Sub

#End Region

End Class
