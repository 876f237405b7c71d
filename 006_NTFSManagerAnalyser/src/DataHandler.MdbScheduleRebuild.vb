' Rewrites the schedule table of an Access database so that each schedule row names a concrete
' target. RebuildSchedules expands "All" rows into one row per domain, then expands each domain
' row into one row per server, or rewrites it in place when the report is domain-only. It opens
' separate Jet connections to the schedule file, the domain list and the server list. It calls
' LoadServersForDomain to fill the server list for a domain that has no server rows yet. Any error
' shows a message box and ends in the shared cleanup block.
Imports VB = Microsoft.VisualBasic
Imports NTFSManagerCommon
Imports Data

Partial Public Class DataHandler


    ''' <summary>
    ''' FilePath is the Access file holding tblSchedules. Rows marked "Single" are dropped, and the
    ''' rebuilt rows end up with Option "Selected" and RLevel "Reports".
    ''' </summary>
    Private Sub RebuildSchedules(ByRef FilePath As String)
        On Error GoTo ErrHandler

        Dim Dbconnect As Object
        Dim DbDomconnect As Object
        Dim SchedulesRS As Object
        Dim DomainsRS As Object
        Dim DbServconnect As Object
        Dim RsComputers As Object

        Dbconnect = VB.CreateObject("ADODB.Connection")
        Dbconnect.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & FilePath)

        DbDomconnect = VB.CreateObject("ADODB.Connection")
        DbDomconnect.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & DbName("DomainList"))

        ' The ServerList tables are emptied first, so during the second pass the first lookup of
        ' each domain finds no servers and reloads them through LoadServersForDomain.
        DeleteTableRows("tblServers", DbName("ServerList"), "")
        DeleteTableRows("tblDomains", DbName("ServerList"), "")

        ' ADO State is 0 when closed, so any nonzero state counts as open here and at the other
        ' State checks.
        If Dbconnect.State Then
            Call Dbconnect.execute("Delete from [tblSchedules] where [Option] = " & DatabaseModule.Quotes("Single"))

            SchedulesRS = VB.CreateObject("ADODB.Recordset")
            ' A client-side cursor gives a static snapshot, so the rows inserted into and deleted
            ' from tblSchedules inside the loops below do not change the rows being iterated.
            SchedulesRS.CursorLocation = 3 ' ADO.adUseClient

            DomainsRS = VB.CreateObject("ADODB.Recordset")
            DomainsRS.CursorLocation = 3 ' ADO.adUseClient

            SchedulesRS.Open("Select * from tblSchedules where [Option] = " & DatabaseModule.Quotes("All"), Dbconnect, 0, 1)
            Dim SrcPath As String
            Dim SrcName As String
            Dim STab As String
            Dim TaskName As String
            If SchedulesRS.State Then
                If Not SchedulesRS.EOF Then
                    ' The domain list is refreshed only when at least one "All" row exists and
                    ' tblDomains is empty, because the expansion below needs domain rows.
                    If Not DatabaseModule.HasData("Select * from tblDomains", DbName("DomainList")) Then
                        Me.RefreshDomainList(True)
                    End If
                End If
                While Not SchedulesRS.EOF
                    SrcPath = Nothing
                    STab = Nothing
                    SrcName = SchedulesRS("Src Name").Value
                    TaskName = SchedulesRS("TaskName").Value
                    ' For example, row (T, R, Option "All") with domains A and B becomes (T, R, A,
                    ' Selected) and (T, R, B, Selected), and the original is then deleted. The
                    ' domain recordset is reopened for every schedule row.
                    DomainsRS.Open("Select * from tblDomains", DbDomconnect, 0, 1)
                    If DomainsRS.State Then
                        While Not DomainsRS.EOF
                            Call Dbconnect.execute("Insert into tblSchedules ([TaskName],[Src Name],[RLevel],[Option]) Values (" & _
                                        DatabaseModule.Quotes(TaskName) & "," & DatabaseModule.Quotes(SrcName) & "," & DatabaseModule.Quotes(DomainsRS("Domain Name").Value) & _
                                        "," & DatabaseModule.Quotes("Selected") & ")")
                            DomainsRS.MoveNext()
                        End While
                        DomainsRS.Close()
                    End If
                    Call Dbconnect.execute("Delete from tblSchedules where [TaskName] = " & DatabaseModule.Quotes(TaskName) & " And [Src Name] = " & DatabaseModule.Quotes(SrcName) & _
                    " And [Option] = " & DatabaseModule.Quotes("All"))
                    Call SchedulesRS.MoveNext()
                End While

                Call SchedulesRS.Close()
                DbDomconnect.Close()
            End If
            ' This pass also sees the "Selected" rows just inserted. Rows whose Option is null
            ' fail the <> test in SQL and are left for the final updates.
            Call SchedulesRS.Open("Select * from tblSchedules where [Option] <> " & DatabaseModule.Quotes("All"), Dbconnect, 0, 1)
            If SchedulesRS.State Then
                While Not SchedulesRS.EOF
                    SrcPath = Nothing
                    STab = Nothing
                    SrcName = SchedulesRS("Src Name").Value
                    TaskName = SchedulesRS("TaskName").Value
                    ' A null STab is read as empty. An empty STab means RLevel holds a domain
                    ' name, which becomes SrcPath.
                    STab = ReplaceNull(SchedulesRS("STab").Value, "")
                    If DatabaseModule.ISEmpty(STab) Then
                        SrcPath = SchedulesRS("RLevel").Value
                    End If
                    If Not DatabaseModule.ISEmpty(STab) Then
                        ' With STab set, the row's Src Name and STab values are exchanged in
                        ' place.
                        Call Dbconnect.execute("Update tblSchedules Set [Src Name] = " & DatabaseModule.Quotes(STab) & _
                        ", [STab] = " & DatabaseModule.Quotes(SrcName) & " Where [TaskName] = " & DatabaseModule.Quotes(TaskName) & " And [Src Name] = " & DatabaseModule.Quotes(SrcName) & _
                        "And [STab] = " & DatabaseModule.Quotes(STab), , mGlob.adExecuteNoRecords)
                    Else
                        Dim IsOnlyDomainReportFlag As Boolean = False
                        Dim ReportsDomainFrm As New Reports
                        ' For a domain-only report, (T, R, RLevel A) becomes Src Name A with STab
                        ' R, with no per-server expansion.
                        IsOnlyDomainReportFlag = ReportsDomainFrm.IsOnlyDomainReport(SrcName)
                        If IsOnlyDomainReportFlag = True Then
                            Call Dbconnect.execute("Update tblSchedules Set [Src Name] = " & DatabaseModule.Quotes(SrcPath) & _
                        ", [STab] = " & DatabaseModule.Quotes(SrcName) & " Where [TaskName] = " & DatabaseModule.Quotes(TaskName) & " And [Src Name] = " & DatabaseModule.Quotes(SrcName) & _
                        " And [RLevel] = " & DatabaseModule.Quotes(SrcPath), , mGlob.adExecuteNoRecords)

                        Else
                            ' Servers are loaded from the domain only when the server list has no
                            ' rows for it, so a domain repeated across rows is loaded once after
                            ' the initial clear.
                            If Not DatabaseModule.HasData("Select * from tblServers where [Domain name]" & "=" & DatabaseModule.Quotes(SrcPath), DbName("ServerList")) Then
                                Call LoadServersForDomain(SrcPath)
                            End If

                            ' A new server-list connection is opened for each domain row that
                            ' needs expansion, and it is closed at the end of that row.
                            DbServconnect = VB.CreateObject("ADODB.Connection")
                            DbServconnect.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & DbName("ServerList"))
                            If DbServconnect.State Then
                                RsComputers = VB.CreateObject("ADODB.Recordset")
                                RsComputers.Open("Select * from tblServers where [Domain Name]= " & DatabaseModule.Quotes(SrcPath), DbServconnect, 0, 1)
                                If RsComputers.State Then
                                    While Not RsComputers.EOF
                                        ' For example, hosts h1 and h2 in domain A give Src Name
                                        ' "DA\h1" and "DA\h2", each with RLevel "Reports", STab R
                                        ' and Option "Selected".
                                        Call Dbconnect.execute("Insert into tblSchedules ([TaskName],[Src Name],[RLevel],[STab],[Option]) Values (" & _
                                                    DatabaseModule.Quotes(TaskName) & "," & DatabaseModule.Quotes("D" & RsComputers("Domain Name").Value & "\" & RsComputers("Host Name").Value) & "," & DatabaseModule.Quotes("Reports") & _
                                                    "," & DatabaseModule.Quotes(SrcName) & "," & DatabaseModule.Quotes("Selected") & ")")
                                        RsComputers.MoveNext()
                                    End While
                                    RsComputers.Close()
                                End If
                                ' The domain-level row is removed only when the server list
                                ' connection opened, even if the domain has no servers.
                                Call Dbconnect.execute("Delete from tblSchedules where [TaskName] = " & DatabaseModule.Quotes(TaskName) & " And [Src Name] = " & DatabaseModule.Quotes(SrcName) & _
                                " And [RLevel] = " & DatabaseModule.Quotes(SrcPath))
                                DbServconnect.Close()
                            End If
                        End If
                    End If
                    SchedulesRS.MoveNext()
                End While
                SchedulesRS.Close()
            End If
            ' These updates normalise every row that has an Option. The 'D' prefix is added only
            ' to rows whose Option is null, so server rows, which already got "D" at insert, are
            ' not prefixed twice.
            Call Dbconnect.execute("Update tblSchedules set [Option] = " & DatabaseModule.Quotes("Selected") & " where [Option] is not null", , mGlob.adExecuteNoRecords)
            Call Dbconnect.execute("Update tblSchedules Set [Rlevel] = " & DatabaseModule.Quotes("Reports") & " Where [Option] is not null", , mGlob.adExecuteNoRecords)
            Call Dbconnect.execute("Update tblSchedules Set [Src Name] = 'D' & [Src Name] Where [Option] is null and [RLevel] <> 'Domains'", , mGlob.adExecuteNoRecords)
            Call Dbconnect.Close()
        End If
ExitHandler:
        ' This block runs on both the normal and the error paths. Resume Next lets each close go
        ' ahead even if an object is already closed or was never created.
        On Error Resume Next
        If Not RsComputers Is Nothing Then If RsComputers.State Then RsComputers.Close()
        If Not DomainsRS Is Nothing Then If DomainsRS.State Then DomainsRS.Close()
        If Not SchedulesRS Is Nothing Then If SchedulesRS.State Then SchedulesRS.Close()
        If Not DbServconnect Is Nothing Then If DbServconnect.State Then DbServconnect.Close()
        If Not DbDomconnect Is Nothing Then If DbDomconnect.State Then DbDomconnect.Close()
        If Not Dbconnect Is Nothing Then If Dbconnect.State Then Dbconnect.Close()
        DomainsRS = Nothing
        DbDomconnect = Nothing
        SchedulesRS = Nothing
        RsComputers = Nothing
        Dbconnect = Nothing
        DbServconnect = Nothing

        Exit Sub
ErrHandler:
        ' The error text is shown to the user, and control then goes to the cleanup instead of
        ' being passed to the caller.
        MsgBox(Err.Description)
        Resume ExitHandler
    End Sub

    ''' <summary>
    ''' The domain's computers are loaded into the server list through the
    ''' NTFSManagerSupport.ARKInfo COM object, which writes to the MDB file or to SQL depending on
    ''' the configured back end.
    ''' </summary>
    Private Sub LoadServersForDomain(ByRef DomainName As String)
        Dim ARKInfo As Object
        Dim rsServer As Object = Nothing
        Dim rsSQLConnct As Object = Nothing
        Dim blnIsScanNeeded As Boolean = False
        Dim blnIsConnected As Boolean = False

        ARKInfo = VB.CreateObject("NTFSManagerSupport.ARKInfo")

        ARKInfo.ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log", True)

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ARKInfo.IsMDB = True
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ARKInfo.IsMDB = False
            ' The condition 1=2 is always false, so the query returns no rows and serves only to
            ' get an open SQL connection for ARKInfo. If that fails, nothing is loaded.
            If Not GetSQLRecordSet(rsServer, rsSQLConnct, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [MainDBtblServers] where 1=2") Then Exit Sub
            ARKInfo.rsSQLConnct = rsSQLConnct
        End If

        ' The server list path is passed even for the SQL back end.
        ARKInfo.GetComputersInDomain(DomainName, DbName("ServerList"))

        ' The SQL objects are released only for the SQL back end, since only that branch opens
        ' them.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            CloseRecordsetEx(rsSQLConnct)
            CloseDBConnectionEx(rsServer)
        End If
        ARKInfo = Nothing
    End Sub

End Class
