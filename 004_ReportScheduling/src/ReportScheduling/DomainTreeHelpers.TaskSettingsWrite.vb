' Copies one report-scheduling task's settings from a source database to a target database. Each
' target table is cleared first, then every row read from the source is re-inserted. Schedule rows
' are always copied. Domain scan options and domain host lists are copied only for a named
' domain-scan task. Host-input settings are copied when any of the domain-scan, host-input or
' profile flags is set. In "Temp" mode the source reads are filtered to the task and each target
' table is emptied completely; in any other mode whole source tables are read and only the task's
' target rows are removed.
Namespace ReportScheduling
    Partial Module DomainTreeHelpers

        ''' <summary>
        ''' Because of On Error Resume Next, a failing open, delete or insert is skipped and the
        ''' copy carries on with the next statement, so a run can finish with only part of the rows
        ''' written and the caller is not told.
        ''' </summary>
        Private Sub WriteTaskSettings(ByRef sMode As String, ByRef sSourceDB As String, ByRef sTargetDB As String, ByRef bDomainScan As Boolean, ByVal sReserved1 As String, ByVal sReserved2 As String, Optional ByRef sTaskName As String = "", Optional ByRef bHostInput As Boolean = False, Optional ByRef bProfile As Boolean = False)
            On Error Resume Next
            Dim oTargetConn, oRS As Object
            Dim oSourceConn As Object = Nothing
            oTargetConn = Nothing
            oRS = Nothing

            ' The target is opened only after the source opens, and each close below pairs with
            ' its own successful open, so the target closes before the source.
            If OpenDBConnectionEx(oSourceConn, sSourceDB) Then
                If OpenDBConnectionEx(oTargetConn, sTargetDB) Then
                    Dim sTargetScanTable, sTargetHostInputTable, sTargetHostsTable, sTargetTable, sHostInputSQL, sHostsSQL, sSQL, sScanTable, sHostInputTable, sHostsTable, sTable As String

                    ' Temp mode reads only the task's schedule rows and empties the whole target
                    ' table. For example, copying task "A" leaves the target holding only A's
                    ' rows.
                    If sMode = "Temp" Then
                        sTable = "[InfotblSchedules]"
                        sTargetTable = sTable
                        sSQL = "Select * from " & sTable & " Where [TaskName] = " & Quotes(sTaskName)
                        oTargetConn.Execute("Delete from " & sTargetTable, , mGlob.adExecuteNoRecords)
                    Else
                        ' In other modes every source schedule row is read, while only the target
                        ' rows of sTaskName are deleted. With source rows for tasks A and B and
                        ' sTaskName "C", both rows are written back tagged C.
                        sTable = "[InfotblSchedules]"
                        sTargetTable = sTable
                        sSQL = "Select * from " & sTable
                        oTargetConn.Execute("Delete from " & sTargetTable & " Where [TaskName] =" & Quotes(sTaskName), , mGlob.adExecuteNoRecords)
                    End If

                    If OpenRecordsetEx(oSourceConn, oRS, sSQL) Then
                        Do While Not oRS.EOF
                            ' The two arms build the same statements. Within each arm,
                            ' ISEmpty(sTaskName) decides whether the TaskName column is included
                            ' or left to the table's default.
                            If bDomainScan Then
                                If Not ISEmpty(sTaskName) Then
                                    ' Host Input Option goes in unquoted through Nvl with 0 as the
                                    ' fallback, so a null source value is stored as 0, while the
                                    ' other values are quoted as text.
                                    oTargetConn.Execute("Insert into " & sTargetTable & _
                                        "([TaskName],[Src Name],[RLevel],[STab],[Host Input Option]) " & _
                                        "values(" & Quotes(sTaskName) & "," & _
                                        Quotes(oRS("Src Name").value) & "," & _
                                        Quotes(oRS("RLevel").value) & "," & _
                                        Quotes(oRS("STab").value) & "," & _
                                        Nvl(oRS("Host Input Option").value, 0) & ")")
                                Else
                                    oTargetConn.Execute("Insert into " & sTargetTable & _
                                        "([Src Name],[RLevel],[STab],[Host Input Option]) " & _
                                        "values(" & _
                                        Quotes(oRS("Src Name").value) & "," & _
                                        Quotes(oRS("RLevel").value) & "," & _
                                        Quotes(oRS("STab").value) & "," & _
                                        Nvl(oRS("Host Input Option").value, 0) & ")")
                                End If
                            Else
                                If Not ISEmpty(sTaskName) Then
                                    oTargetConn.Execute("Insert into " & sTargetTable & _
                                        "([TaskName],[Src Name],[RLevel],[STab], [Host Input Option]) " & _
                                        "values(" & Quotes(sTaskName) & "," & _
                                        Quotes(oRS("Src Name").value) & "," & _
                                        Quotes(oRS("RLevel").value) & "," & _
                                        Quotes(oRS("STab").value) & "," & _
                                        Nvl(oRS("Host Input Option").value, 0) & ")")
                                Else
                                    oTargetConn.Execute("Insert into " & sTargetTable & _
                                        "([Src Name],[RLevel],[STab], [Host Input Option]) " & _
                                        "values(" & _
                                        Quotes(oRS("Src Name").value) & "," & _
                                        Quotes(oRS("RLevel").value) & "," & _
                                        Quotes(oRS("STab").value) & "," & _
                                        Nvl(oRS("Host Input Option").value, 0) & ")")
                                End If
                            End If
                            ' Advancing inside the loop is what lets EOF end it; without MoveNext
                            ' the same row would be inserted forever.
                            oRS.MoveNext()
                        Loop
                        ' The recordset is closed here because oRS is reopened by each later
                        ' OpenRecordsetEx call.
                        oRS.Close()
                    End If

                    ' These tables are copied only for a domain-scan task with a name, since every
                    ' inserted row is stamped with sTaskName.
                    If bDomainScan And Not ISEmpty(sTaskName) Then
                        If sMode = "Temp" Then
                            sScanTable = "[InfotblDomainScanOption]"
                            sTargetScanTable = sScanTable
                            sHostsTable = "[InfotblDomainSummaryHostsList]"
                            sTargetHostsTable = "[InfotbltmpDomainSummaryHostsList]"
                            sTargetHostsTable = sHostsTable
                            sSQL = "Select * from " & sScanTable & " Where [TaskName] = " & Quotes(sTaskName)
                            sHostsSQL = "Select * from " & sHostsTable & " Where [TaskName] = " & Quotes(sTaskName)
                            ' Temp mode empties both domain tables completely before the task's
                            ' rows are copied back.
                            oTargetConn.Execute("Delete from " & sTargetScanTable, , mGlob.adExecuteNoRecords)
                            oTargetConn.Execute("Delete from " & sTargetHostsTable, , mGlob.adExecuteNoRecords)
                        Else
                            sScanTable = "[InfotblDomainScanOption]"
                            sTargetScanTable = sScanTable
                            sHostsTable = "[InfotblDomainSummaryHostsList]"
                            sTargetHostsTable = sHostsTable
                            sSQL = "Select * from " & sScanTable
                            sHostsSQL = "Select * from " & sHostsTable
                            ' Other modes remove only this task's scan and host rows, keeping
                            ' other tasks' entries in the shared tables.
                            oTargetConn.Execute("Delete from " & sTargetScanTable & " Where [TaskName] =" & Quotes(sTaskName), , mGlob.adExecuteNoRecords)
                            oTargetConn.Execute("Delete from " & sTargetHostsTable & " Where [TaskName] =" & Quotes(sTaskName), , mGlob.adExecuteNoRecords)
                        End If

                        If OpenRecordsetEx(oSourceConn, oRS, sSQL) Then
                            Do While Not oRS.EOF
                                ' Each scan-option row is re-tagged with sTaskName, whatever
                                ' TaskName it carried in the source.
                                oTargetConn.Execute("Insert into " & sTargetScanTable & _
                                    "([TaskName],[Report Name],[Domain Name],[Scan Option]) values(" & _
                                    Quotes(sTaskName) & "," & _
                                    Quotes(oRS("Report Name").value) & "," & _
                                    Quotes(oRS("Domain Name").value) & "," & _
                                    Quotes(oRS("Scan Option").value) & ")")
                                oRS.MoveNext()
                            Loop
                            oRS.Close()
                        End If

                        ' The host list is read with the same oRS, which works only because the
                        ' scan-option recordset was closed first.
                        If OpenRecordsetEx(oSourceConn, oRS, sHostsSQL) Then
                            Do While Not oRS.EOF
                                oTargetConn.Execute("Insert into " & sTargetHostsTable & _
                                    "([TaskName],[Domain Name],[Host Name]) values(" & _
                                    Quotes(sTaskName) & "," & _
                                    Quotes(oRS("Domain Name").value) & "," & _
                                    Quotes(oRS("Host Name").value) & ")")
                                oRS.MoveNext()
                            Loop
                            oRS.Close()
                        End If
                    End If

                    ' Unlike the domain block, this runs even when sTaskName is empty, and each
                    ' inserted row still takes its TaskName from it.
                    If bDomainScan Or bHostInput Or bProfile Then
                        If sMode = "Temp" Then
                            sHostInputTable = "[InfotblReportHostInputSettings]"
                            sTargetHostInputTable = "[InfotblReportHostInputSettings]"
                            ' Temp mode filters the source to the task and clears the whole target
                            ' table, mirroring the schedule and domain copies.
                            sHostInputSQL = "SELECT * FROM " & sHostInputTable & " WHERE [TaskName] = " & Quotes(sTaskName)
                            oTargetConn.Execute("DELETE FROM " & sTargetHostInputTable, , mGlob.adExecuteNoRecords)
                        Else
                            sHostInputTable = "[InfotblReportHostInputSettings]"
                            sTargetHostInputTable = "[InfotblReportHostInputSettings]"
                            sHostInputSQL = "SELECT * FROM " & sHostInputTable
                            ' Other modes read every source row and delete only the task's target
                            ' rows before re-inserting.
                            oTargetConn.Execute("DELETE FROM " & sTargetHostInputTable & " WHERE [TaskName] =" & Quotes(sTaskName), , mGlob.adExecuteNoRecords)
                        End If

                        If OpenRecordsetEx(oSourceConn, oRS, sHostInputSQL) Then
                            Do While Not oRS.EOF
                                ' All five values are quoted here, including Host Input Option,
                                ' which the schedule copy inserts as a bare number.
                                oTargetConn.Execute("INSERT INTO " & sTargetHostInputTable & _
                                    "([TaskName], [Report Name], [Host Input Option], [Profile Name], [Profile Type]) VALUES(" & _
                                    Quotes(sTaskName) & "," & _
                                    Quotes(oRS("Report Name").value) & "," & _
                                    Quotes(oRS("Host Input Option").value) & "," & _
                                    Quotes(oRS("Profile Name").value) & "," & _
                                    Quotes(oRS("Profile Type").value) & ")")
                                oRS.MoveNext()
                            Loop
                            oRS.Close()
                        End If
                    End If

                    ' The target is closed only inside the branch where it was opened.
                    CloseDBConnectionEx(oTargetConn)
                End If
                CloseDBConnectionEx(oSourceConn)
            End If

            ' The references are released on every path, including when either connection failed
            ' to open.
            oRS = Nothing
            oSourceConn = Nothing
            oTargetConn = Nothing
        End Sub

    End Module
End Namespace
