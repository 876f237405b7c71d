' Gathers share data, and share security data for Report17, for lists of local and domain
' computers, and skips any computer whose status row for a report already exists. A late-bound
' resources object receives the window handle, the error log path and the database file. On the
' SQL backend it also receives empty recordsets bound to the share tables. Each report name then
' gets its own pass: filter the computers, call GetAllShares, pump messages, and write a status
' row for every computer handled. SQL recordsets and the connection are closed at the end.
Imports NTFSManagerCommon
Imports Data

Partial Public Class Reports


    ''' <summary>
    ''' userName and password serve the computers list, while domainUser and domainPassword serve
    ''' domainComputers. Either list may be Nothing, and that group is then skipped.
    ''' </summary>
    Private Sub GatherReportShares(ByRef reportType As String, ByRef windowHandle As Integer, ByVal statusMessage As String, Optional ByRef domainComputers As Object = Nothing, Optional ByRef computers As Object = Nothing, Optional ByRef domainUser As Object = Nothing, Optional ByRef domainPassword As Object = Nothing, Optional ByRef userName As Object = Nothing, Optional ByRef password As Object = Nothing)

        Dim includeSecurity As Boolean
        Dim hasSecurityReport As Boolean

        Dim i As Short
        Dim j, domainCount, computerCount, reportIndex As Short

        Dim resources As Object
        Dim currentReport As String

        Dim connection, shareRecordset, shareSecurityRecordset As Object
        Dim reportNames() As String = Nothing

        Dim pendingDomainComputers As Object()
        Dim pendingComputers() As Object = Nothing

        pendingDomainComputers = Nothing
        connection = Nothing
        shareRecordset = Nothing
        shareSecurityRecordset = Nothing

        With Me._dataHandler
            ' Clears the grid's columns before gathering starts.
            .GGrid.ColumnCount = 0

            computerCount = 0
            domainCount = 0

            ' Report17 needs two passes, share properties under Report16 and then share security
            ' under Report17. Any other report type runs only the Report16 pass.
            If reportType = "Report17" Then
                ReDim reportNames(1)
                reportNames(0) = "Report16"
                reportNames(1) = "Report17"
                hasSecurityReport = True
            Else
                ReDim reportNames(0)
                reportNames(0) = "Report16"
                hasSecurityReport = False
            End If

            ' CreateObject binds the resources component by ProgID at run time, so its members are
            ' resolved late.
            resources = CreateObject("NTFSSecurityManagerRPT.Resources")
            resources.WndHandle = windowHandle
            resources.ErrorLogFileName = Me._dataHandler.GStr_Path + "NTFSSecurityManagerErrorLog.Log"


            resources.DBFileName = .DbName(".")
            ' For SQL the component writes through recordsets passed to it. For MDB it gets only
            ' IsMDB and the DBFileName set above.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                resources.IsMDB = False

                ' The Where 1=2 filter returns no rows but gives a recordset with the table's
                ' columns for the component to add to. If it can't be opened, the method returns
                ' at once.
                If Not (GetSQLRecordSet(connection, shareRecordset, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [" & Me._dataHandler.Gstr_TableTimeStamp & "tblShare] Where 1=2")) Then Exit Sub
                resources.rsShareProp = shareRecordset

                If reportType = "Report17" Then
                    ' If the security recordset fails, the share recordset and the connection are
                    ' closed before returning.
                    If Not (GetSQLRecordSet(connection, shareSecurityRecordset, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [" & Me._dataHandler.Gstr_TableTimeStamp & "tblShareSecurity] Where 1=2")) Then
                        CloseRecordsetEx(shareRecordset)
                        CloseRecordsetEx(shareSecurityRecordset)
                        CloseDBConnectionEx(connection)
                        Exit Sub
                    End If
                    resources.rsShareSecurity = shareSecurityRecordset
                End If

            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                resources.IsMDB = True
            End If

            ' VB's And does not short-circuit, so both tests run. IsArray(Nothing) is False in any
            ' case.
            If Not IsNothing(computers) And IsArray(computers) Then

                For reportIndex = 0 To UBound(reportNames)

                    ' And binds tighter than Or, so this reads reportIndex = 0 Or (reportIndex = 1
                    ' And hasSecurityReport).
                    If reportIndex = 0 Or reportIndex = 1 And hasSecurityReport Then

                        computerCount = 0
                        For i = 0 To UBound(computers)
                            If Trim(computers(i)) <> "" Then
                                Dim databaseName, query As String
                                query = String.Empty
                                databaseName = String.Empty

                                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                    query = "Select ReportStatus from tblStatus Where Src=" & DatabaseModule.Quotes(computers(i)) & "And ReportName =" & DatabaseModule.Quotes(reportNames(reportIndex))
                                    databaseName = .DbName(".")

                                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                                    query = "Select ReportStatus from [" & Me._dataHandler.Gstr_TableTimeStamp & "tblStatus] Where [Src]=" & DatabaseModule.Quotes(computers(i)) & "And [ReportName] =" & DatabaseModule.Quotes(reportNames(reportIndex))
                                    databaseName = "NTFSSecurityManager-" & My.Computer.Name

                                End If
                                ' A computer is queued only when no status row exists yet for this
                                ' report name.
                                If Not DatabaseModule.HasData(query, databaseName) Then
                                    computerCount = computerCount + 1
                                    ' The array is sized computerCount, one slot beyond the last
                                    ' filled index. With two pending computers it holds indices 0
                                    ' to 2 and slot 2 stays Nothing. That empty slot is skipped
                                    ' later by the Trim test.
                                    ReDim Preserve pendingComputers(computerCount)
                                    pendingComputers(computerCount - 1) = computers(i)
                                End If
                            End If
                        Next

                        If computerCount > 0 Then
                            ' Security is gathered only on the Report17 pass. Existing share
                            ' security rows for the queued computers are deleted first.
                            includeSecurity = (reportIndex = 1 And hasSecurityReport)
                            If includeSecurity Then
                                DeleteShareSecurityData(pendingComputers, "")
                            End If
                            ' The final False marks these as non-domain computers; the domain call
                            ' passes True.
                            resources.GetAllShares(pendingComputers, userName, password, includeSecurity, False)
                            ' Lets the window process pending messages after a potentially long
                            ' gathering call.
                            System.Windows.Forms.Application.DoEvents()

                            currentReport = reportNames(reportIndex)
                            For j = 0 To UBound(pendingComputers)
                                If Trim(pendingComputers(j)) <> "" Then
                                    ' Records the status in the MDB file or the single SQL
                                    ' database. IIf evaluates both name expressions either way.
                                    Call SetStatus(pendingComputers(j), reportNames(reportIndex), IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")), Nothing, statusMessage)
                                End If
                            Next
                        End If

                    End If
                    ' Resetting the list makes the next pass build a fresh array. ReDim Preserve
                    ' on Nothing starts a new one.
                    pendingComputers = Nothing
                Next reportIndex
            End If

            ' Mirrors the local-computer block but uses the domain credentials.
            If Not IsNothing(domainComputers) And IsArray(domainComputers) Then

                For reportIndex = 0 To UBound(reportNames)

                    If reportIndex = 0 Or reportIndex = 1 And hasSecurityReport Then

                        domainCount = 0
                        For i = 0 To UBound(domainComputers)
                            If Trim(domainComputers(i)) <> "" Then
                                Dim databaseName, query As String

                                query = String.Empty
                                databaseName = String.Empty

                                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                    query = "Select ReportStatus from tblStatus Where Src=" & DatabaseModule.Quotes(domainComputers(i)) & "And ReportName =" & DatabaseModule.Quotes(reportNames(reportIndex))
                                    databaseName = .DbName(".")

                                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                                    query = "Select ReportStatus from [" & Me._dataHandler.Gstr_TableTimeStamp & "tblStatus] Where Src=" & DatabaseModule.Quotes(domainComputers(i)) & "And ReportName =" & DatabaseModule.Quotes(reportNames(reportIndex))
                                    databaseName = "NTFSSecurityManager-" & My.Computer.Name

                                End If

                                If Not DatabaseModule.HasData(query, databaseName) Then
                                    domainCount = domainCount + 1
                                    ' The same one-extra-slot sizing as the local list applies,
                                    ' and the Trim check below skips the trailing Nothing.
                                    ReDim Preserve pendingDomainComputers(domainCount)
                                    pendingDomainComputers(domainCount - 1) = domainComputers(i)
                                End If
                            End If
                        Next

                        If domainCount > 0 Then
                            includeSecurity = (reportIndex = 1 And hasSecurityReport)
                            If includeSecurity Then
                                Call DeleteDomainShareSecurityData(pendingDomainComputers, "")
                            End If
                            ' True tells the component these are domain computers.
                            resources.GetAllShares(pendingDomainComputers, domainUser, domainPassword, includeSecurity, True)
                            System.Windows.Forms.Application.DoEvents()

                            currentReport = reportNames(reportIndex)
                            For j = 0 To UBound(pendingDomainComputers)
                                If Trim(pendingDomainComputers(j)) <> "" Then
                                    Call SetStatus(pendingDomainComputers(j), reportNames(reportIndex), IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")), Nothing, statusMessage)
                                End If
                            Next
                        End If
                    End If
                    ' Cleared so the second report pass filters the domain list again from
                    ' scratch.
                    pendingDomainComputers = Nothing
                Next reportIndex
            End If
        End With

        Erase reportNames

        resources = Nothing

        ' Recordsets and a connection were opened only for the SQL backend, so only that case
        ' closes them.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            CloseRecordsetEx(shareRecordset)
            CloseRecordsetEx(shareSecurityRecordset)
            CloseDBConnectionEx(connection)
        End If

    End Sub

End Class
