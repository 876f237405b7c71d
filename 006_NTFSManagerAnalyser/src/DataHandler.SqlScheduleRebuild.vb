Imports NTFSManagerCommon
Imports Data
Partial Public Class DataHandler

    'Rebuild the schedules of the domain after a new scan
    Private Sub RebuildSchedules(ByRef strPath As String, ByVal DomainName As String)
        Dim bln As Boolean
        Dim objRecordsetView As Object
        Dim obj As Reports
        Dim objConnectionHost As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim objConnection As Object = Nothing
        Dim objConnectionDomain As Object = Nothing
        Dim objRecordsetViews As Object = Nothing
        Dim strName As String
        Dim strViewName As String
        Dim strTab As String
        Dim strViewDisplayName As String

        'Table names are enclosed in brackets, so a closing bracket in the domain name is doubled
        If DomainName IsNot Nothing Then
            DomainName = DomainName.Replace("]", "]]")
        End If

        Try
            'Open the Analyser database
            If OpenDBConnectionEx(objConnection, strPath) = False Then
                Return
            End If

            'Open the domain list database
            If OpenDBConnectionEx(objConnectionDomain, SingleSQLDbName("DomainList")) = False Then
                objConnection.Close()
                Return
            End If

            'Clear the server and domain tables
            Call DatabaseModule.ZapSQLTable("[" & DomainName & "tblServers]", SingleSQLDbName("ServerList"), "")
            Call DatabaseModule.ZapSQLTable("[" & DomainName & "tblDomains]", SingleSQLDbName("ServerList"), "")

            If objConnection.State Then

                'Remove the single schedules
                objConnection.Execute("Delete from [" & DomainName & "tblSchedules] where [Option] = " & DatabaseModule.Quotes("Single"))

                ' CursorLocation 3 is adUseClient. The loop below inserts into and deletes from
                ' the same schedules table while it walks these recordsets, so the rows fetched
                ' are read from the client-side copy.
                objRecordsetView = CreateObject("ADODB.Recordset")
                objRecordsetView.CursorLocation = 3
                OpenRecordsetExWithLocation(objConnection, objRecordsetViews, "Select * from [" & DomainName & "tblSchedules] where [Option] = " & DatabaseModule.Quotes("All"), CursorLocationEnum.adUseClient)

                If objRecordsetViews.State Then

                    ' The domain list is refreshed only when at least one schedule is meant for
                    ' all domains and the domains table is empty. Otherwise the expansion below
                    ' would add no rows.
                    If Not objRecordsetViews.EOF Then
                        'Check if data exists in the Domains table
                        If Not DatabaseModule.HasData("Select * from [" & DomainName & "tblDomains]", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, DbName("DomainList"), SingleSQLDbName("DomainList"))) Then
                            Call RefreshDomainList(True)
                        End If
                    End If

                    While Not objRecordsetViews.EOF

                        strName = Nothing
                        strTab = Nothing

                        strViewName = objRecordsetViews("Src Name").Value
                        strViewDisplayName = objRecordsetViews("TaskName").Value

                        OpenRecordsetEx(objConnectionDomain, objRecordsetView, "Select * from [" & DomainName & "tblDomains]")

                        If objRecordsetView.State Then
                            While Not objRecordsetView.EOF
                                ' Each all-domain schedule becomes one Selected row per domain,
                                ' with the domain name in RLevel. For example, task T on source V
                                ' with domains A and B gives (T,V,A) and (T,V,B). The second loop
                                ' then picks these rows up.
                                objConnection.Execute("Insert into [" & DomainName & "tblSchedules] ([TaskName],[Src Name],[RLevel],[Option]) Values (" & DatabaseModule.Quotes(strViewDisplayName) & "," & DatabaseModule.Quotes(strViewName) & "," & DatabaseModule.Quotes(objRecordsetView("Domain Name").Value) & "," & DatabaseModule.Quotes("Selected") & ")")
                                objRecordsetView.MoveNext()
                            End While
                            objRecordsetView.Close()
                        End If

                        ' The original all-domain row is removed even when no domain rows were
                        ' found, so such a schedule ends up with no replacement.
                        objConnection.Execute("Delete from [" & DomainName & "tblSchedules] where [TaskName] = " & DatabaseModule.Quotes(strViewDisplayName) & " And [Src Name] = " & DatabaseModule.Quotes(strViewName) & " And [Option] = " & DatabaseModule.Quotes("All"))

                        objRecordsetViews.MoveNext()
                    End While

                    objRecordsetViews.Close()
                End If
                objConnectionDomain.Close()

                'Open the schedules that are not meant for all domains
                OpenRecordsetExWithLocation(objConnection, objRecordsetViews, "Select * from [" & DomainName & "tblSchedules] where [Option] <> " & DatabaseModule.Quotes("All"), CursorLocationEnum.adUseClient)

                If objRecordsetViews.State Then

                    While Not objRecordsetViews.EOF

                        'Reset the value of the variables
                        strName = Nothing
                        strTab = Nothing
                        'Read the source name
                        strViewName = objRecordsetViews("Src Name").Value
                        'Read the task name
                        strViewDisplayName = objRecordsetViews("TaskName").Value
                        'Read the schema tab
                        strTab = ReplaceNull(If(IsDBNull(objRecordsetViews("STab").Value), "", CStr(objRecordsetViews("STab").Value)), "")

                        If DatabaseModule.ISEmpty(strTab) Then
                            'If there is no schema tab given, the level holds the domain name
                            strName = objRecordsetViews("RLevel").Value
                        End If

                        'If the schema tab is given, swap the source name and the tab
                        If DatabaseModule.ISEmpty(strTab) = False Then
                            'Update the table with the old View Name and the Tab Name
                            objConnection.Execute("Update [" & DomainName & "tblSchedules] Set [Src Name] = " & DatabaseModule.Quotes(strTab) & ", [STab] = " & DatabaseModule.Quotes(strViewName) & " Where [TaskName] = " & DatabaseModule.Quotes(strViewDisplayName) & " And [Src Name] = " & DatabaseModule.Quotes(strViewName) & "And [STab] = " & DatabaseModule.Quotes(strTab), , mGlob.adExecuteNoRecords)
                        Else
                            'Check if the report given is only for the domain, then don't prefix the domain name of the host
                            bln = False
                            obj = New Reports
                            bln = obj.IsOnlyDomainReport(strViewName)

                            If bln Then
                                ' A domain-only report keeps a single row. The domain name becomes
                                ' the source and the report name moves into STab.
                                objConnection.Execute("Update [" & DomainName & "tblSchedules] Set [Src Name] = " & DatabaseModule.Quotes(strName) & ", [STab] = " & DatabaseModule.Quotes(strViewName) & " Where [TaskName] = " & DatabaseModule.Quotes(strViewDisplayName) & " And [Src Name] = " & DatabaseModule.Quotes(strViewName) & " And [RLevel] = " & DatabaseModule.Quotes(strName), , mGlob.adExecuteNoRecords)
                            Else
                                'If there is no schema tab given then get the servers of the domain
                                'Check if the domain name exists in the database or not
                                'If the domain name does not exist in the database then load its servers
                                If Not DatabaseModule.HasData("Select * from [" & DomainName & "tblServers] where [Domain name]=" & DatabaseModule.Quotes(strName), IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, DbName("ServerList"), SQLDbName("ServerList"))) Then
                                    Call LoadServersForDomain(strName)
                                End If

                                'Open the server list database
                                If OpenDBConnectionEx(objConnectionHost, SingleSQLDbName("ServerList")) = False Then
                                    objRecordsetViews.Close()
                                    objConnection.Close()
                                    Return
                                End If

                                If objConnectionHost.State Then
                                    OpenRecordsetEx(objConnectionHost, objRecordset, "Select * from [" & DomainName & "tblServers] where [Domain Name]= " & DatabaseModule.Quotes(strName))

                                    If objRecordset.State Then

                                        'Add a schedule for each server of the domain
                                        While Not objRecordset.EOF
                                            ' Each server gets its own row. The source name is
                                            ' "D", then the domain, a backslash and the host, so
                                            ' domain CORP and host FS01 give "DCORP\FS01". The
                                            ' report name moves into STab.
                                            objConnection.Execute("Insert into [" & DomainName & "tblSchedules] ([TaskName],[Src Name],[RLevel],[STab],[Option]) Values (" & DatabaseModule.Quotes(strViewDisplayName) & "," & DatabaseModule.Quotes("D" & objRecordset("Domain Name").Value & "\" & objRecordset("Host Name").Value) & "," & DatabaseModule.Quotes("Reports") & "," & DatabaseModule.Quotes(strViewName) & "," & DatabaseModule.Quotes("Selected") & ")")
                                            objRecordset.MoveNext()
                                        End While

                                        objRecordset.Close()

                                    End If

                                    ' The domain-level row is removed once its server rows are
                                    ' written, even if the domain had no servers.
                                    objConnection.Execute("Delete from [" & DomainName & "tblSchedules] where [TaskName] = " & DatabaseModule.Quotes(strViewDisplayName) & " And [Src Name] = " & DatabaseModule.Quotes(strViewName) & " And [RLevel] = " & DatabaseModule.Quotes(strName))

                                    objConnectionHost.Close()

                                End If

                            End If

                        End If

                        objRecordsetViews.MoveNext()

                    End While

                    objRecordsetViews.Close()

                End If

                'Update all the schedule records to Selected
                objConnection.Execute("Update [" & DomainName & "tblSchedules] set [Option] = " & DatabaseModule.Quotes("Selected") & " where [Option] is not null", , mGlob.adExecuteNoRecords)

                'Update all the schedule records to Reports
                objConnection.Execute("Update [" & DomainName & "tblSchedules] Set [Rlevel] = " & DatabaseModule.Quotes("Reports") & " Where [Option] is not null", , mGlob.adExecuteNoRecords)

                'Prefix the source name of the remaining records with D
                objConnection.Execute("Update [" & DomainName & "tblSchedules] Set [Src Name] = 'D' & [Src Name] Where [Option] is null and [RLevel] <> 'Domains'", , mGlob.adExecuteNoRecords)
                objConnection.Close()

            End If

        Catch ex As System.Exception
            ' Any error ends the rebuild without reporting it. The statements already run are not
            ' in a transaction, so their changes stay in the table.
            If objRecordset IsNot Nothing AndAlso objRecordset.State <> 0 Then objRecordset.Close()
            If objRecordsetViews IsNot Nothing AndAlso objRecordsetViews.State <> 0 Then objRecordsetViews.Close()
            If objConnectionHost IsNot Nothing AndAlso objConnectionHost.State <> 0 Then objConnectionHost.Close()
            If objConnectionDomain IsNot Nothing AndAlso objConnectionDomain.State <> 0 Then objConnectionDomain.Close()
            If objConnection IsNot Nothing AndAlso objConnection.State <> 0 Then objConnection.Close()
            objRecordsetViews = Nothing
            objRecordset = Nothing
            objConnection = Nothing
            objConnectionHost = Nothing
        End Try

    End Sub

End Class
