' Clears old report rows before a report run writes new ones, builds a shared-folder filter for
' report queries, and looks up a domain controller's host name. ClearReportData reads
' ADConnectionManager.BackEndDatabase to choose how to delete. For an Access (Jet) file it calls
' DeleteTableRows with the database path. For SQL Server it opens one connection, passes it to
' every ZapSQLTableWithConnection call, and closes it at the end. In both cases the report ID
' picks a data table, its security table and the report's tblStatus rows, each matched against a
' folder-path prefix. BuildSharedFolderFilter turns the rows of tblSharedFoldersList into an OR-ed
' LIKE clause.
Imports System.IO
Imports Pelvera.NTFSManager.Collector
Imports NTFSManagerCommon
Imports Data

Partial Public Class Reports

#Region " F1 Methods "

    ''' <summary>
    ''' Finds the host name of a domain controller for the given domain by reading tblservers and
    ''' keeping the row whose Server Type is DC. The result comes back through the ByRef
    ''' strHostName. If the connection or the recordset does not open, strHostName keeps whatever
    ''' value the caller passed in.
    ''' </summary>
    Private Sub GetDomainHostName(ByVal strDomainName As String, ByRef strHostName As String)
        Dim m_ConReports As Object = Nothing
        Dim m_RecReports As Object = Nothing
        Try
            ' The connection is opened from the path that CurrentPath returns for the list file.
            ' The lookup only runs when OpenConnection reports success.
            If DatabaseModule.OpenConnection(m_ConReports, CurrentPath("NTFSManagerMain.lst", True)) = True Then
                ' Doubles each embedded apostrophe and wraps the value in quotes so the name can
                ' go straight into the SQL text. For example, a'b becomes 'a''b'.
                strDomainName = "'" & Replace(strDomainName, "'", "''") & "'"
                ' The recordset is forward-only and read-only, which is enough here because only
                ' one row is read.
                If DatabaseModule.OpenRecordSet(m_RecReports, "Select * from tblservers where [Domain Name]=" & strDomainName & "and [Server Type]='DC'", m_ConReports, DatabaseModule.CursorKind.adOpenForwardOnly, DatabaseModule.LockKind.adLockReadOnly, DatabaseModule.CursorLocationKind.adUseServer) = True Then
                    ' Only the first matching row is used. If several controllers are listed for
                    ' the domain, the rest are ignored.
                    strHostName = m_RecReports("Host Name").value
                End If
            End If
            ' Leaves before the handler so that a successful lookup writes nothing to the log.
            Exit Sub
        Catch ex As Exception
            ' Any failure, including reading a field when no row matched, is logged and swallowed.
            ' The caller cannot tell a failure apart from success except by checking strHostName.
            WriteToLog(Err.Number, Err.Description, "reports", "CollectDomainList")
        End Try
    End Sub

    ''to remove folder related information from the tables before the insertion
    Private Sub ClearReportData(ByRef StrReportID As String, ByRef astrFolders As Object, ByRef strDbName As String)

        ' Holds the Jet connection used only by the Access branch. It is declared out here so the
        ' Catch block can close it.
        Dim conn As Object = Nothing
        Dim xp As Short = Nothing
        Dim sfl As Short = Nothing
        Dim strRHS As String
        Dim strFG As String = String.Empty
        ' Holds the SQL Server connection shared by every ZapSQLTableWithConnection call in this
        ' run. The Catch block also uses it to close the connection.
        Dim mGlobADODBConnection As Object = Nothing
        sfl = 0
        Try
            ' The backend setting decides the branch. If it is neither MDB nor SQL, no branch runs
            ' and nothing is deleted.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                conn = CreateObject("ADODB.Connection")
                ' Opens the Access file named by strDbName through the Jet provider. The delete
                ' calls below receive only the path, not this connection.
                conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDbName)
                ' ADO's State is numeric, so any nonzero state (open) counts as True here.
                If conn.State Then
                    ' astrFolders must be an array. Each element is handled independently, from
                    ' index 0 through UBound.
                    For xp = 0 To UBound(astrFolders)
                        ' Blank or whitespace-only entries are skipped. Otherwise strRHS would be
                        ' just "%", and that pattern would match every row in each table.
                        If Trim(astrFolders(xp)) <> "" Then
                            ' The trailing % turns the folder into a prefix match. For example,
                            ' C:\Data becomes C:\Data%, which matches C:\Data\Sub but also
                            ' C:\Database.
                            strRHS = astrFolders(xp) & "%"
                            ' Each known report ID maps to three deletes: the detail table, its
                            ' security table (matched on SecFolderPath), and the tblStatus rows
                            ' for this folder and this report ID only. Folder reports filter on
                            ' [Folder Path], and file reports filter on [Folder/File Path].
                            If StrReportID = "Report222" Then
                                DeleteTableRows("[tblUserGroups-Folders]", strDbName, "[Folder Path] like " & DatabaseModule.Quotes(strRHS))
                                DeleteTableRows("[tblUserGroups-FolderSecurity]", strDbName, "[SecFolderPath] like " & DatabaseModule.Quotes(strRHS))
                                DeleteTableRows("tblStatus", strDbName, "[Folder Path] like " & DatabaseModule.Quotes(strRHS) & " And ReportName = " & DatabaseModule.Quotes(StrReportID))
                            ElseIf StrReportID = "Report211" Then
                                DeleteTableRows("[tblFolders-UserGroups]", strDbName, "[Folder Path] like " & DatabaseModule.Quotes(strRHS))
                                DeleteTableRows("[tblFolders-UserGroups-FolderSecurity]", strDbName, "[SecFolderPath] like " & DatabaseModule.Quotes(strRHS))
                                DeleteTableRows("tblStatus", strDbName, "[Folder Path] like " & DatabaseModule.Quotes(strRHS) & " And ReportName = " & DatabaseModule.Quotes(StrReportID))
                            ElseIf StrReportID = "Report223" Then
                                DeleteTableRows("[tblUserGroups-Files]", strDbName, "[Folder/File Path] like " & DatabaseModule.Quotes(strRHS))
                                DeleteTableRows("[tblUserGroups-FileSecurity]", strDbName, "[SecFolder/FilePath] like " & DatabaseModule.Quotes(strRHS))
                                DeleteTableRows("tblStatus", strDbName, "[Folder Path] like " & DatabaseModule.Quotes(strRHS) & " And ReportName = " & DatabaseModule.Quotes(StrReportID))
                            ElseIf StrReportID = "Report212" Then
                                DeleteTableRows("[tblFiles-UserGroups]", strDbName, "[Folder/File Path] like " & DatabaseModule.Quotes(strRHS))
                                DeleteTableRows("[tblFiles-UserGroups-FileSecurity]", strDbName, "[SecFolder/FilePath] like " & DatabaseModule.Quotes(strRHS))
                                DeleteTableRows("tblStatus", strDbName, "[Folder Path] like " & DatabaseModule.Quotes(strRHS) & " And ReportName = " & DatabaseModule.Quotes(StrReportID))
                            ElseIf StrReportID = "Report213" Then
                                DeleteTableRows("[tblFolders-Users-FolderPermissions]", strDbName, "[Folder Path] like " & DatabaseModule.Quotes(strRHS))
                                DeleteTableRows("[tblFolders-User-FolderPermissionsSecurity]", strDbName, "[SecFolderPath] like " & DatabaseModule.Quotes(strRHS))
                                DeleteTableRows("tblStatus", strDbName, "[Folder Path] like " & DatabaseModule.Quotes(strRHS) & " And ReportName = " & DatabaseModule.Quotes(StrReportID))
                            ElseIf StrReportID = "Report214" Then
                                DeleteTableRows("[tblFolders-Users-EffectivePermissions]", strDbName, "[Folder Path] like " & DatabaseModule.Quotes(strRHS))
                                DeleteTableRows("[tblFolders-User-EffectivePermissionsSecurity]", strDbName, "[SecFolderPath] like " & DatabaseModule.Quotes(strRHS))
                                DeleteTableRows("tblStatus", strDbName, "[Folder Path] like " & DatabaseModule.Quotes(strRHS) & " And ReportName = " & DatabaseModule.Quotes(StrReportID))
                            ElseIf StrReportID = "Report224" Then
                                DeleteTableRows("[tblFolders-Specific-EffectivePermissions]", strDbName, "[Folder Path] like " & DatabaseModule.Quotes(strRHS))
                                DeleteTableRows("[tblFolders-Specific-EffectivePermissionsSecurity]", strDbName, "[SecFolderPath] like " & DatabaseModule.Quotes(strRHS))
                                DeleteTableRows("tblStatus", strDbName, "[Folder Path] like " & DatabaseModule.Quotes(strRHS) & " And ReportName = " & DatabaseModule.Quotes(StrReportID))
                            ElseIf StrReportID = "Report215" Then
                                DeleteTableRows("[tblFiles-Users-EffectivePermissions]", strDbName, "[Folder/File Path] like " & DatabaseModule.Quotes(strRHS))
                                DeleteTableRows("[tblFiles-User-EffectivePermissionsSecurity]", strDbName, "[SecFolder/FilePath] like " & DatabaseModule.Quotes(strRHS))
                                DeleteTableRows("tblStatus", strDbName, "[Folder Path] like " & DatabaseModule.Quotes(strRHS) & " And ReportName = " & DatabaseModule.Quotes(StrReportID))
                            ElseIf StrReportID = "Report225" Then
                                DeleteTableRows("[tblFiles-Specific-EffectivePermissions]", strDbName, "[Folder/File Path] like " & DatabaseModule.Quotes(strRHS))
                                DeleteTableRows("[tblFiles-Specific-EffectivePermissionsSecurity]", strDbName, "[SecFolder/FilePath] like " & DatabaseModule.Quotes(strRHS))
                                DeleteTableRows("tblStatus", strDbName, "[Folder Path] like " & DatabaseModule.Quotes(strRHS) & " And ReportName = " & DatabaseModule.Quotes(StrReportID))
                            Else
                                ' Any other report ID deletes something only when IsSearchReport
                                ' is set. Otherwise the folder is left untouched.
                                If IsSearchReport = True Then
                                    If IsAuditReport = False Then
                                        ' Search tables are cleared by the class's ReportName on
                                        ' the TaskName column, not by folder. With three folders
                                        ' selected, the same delete therefore runs three times,
                                        ' and only the tblStatus delete differs per folder.
                                        DeleteTableRows("[tblFolders-PowerSearch-Property]", strDbName, "[TaskName]=" & DatabaseModule.Quotes(ReportName))
                                        DeleteTableRows("[tblFolders-PowerSearch-Security]", strDbName, "[TaskName]=" & DatabaseModule.Quotes(ReportName))
                                        DeleteTableRows("tblStatus", strDbName, "[Folder Path] like " & DatabaseModule.Quotes(strRHS) & " And ReportName = " & DatabaseModule.Quotes(StrReportID))
                                    Else
                                        ' Audit searches follow the same pattern against the
                                        ' AuditPowerSearch tables, chosen by IsAuditReport.
                                        DeleteTableRows("[tblFolders-AuditPowerSearch-Property]", strDbName, "[TaskName]=" & DatabaseModule.Quotes(ReportName))
                                        DeleteTableRows("[tblFolders-AuditPowerSearch-Security]", strDbName, "[TaskName]=" & DatabaseModule.Quotes(ReportName))
                                        DeleteTableRows("tblStatus", strDbName, "[Folder Path] like " & DatabaseModule.Quotes(strRHS) & " And ReportName = " & DatabaseModule.Quotes(StrReportID))
                                    End If

                                End If

                            End If

                        End If
                    Next
                End If

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' The SQL branch runs only if the connection opens. The close call after the loop
                ' still runs either way.
                If OpenDBConnectionEx(mGlobADODBConnection, strDbName) = True Then
                    For xp = 0 To UBound(astrFolders)
                        If Trim(astrFolders(xp)) <> "" Then
                            ' Builds the same prefix pattern as in the Access branch, so both
                            ' backends remove the same set of rows.
                            strRHS = astrFolders(xp) & "%"
                            If StrReportID = "Report222" Then
                                ' SQL table names are built by putting
                                ' _dataHandler.Gstr_TableTimeStamp in front of the base name
                                ' inside brackets. For example, a prefix of T1 gives
                                ' [T1tblUserGroups-Folders]. The second argument is a fixed string
                                ' followed by this machine's name.
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblUserGroups-Folders]", "NTFSSecurityManager-" & My.Computer.Name, "[Folder Path] like " & DatabaseModule.Quotes(strRHS))
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblUserGroups-FolderSecurity]", "NTFSSecurityManager-" & My.Computer.Name, "[SecFolderPath] like " & DatabaseModule.Quotes(strRHS))
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblStatus]", "NTFSSecurityManager-" & My.Computer.Name, "[Folder Path] like " & DatabaseModule.Quotes(strRHS) & " And ReportName = " & DatabaseModule.Quotes(StrReportID))
                            ElseIf StrReportID = "Report211" Then
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblFolders-UserGroups]", "NTFSSecurityManager-" & My.Computer.Name, "[Folder Path] like " & DatabaseModule.Quotes(strRHS))
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblFolders-UserGroups-FolderSecurity]", "NTFSSecurityManager-" & My.Computer.Name, "[SecFolderPath] like " & DatabaseModule.Quotes(strRHS))
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblStatus]", "NTFSSecurityManager-" & My.Computer.Name, "[Folder Path] like " & DatabaseModule.Quotes(strRHS) & " And ReportName = " & DatabaseModule.Quotes(StrReportID))
                            ElseIf StrReportID = "Report223" Then
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblUserGroups-Files]", "NTFSSecurityManager-" & My.Computer.Name, "[Folder/File Path] like " & DatabaseModule.Quotes(strRHS))
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblUserGroups-FileSecurity]", "NTFSSecurityManager-" & My.Computer.Name, "[SecFolder/FilePath] like " & DatabaseModule.Quotes(strRHS))
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblStatus]", "NTFSSecurityManager-" & My.Computer.Name, "[Folder Path] like " & DatabaseModule.Quotes(strRHS) & " And ReportName = " & DatabaseModule.Quotes(StrReportID))
                            ElseIf StrReportID = "Report212" Then
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblFiles-UserGroups]", "NTFSSecurityManager-" & My.Computer.Name, "[Folder/File Path] like " & DatabaseModule.Quotes(strRHS))
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblFiles-UserGroups-FileSecurity]", "NTFSSecurityManager-" & My.Computer.Name, "[SecFolder/FilePath] like " & DatabaseModule.Quotes(strRHS))
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblStatus]", "NTFSSecurityManager-" & My.Computer.Name, "[Folder Path] like " & DatabaseModule.Quotes(strRHS) & " And ReportName = " & DatabaseModule.Quotes(StrReportID))
                            ElseIf StrReportID = "Report213" Then
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblFolders-Users-FolderPermissions]", "NTFSSecurityManager-" & My.Computer.Name, "[Folder Path] like " & DatabaseModule.Quotes(strRHS))
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblFolders-User-FolderPermissionsSecurity]", "NTFSSecurityManager-" & My.Computer.Name, "[SecFolderPath] like " & DatabaseModule.Quotes(strRHS))
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblStatus]", "NTFSSecurityManager-" & My.Computer.Name, "[Folder Path] like " & DatabaseModule.Quotes(strRHS) & " And ReportName = " & DatabaseModule.Quotes(StrReportID))
                            ElseIf StrReportID = "Report214" Then
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblFolders-Users-EffectivePermissions]", "NTFSSecurityManager-" & My.Computer.Name, "[Folder Path] like " & DatabaseModule.Quotes(strRHS))
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblFolders-User-EffectivePermissionsSecurity]", "NTFSSecurityManager-" & My.Computer.Name, "[SecFolderPath] like " & DatabaseModule.Quotes(strRHS))
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblStatus]", "NTFSSecurityManager-" & My.Computer.Name, "[Folder Path] like " & DatabaseModule.Quotes(strRHS) & " And ReportName = " & DatabaseModule.Quotes(StrReportID))
                            ElseIf StrReportID = "Report224" Then
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblFolders-Specific-EffectivePermissions]", "NTFSSecurityManager-" & My.Computer.Name, "[Folder Path] like " & DatabaseModule.Quotes(strRHS))
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblFolders-Specific-EffectivePermissionsSecurity]", "NTFSSecurityManager-" & My.Computer.Name, "[SecFolderPath] like " & DatabaseModule.Quotes(strRHS))
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblStatus]", "NTFSSecurityManager-" & My.Computer.Name, "[Folder Path] like " & DatabaseModule.Quotes(strRHS) & " And ReportName = " & DatabaseModule.Quotes(StrReportID))
                            ElseIf StrReportID = "Report215" Then
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblFiles-Users-EffectivePermissions]", "NTFSSecurityManager-" & My.Computer.Name, "[Folder/File Path] like " & DatabaseModule.Quotes(strRHS))
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblFiles-User-EffectivePermissionsSecurity]", "NTFSSecurityManager-" & My.Computer.Name, "[SecFolder/FilePath] like " & DatabaseModule.Quotes(strRHS))
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblStatus]", "NTFSSecurityManager-" & My.Computer.Name, "[Folder Path] like " & DatabaseModule.Quotes(strRHS) & " And ReportName = " & DatabaseModule.Quotes(StrReportID))
                            ElseIf StrReportID = "Report225" Then
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblFiles-Specific-EffectivePermissions]", "NTFSSecurityManager-" & My.Computer.Name, "[Folder/File Path] like " & DatabaseModule.Quotes(strRHS))
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblFiles-Specific-EffectivePermissionsSecurity]", "NTFSSecurityManager-" & My.Computer.Name, "[SecFolder/FilePath] like " & DatabaseModule.Quotes(strRHS))
                                ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblStatus]", "NTFSSecurityManager-" & My.Computer.Name, "[Folder Path] like " & DatabaseModule.Quotes(strRHS) & " And ReportName = " & DatabaseModule.Quotes(StrReportID))
                            Else
                                ' Mirrors the Access branch: unknown report IDs act only for
                                ' search reports, keyed on TaskName = ReportName.
                                If IsSearchReport = True Then
                                    If IsAuditReport = False Then
                                        ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblFolders-PowerSearch-Property]", "NTFSSecurityManager-" & My.Computer.Name, "[TaskName]=" & DatabaseModule.Quotes(ReportName))
                                        ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblFolders-PowerSearch-Security]", "NTFSSecurityManager-" & My.Computer.Name, "[TaskName]=" & DatabaseModule.Quotes(ReportName))
                                        ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblStatus]", "NTFSSecurityManager-" & My.Computer.Name, "[Folder Path] like " & DatabaseModule.Quotes(strRHS) & " And ReportName = " & DatabaseModule.Quotes(StrReportID))
                                    Else
                                        ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblFolders-AuditPowerSearch-Property]", "NTFSSecurityManager-" & My.Computer.Name, "[TaskName]=" & DatabaseModule.Quotes(ReportName))
                                        ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblFolders-AuditPowerSearch-Security]", "NTFSSecurityManager-" & My.Computer.Name, "[TaskName]=" & DatabaseModule.Quotes(ReportName))
                                        ZapSQLTableWithConnection(mGlobADODBConnection, "[" + _dataHandler.Gstr_TableTimeStamp + "tblStatus]", "NTFSSecurityManager-" & My.Computer.Name, "[Folder Path] like " & DatabaseModule.Quotes(strRHS) & " And ReportName = " & DatabaseModule.Quotes(StrReportID))
                                    End If

                                End If
                            End If

                        End If
                    Next
                End If
                ' Closes the shared SQL connection after all folders have been processed.
                CloseDBConnectionEx(mGlobADODBConnection)
            End If
        Catch ex As Exception
            ' On any error the open connection is closed and the exception goes no further.
            ' Nothing is logged here, and the caller returns normally even if some rows were
            ' already deleted.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                If conn IsNot Nothing Then
                    ' Close is attempted only when the Jet connection reports a nonzero state,
                    ' since closing a connection that never opened would raise again inside the
                    ' handler.
                    If conn.State Then
                        conn.Close()
                    End If
                End If
                ' Drops the reference to the ADO object after it is closed.
                conn = Nothing
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' Releases the SQL connection in the same way as the normal path does.
                CloseDBConnectionEx(mGlobADODBConnection)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns a parenthesised OR filter over the report's saved shared folders, meant to be
    ''' combined with other conditions, or Nothing when the report has none or after an error;
    ''' strFieldName lets callers filter a column other than [Folder Path].
    ''' </summary>
    Private Function BuildSharedFolderFilter(ByRef strReportID As String, Optional ByVal strFieldName As String = "[Folder Path]") As String

        'Execute the following query in the DB to get the Folder Paths

        On Error GoTo errHandler

        ' The recordset and connection are late-bound ADO objects, created below with
        ' CreateObject.
        Dim RS As Object = Nothing
        Dim Con As Object = Nothing

        Dim strValue As String
        Dim strSharedFolders As String

        strValue = ""
        strSharedFolders = ""

        ' Both objects are created before any query runs, so the cleanup checks find them set
        ' unless CreateObject itself failed.
        RS = CreateObject("ADODB.Recordset")
        Con = CreateObject("ADODB.Connection")

        ' Starts as Nothing, so a report with no saved shared folders returns Nothing rather than
        ' an empty string.
        strSharedFolders = Nothing

        ' Always reads the Jet "Reports" database named by _dataHandler, whatever backend the
        ' report data itself uses.
        Con.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _dataHandler.DbName("Reports"))
        RS.Open("Select [Folder Path] from tblSharedFoldersList where [ReportID] = " & DatabaseModule.Quotes(strReportID), Con, DatabaseModule.CursorKind.adOpenForwardOnly, DatabaseModule.LockKind.adLockReadOnly)

        ' Each row adds one LIKE term, with " or " placed before every term except the first. For
        ' example, two rows give (F like Quotes(%p1%)) or (F like Quotes(%p2%)), where F is
        ' strFieldName.
        While Not RS.EOF

            ' The folder path is wrapped in % on both sides, so it matches anywhere inside the
            ' column, not only at the start.
            strValue = strValue & IIf(strValue = "", "", " or ") & "(" & strFieldName & " like " & DatabaseModule.Quotes("%" & RS("folder path").Value & "%") & ")"
            RS.MoveNext()

        End While

        ' The outer parentheses are added only when at least one term exists. They keep the OR
        ' group together when callers join it with AND.
        If (strValue <> "") Then

            strSharedFolders = "(" & strValue & ")"

        End If

' Reached both after a normal run and through Resume from the error handler, so the objects are
' released on both paths.
CleanUp:
        ' The return value is set before the cleanup steps, which do not change strSharedFolders.
        BuildSharedFolderFilter = strSharedFolders
        If RS IsNot Nothing Then
            ' The recordset is closed through DatabaseModule before its connection is closed
            ' below.
            DatabaseModule.CloseRecordset(RS, True)
        End If
        If Con IsNot Nothing Then
            DatabaseModule.CloseConnection(Con)
        End If
        Exit Function

errHandler:

        ' The error is logged under the function name passed as the last argument.
        WriteToLog(Err.Number, Err.Description, "Reports", "GetSelectedSharedFolders")
        ' Any error returns Nothing, so callers must check for Nothing before concatenating the
        ' filter.
        strSharedFolders = Nothing
        Resume CleanUp

    End Function

#End Region

End Class
