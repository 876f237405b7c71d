' Moves scheduled report settings into a temporary table over one late-bound database connection.
' The first pass copies existing report schedules. The second pass adds a default HTML export row
' for each task and tab group that has no option set. A printer name found in the first pass is
' carried into every row of the second. Failures are written to the log, and the Finally block
' closes whatever is still open.
Partial Public Class DataHandler


    ''' <summary>
    ''' strTmp names the target table; strDest is put in front of tblSchedules inside the brackets
    ''' of the second query.
    ''' </summary>
    Private Sub MoveScheduledReportsToNewTable(ByRef strCurrentDB As String, ByRef strSchedulesTable As String, ByRef strTmp As String, ByVal strDest As String)
        Dim oCon As Object = Nothing
        Dim oRsReports As Object = Nothing
        Dim oRsInsert As Object = Nothing

        Dim strPrinter As String = ""

        Try
            ' If the connection cannot be opened, nothing is read or written and the method
            ' returns without logging.
            If NTFSManagerCommon.mGlob.OpenDBConnectionEx(oCon, strCurrentDB) Then

                If oCon.State Then

                    ' Only rows where both File Name and Report Title are set are copied; the
                    ' source column Src Name goes into Report Name.
                    NTFSManagerCommon.mGlob.OpenRecordsetEx(oCon, oRsReports, "Select * from " & strSchedulesTable & " where [File Name] is not null and [Report Title] is not null")
                    If oRsReports.State Then
                        ' The condition 1=2 matches no rows, so the recordset holds only the
                        ' target table's columns and is used just to add rows.
                        NTFSManagerCommon.mGlob.OpenRecordsetEx(oCon, oRsInsert, "Select * from " & strTmp & " where 1=2")
                        If oRsInsert.State Then
                            While (Not oRsReports.EOF)
                                oRsInsert.AddNew()

                                oRsInsert("TaskName") = oRsReports("TaskName").value
                                oRsInsert("Report Name") = oRsReports("Src Name").value
                                oRsInsert("Export") = oRsReports("Export").value
                                oRsInsert("Export Path") = oRsReports("Export Path").value
                                oRsInsert("Export Format") = oRsReports("Export Format").value
                                oRsInsert("Print") = oRsReports("Print").value
                                oRsInsert("Printer") = oRsReports("Printer").value
                                oRsInsert("File Name") = oRsReports("File Name").value
                                oRsInsert("Report Title") = oRsReports("Report Title").value
                                oRsInsert("Email") = oRsReports("Email").value
                                oRsInsert("Email Format") = oRsReports("Email Format").value
                                oRsInsert("To Address") = oRsReports("To Address").value
                                oRsInsert("From Address") = oRsReports("From Address").value
                                oRsInsert("Mail Subject") = oRsReports("Mail Subject").value
                                oRsInsert("Mail Body") = oRsReports("Mail Body").value
                                oRsInsert("SMTP Server") = oRsReports("SMTP Server").value
                                oRsInsert("Is Zip") = oRsReports("Is Zip").value
                                oRsInsert("Display Name") = oRsReports("Display Name").value
                                oRsInsert.Update()

                                ' strPrinter keeps the first non-null printer seen; it is only set
                                ' while still empty, so later rows never replace it.
                                If Data.DatabaseModule.ISEmpty(strPrinter) AndAlso Not IsDBNull(oRsReports("Printer").value) Then
                                    strPrinter = oRsReports("Printer").value
                                End If

                                oRsReports.MoveNext()
                            End While
                            oRsInsert.Close()
                        End If

                        oRsReports.Close()
                    End If

                    ' Grouping by STab and TaskName gives one row per distinct pair, so each pair
                    ' gets exactly one default entry.
                    NTFSManagerCommon.mGlob.OpenRecordsetEx(oCon, oRsReports, "Select [TaskName], [STab] from [" & strDest & "tblSchedules] where [Option] is null group by [STab], [TaskName] order by [TaskName]")
                    If oRsReports.State Then
                        ' The same recordset object from the first pass is opened again on the
                        ' empty query to add the second batch.
                        oRsInsert.Open("Select * from " & strTmp & " where 1=2", oCon, 0, 2)
                        If oRsInsert.State Then
                            While (Not oRsReports.EOF)
                                oRsInsert.AddNew()
                                oRsInsert("TaskName") = oRsReports("TaskName").Value
                                oRsInsert("Report Name") = oRsReports("STab").Value
                                oRsInsert("Export") = "Y"
                                oRsInsert("Export Path") = NTFSManagerCommon.mGlob.CurrentPath("Export", True)
                                oRsInsert("Export Format") = "HTML"
                                oRsInsert("Print") = "N"
                                ' If the first pass found no printer, these rows get the starting
                                ' empty string.
                                oRsInsert("Printer") = strPrinter
                                oRsInsert.Update()
                                oRsReports.MoveNext()
                            End While
                            oRsInsert.Close()
                        End If
                        oRsReports.Close()
                    End If

                    oCon.Close()
                End If
            End If

        Catch oException As Exception
            ' Any error stops the copy partway, and rows already added by Update stay in strTmp.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MoveScheduledReportsToNewTableSQL")
        Finally
            ' A nonzero State means the object is still open, so only open objects are closed
            ' here.
            If oRsReports IsNot Nothing AndAlso oRsReports.State Then oRsReports.Close()
            If oRsInsert IsNot Nothing AndAlso oRsInsert.State Then oRsInsert.Close()
            If oCon IsNot Nothing AndAlso oCon.State Then oCon.Close()
            oRsReports = Nothing
            oRsInsert = Nothing
            oCon = Nothing
        End Try
    End Sub

End Class
