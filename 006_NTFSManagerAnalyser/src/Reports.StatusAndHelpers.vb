' Builds SQL fragments and column lists for the report screens, records finished reports in a
' status table, and deletes collected data for chosen servers or domains. Most helpers work from
' the current report tab, which is _dataHandler.GStr_Tab with its "Reports-" prefix removed, and
' they read their settings from tblReportConfig. On the SQL backend, table names get the
' _dataHandler.Gstr_TableTimeStamp prefix, while the MDB path opens a Jet connection straight to
' the database file. The delete routines act only on the SQL backend. They clear the data rows and
' the tblStatus rows whose Src and ReportName match what SetStatus writes.
Imports system.Text

Imports NTFSManagerCommon.ADConnectionManager
Imports Data.DatabaseModule
Partial Public Class Reports



    Dim _connectionManager As New NTFSManagerCommon.ConnectionManager
    Dim _currentWindowHandle As String = String.Empty
    Dim _pendingServers As New Generic.List(Of String)
    Dim _basicPermissions As New Generic.List(Of String)
    Dim _advancedPermissions As New Generic.List(Of String)

    Dim _collectedTables As New Generic.List(Of String)
    Dim _lastQuery As String = String.Empty


    Dim _isCollecting As Boolean = False

    Dim _includeFiles As Boolean = False
    Dim _exactPermissions As Boolean = False

    Dim _inheritanceMode As Integer = 0




    ''' <summary>
    ''' Adds one row to tblstatus that marks strReportName as done ('D') for the source varSource
    ''' with the given report date. On MDB, varDatabase is the Jet file path; on SQL, it is passed
    ''' to OpenDBConnectionEx.
    ''' </summary>
    Private Sub SetStatus(ByRef varSource As Object, ByRef strReportName As String, ByRef varDatabase As Object, Optional ByRef varOptions As Object = Nothing, Optional ByVal strReportDate As String = Nothing)
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        Dim strSql As String
        Dim strName As String = String.Empty
        strSql = String.Empty
        Try
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                objConn = CreateObject("ADODB.Connection")
                objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & varDatabase)

                strName = strReportName
                ' Each value has its single quotes doubled so that it stays inside its SQL
                ' literal, and varSource & "" turns a Nothing source into an empty string before
                ' Replace runs.
                objConn.Execute("insert into tblstatus ([Src], [ReportName], [ReportStatus],[ReportDate]) values('" & Replace(varSource & "", "'", "''") & "','" & Replace(strName, "'", "''") & "','" & "D" & "','" & Replace(strReportDate, "'", "''") & "')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
                objConn.Close()
                objConn = Nothing
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                If NTFSManagerCommon.mGlob.OpenDBConnectionEx(objConn, varDatabase) Then


                    strName = strReportName
                    ' The same insert as the MDB branch, but the status table name carries the
                    ' timestamp prefix and is bracketed.
                    objConn.Execute("insert into " & "[" & _dataHandler.Gstr_TableTimeStamp & "tblstatus] ([Src], [ReportName], [ReportStatus],[ReportDate]) values('" & Replace(varSource & "", "'", "''") & "','" & Replace(strName, "'", "''") & "','" & "D" & "','" & Replace(strReportDate, "'", "''") & "')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
                    NTFSManagerCommon.mGlob.CloseDBConnectionEx(objConn)
                End If

            End If

        Catch ex As Exception
            ' Failures are logged with the legacy Err number and description, not rethrown, so
            ' callers carry on even if no status row was written.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "SetStatus")

        Finally

            ' This cleanup runs on the success path and after a logged failure alike, so a
            ' connection that opened before an exception is still released.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                objConn = Nothing


            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                NTFSManagerCommon.mGlob.CloseDBConnectionEx(objConn)


            End If
        End Try
    End Sub


    ''' <summary>
    ''' Appends ", [column]" to strColumns for each criterion of the current tab that has a match in
    ''' tblReportConfig. For example, with strColumns "ServerName" and criteria {"Read","Write"}
    ''' where only "Read" is configured, the result is "ServerName, [Read]".
    ''' </summary>
    Private Function BuildBracketedColumnList(ByRef strColumns As String, Optional ByRef varCaptions As Object = Nothing) As String
        Dim intIndex As Int16
        Dim arrCriteria() As String = Nothing
        Dim strField, strResult As String
        Dim strTab As String = ""
        strResult = ""
        strField = ""
        strResult = strColumns

        With _dataHandler
            ' Report1 and Report2 take their criteria from GetCriteria1 and match them against the
            ' Name column, while Report5 and Report6 use GetCriteria2 against the Detail column.
            strTab = Replace(.GStr_Tab, "Reports-", "")
            Select Case strTab
                Case "Report1", "Report2"
                    arrCriteria = CType(Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(GetCriteria1), String())

                    strField = "Name"
                Case "Report5", "Report6"
                    arrCriteria = CType(Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(GetCriteria2), String())
                    strField = "Detail"
                Case Else

            End Select

            ' varCaptions, when given, is indexed in parallel with the criteria array, so caption
            ' i replaces criterion i in the output and must have at least as many entries.
            For intIndex = 0 To UBound(arrCriteria)

                ' A criterion is added only if the config table holds a row with exactly that
                ' value. The value is quote-escaped here but not escaped inside the brackets it is
                ' later placed in.
                If HasData("Select " & strField & " from tblReportConfig where " & strField & " = '" & Replace(arrCriteria(intIndex), "'", "''") & "'", .DbName(".")) = True Then
                    If IsNothing(varCaptions) Then
                        strResult = strResult & ", " & "[" & arrCriteria(intIndex) & "]"
                    Else
                        strResult = strResult & ", " & "[" & varCaptions(intIndex) & "]"
                    End If

                End If
            Next
        End With
        arrCriteria = Nothing
        BuildBracketedColumnList = strResult
    End Function


    ''' <summary>
    ''' Works like BuildBracketedColumnList but joins with tabs and no brackets. For example,
    ''' "Server" plus the configured criterion "Read" gives "Server" &amp; vbTab &amp; "Read", which
    ''' suits a tab-delimited header line.
    ''' </summary>
    Private Function BuildTabColumnList(ByRef strColumns As String, Optional ByRef varCaptions As Object = Nothing) As String
        Dim intIndex As Int16
        Dim arrCriteria() As String = Nothing
        Dim strField As String = String.Empty
        Dim strResult As String = String.Empty

        strResult = strColumns

        With _dataHandler
            Select Case Replace(.GStr_Tab, "Reports-", "")
                Case "Report1", "Report2"
                    arrCriteria = CType(Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(GetCriteria1), String())

                    strField = "Name"

                Case "Report5", "Report6"

                    arrCriteria = CType(Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(GetCriteria2), String())
                    strField = "Detail"

                Case Else

            End Select


            For intIndex = 0 To UBound(arrCriteria)

                If HasData("Select " & strField & " from tblReportConfig where " & strField & " = '" & Replace(arrCriteria(intIndex), "'", "''") & "'", .DbName(".")) = True Then
                    If IsNothing(varCaptions) Then
                        strResult = strResult & vbTab & arrCriteria(intIndex)
                    Else
                        strResult = strResult & vbTab & varCaptions(intIndex)
                    End If

                End If

            Next

            arrCriteria = Nothing
        End With

        BuildTabColumnList = strResult

    End Function

    ''' <summary>
    ''' Returns a parenthesised OR of AccountName patterns built from every non-null detail in
    ''' tblReportConfig, or Nothing when there are none.
    ''' </summary>
    Private Function BuildAccountFilter() As String
        Dim strFilter As String
        Dim objConn As Object
        Dim objRs As Object = CreateObject("ADODB.Recordset")
        objConn = CreateObject("ADODB.Connection")
        ' This always uses a Jet connection to the Reports database, whatever backend is selected.
        objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _dataHandler.DbName("Reports"))

        ' The recordset is forward-only and read-only because the rows are read once, in order.
        objRs.Open("Select detail from tblReportConfig where detail is not null", objConn, CursorKind.adOpenForwardOnly, LockKind.adLockReadOnly)

        Dim strCondition As String = " ("

        While Not objRs.EOF()
            ' Each detail becomes "AccountName like" a "%\" pattern, so "Admins" matches any
            ' "DOMAIN\Admins". The terms are joined with " or ", and with no rows the result is
            ' Nothing, as an empty " ()" is no valid condition.
            strCondition = strCondition & CType(IIf(strCondition = " (", "", " or "), String) & "(AccountName like " + Quotes("%\" & objRs("detail").Value) & ")"
            objRs.MoveNext()
        End While
        ' With two details, A and B, the result has the form " ((AccountName like Quotes('%\A'))
        ' or (AccountName like Quotes('%\B')))".
        strCondition = IIf(strCondition = " (", vbNullString, strCondition & ")")

        strFilter = strCondition

        objRs.Close()
        objConn.Close()
        objConn = Nothing
        objRs = Nothing
        Return strFilter

    End Function


    ''' <summary>
    ''' Only the exact ID "Report114" needs criteria before collecting; every other ID returns
    ''' False.
    ''' </summary>
    Public Function IsCriteriaRequiredToCollect(ByVal strReportID As String) As Boolean
        Return strReportID = "Report114"
    End Function

    ''' <summary>
    ''' True only when the current tab, with its prefix removed, is Report318, Report114, Report16
    ''' or Report17.
    ''' </summary>
    Public Function MergeColumn2() As Boolean
        With _dataHandler
            Select Case Replace(.GStr_Tab, "Reports-", "")
                Case "Report318", "Report114", "Report16", "Report17"
                    Return True
                Case Else
                    Return False
            End Select
        End With
    End Function


    Private Sub ResetReportStep()
        _reportStep = 0

    End Sub

    ''' <summary>
    ''' The constructor starts the report step counter at zero.
    ''' </summary>
    Public Sub New()

        ResetReportStep()

    End Sub
    ''' <summary>
    ''' Writes into From a FROM ... WHERE clause for the current tab. Tabs other than Report2, 3, 5,
    ''' 6 and 7 leave the caller's From unchanged. Each clause limits servers to the detail1 values
    ''' in tblReportConfig.
    ''' </summary>
    Public Sub GetADFromQuery(ByRef From As String)
        If String.Equals(Replace(_dataHandler.GStr_Tab, "Reports-", ""), "Report2") Then
            From = ""
            From = " From tblOSDetails,tblDomainMaster Where tblOSDetails.DomainName = tblDomainMaster.DomainName " & _
            " And tblOSDetails.ServerName = tblDomainMaster.ServerName " & _
            " And tblOSDetails.ServerName in " & _
            " (Select detail1 from tblReportConfig Where detail1 is not null)"

        ElseIf String.Equals(Replace(_dataHandler.GStr_Tab, "Reports-", ""), "Report3") Then
            From = ""
            ' OSType must be one of the configured Name values, but rows whose OSType starts with
            ' "Error" are kept anyway, so failed scans still appear in the report.
            From = " From tblDomainMaster Where ServerName in (Select detail1 from tblReportConfig where detail1 is not null) " & _
            "And ( OSType in (select name from tblReportConfig where name is not null) or OSType like 'Error%')"

        ElseIf String.Equals(Replace(_dataHandler.GStr_Tab, "Reports-", ""), "Report5") Then
            From = ""
            From = " From tblAppServers,tblDomainMaster Where tblAppServers.DomainName = tblDomainMaster.DomainName " & _
            " And tblAppServers.ServerName = tblDomainMaster.ServerName " & _
            " And ( OSType in (Select Name from tblReportConfig Where Name is not null) or OSType like 'Error%') And " & _
            "tblAppServers.ServerName in  (Select detail1 from tblReportConfig Where detail1 is not null)"
        ElseIf String.Equals(Replace(_dataHandler.GStr_Tab, "Reports-", ""), "Report6") Then
            From = ""
            From = " From tblService,tblDomainMaster" & _
            " Where tblService.DomainName = tblDomainMaster.DomainName " & _
            " And tblService.ServerName = tblDomainMaster.ServerName And ( OSType in (Select Name " & _
            "from tblReportConfig Where Name is not null) or OSType like 'Error%') And " & _
            "tblService.ServerName in (Select detail1 from tblReportConfig Where detail1 is not null)"

        ElseIf String.Equals(Replace(_dataHandler.GStr_Tab, "Reports-", ""), "Report7") Then
            From = ""
            ' Report7 also filters AuditStatus by the configured detail values, again letting rows
            ' marked "Error..." in either AuditStatus or OSType through.
            From = " From tblAudit,tblDomainMaster Where " & _
            "tblAudit.DomainName = tblDomainMaster.DomainName And tblAudit.ServerName = tblDomainMaster.ServerName And " & _
            "tblAudit.ServerName in (Select detail1 from tblReportConfig Where detail1 is not null) And " & _
            "(Auditstatus in (Select detail from tblreportconfig where detail is not null) Or " & _
            "AuditStatus like 'Error%' or ostype like 'Error%') And (OSType in (Select name from " & _
            "tblreportconfig where name is not null) or ostype like 'Error%')"

        End If
    End Sub

    ''' <summary>
    ''' Clears server-level collected data for strReportID from every table in Tables, plus that
    ''' server's status rows, on the SQL backend only; on MDB, nothing happens.
    ''' </summary>
    Public Sub DeleteShareCollection(ByVal varServers() As Object, ByVal strReportID As String)

        Try
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                ' And evaluates both sides, but IsArray(Nothing) is False, so a missing array
                ' simply skips the work.
                If Not IsNothing(varServers) And IsArray(varServers) Then

                    Dim lngLoop As Long, lngTable As Long

                    Dim strSql As String

                    For lngLoop = 0 To UBound(varServers)
                        ' Blank or whitespace-only entries are skipped, so gaps in the server
                        ' array are tolerated.
                        If Trim(varServers(lngLoop)) <> "" Then
                            For lngTable = 0 To UBound(Tables)
                                ' Server-level rows are those stored with a DomainName of a single
                                ' space. The server name is matched with its backslashes removed,
                                ' so "\\SRV1" matches ServerName "SRV1".
                                strSql = "DomainName = ' '" & " And " & _
                                            "ServerName = " & Quotes(Replace(varServers(lngLoop), "\", "")) & _
                                            BuildReportIdCondition(strReportID)

                                ZapSQLTable(Tables(lngTable), "NTFSSecurityManager-" & My.Computer.Name, strSql)

                                ' The status match uses the server value as given, backslashes
                                ' included, and a ReportName that starts with strReportID. This
                                ' delete sits inside the table loop, so it runs once per table.
                                ZapSQLTable("[" & _dataHandler.Gstr_TableTimeStamp & "tblStatus]", "NTFSSecurityManager-" & My.Computer.Name, "Src=" & Quotes(varServers(lngLoop)) & " And ReportName" & _
                                        " Like " & Quotes(strReportID & "%"))

                            Next


                        End If
                    Next

                End If

            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "DeleteShareCollection")
        End Try


    End Sub

    ''' <summary>
    ''' The domain counterpart of DeleteShareCollection: each entry is treated as a domain name and
    ''' matched against DomainName in every table in Tables.
    ''' </summary>
    Public Sub DeleteDomainShareCollection(ByVal varServers() As Object, ByVal strReportID As String)
        Try
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                If Not IsNothing(varServers) And IsArray(varServers) Then

                    Dim lngLoop As Long, lngTable As Long

                    Dim strSql As String

                    For lngLoop = 0 To UBound(varServers)
                        If Trim(varServers(lngLoop)) <> "" Then
                            For lngTable = 0 To UBound(Tables)
                                ' Backslashes are removed from the entry before it is compared
                                ' with DomainName; the report ID condition is appended just as in
                                ' the server variant.
                                strSql = "DomainName = " & Quotes(Replace(varServers(lngLoop), "\", "")) & _
                                BuildReportIdCondition(strReportID)

                                ZapSQLTable(Tables(lngTable), "NTFSSecurityManager-" & My.Computer.Name, strSql)
                                ' Status rows are deleted from the fixed table name BRtblStatus,
                                ' not from the timestamp-prefixed status table.
                                ZapSQLTable("[" & "BRtblStatus]", "NTFSSecurityManager-" & My.Computer.Name, "Src=" & _
                                Quotes(varServers(lngLoop)) & " And ReportName" & _
                                           " Like " & Quotes(strReportID & "%"))
                            Next

                        End If
                    Next

                End If

            End If
        Catch ex As Exception

            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "DeleteDomainShareCollection")
        End Try


    End Sub

    ''' <summary>
    ''' Deletes server-level share rows from the prefixed tblShare, along with the status rows for
    ''' each listed server, on the SQL backend only.
    ''' </summary>
    Public Sub DeleteShareSecurityData(ByVal varServers() As Object, ByVal strReportID As String)

        Try
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                If Not IsNothing(varServers) And IsArray(varServers) Then

                    Dim lngLoop As Long

                    Dim strSql As String

                    For lngLoop = 0 To UBound(varServers)
                        If Trim(varServers(lngLoop)) <> "" Then
                            ' As in DeleteShareCollection, a server-level row has a single-space
                            ' DomainName and a ServerName without backslashes.
                            strSql = "DomainName = ' '" & " And " & _
                                     "ServerName = " & Quotes(Replace(varServers(lngLoop), "\", ""))
                            ZapSQLTable("[" & _dataHandler.Gstr_TableTimeStamp & "tblShare]", "NTFSSecurityManager-" & My.Computer.Name, strSql)
                            ' The status rows removed are those whose ReportName starts with
                            ' "Report16", matched against the original server value.
                            ZapSQLTable("[" & _dataHandler.Gstr_TableTimeStamp & "tblStatus]", "NTFSSecurityManager-" & My.Computer.Name, "Src=" & Quotes(varServers(lngLoop)) & " And ReportName" & _
                                        " Like " & Quotes("Report16" & "%"))
                        End If
                    Next

                End If

            End If
        Catch ex As Exception

            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "DeleteShareSecurityData")
        End Try


    End Sub

    ''' <summary>
    ''' Deletes share rows by domain: each entry, with its backslashes removed, is matched against
    ''' DomainName in the prefixed tblShare.
    ''' </summary>
    Public Sub DeleteDomainShareSecurityData(ByVal varServers() As Object, ByVal strReportID As String)

        Try
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                If Not IsNothing(varServers) And IsArray(varServers) Then

                    Dim lngLoop As Long

                    Dim strSql As String

                    For lngLoop = 0 To UBound(varServers)
                        If Trim(varServers(lngLoop)) <> "" Then
                            ' Unlike the server variant, this matches on DomainName alone, so
                            ' every share row in that domain is removed.
                            strSql = "DomainName = " & Quotes(Replace(varServers(lngLoop), "\", ""))
                            ZapSQLTable("[" & _dataHandler.Gstr_TableTimeStamp & "tblShare]", "NTFSSecurityManager-" & My.Computer.Name, strSql)
                            ZapSQLTable("[" & _dataHandler.Gstr_TableTimeStamp & "tblStatus]", "NTFSSecurityManager-" & My.Computer.Name, "Src=" & Quotes(varServers(lngLoop)) & " And ReportName" & _
                                        " Like " & Quotes("Report16" & "%"))
                        End If
                    Next

                End If

            End If
        Catch ex As Exception

            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "DeleteDomainShareSecurityData")
        End Try


    End Sub


End Class
