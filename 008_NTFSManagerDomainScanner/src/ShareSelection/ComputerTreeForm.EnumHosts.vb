' Stores host lists for reports in the tblHostsListForObjectEnum table, and scan-profile schedule
' rows in tblSchedules, on either an Access (MDB) or a SQL Server back end as selected by
' ADConnectionManager.BackEndDatabase. The three host writers run the same steps: open a
' connection, delete the old rows for the report or search task and enum object type, open an
' empty recordset with a "where 1=2" query, append one row per host with AddNew and Update, then
' close the recordset before the connection. gobjReportInfo.IsSearchReport picks the Reports or
' TempScheduleInfo database and decides whether rows are keyed by TaskName. Two small functions
' wrap a ScanProfile object to read a profile's computer or domain list through ByRef arguments.
Namespace ShareSelection
    Partial Friend Class ComputerTreeForm
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Gives every report node in objComputerList the same host list: each node's name is used
        ''' as a report name, that report's rows for strEnumObjectType are replaced with one row per
        ''' entry in lstHosts, and the TempScheduleInfo database is always used, whatever
        ''' IsSearchReport says. If the connection does not open, nothing is written and no error is
        ''' raised here.
        ''' </summary>
        Private Sub WriteEnumHostsFromList(ByRef objComputerList As Object, ByRef strEnumObjectType As String, ByRef lstHosts As List(Of String))

            Dim blnConnOpen As Boolean
            ' Int16 counter, so the node loop can count at most 32767 nodes before the increment
            ' overflows.
            Dim lngIndex As Int16
            Dim rdP As Object = Nothing
            Dim rs As Object = Nothing

            blnConnOpen = False

            Dim intRecOpen As Boolean = False
            Dim strHostName As String
            Dim strReportName As String
            ' Stays empty on the MDB path, so table names are used bare; on the SQL path it holds
            ' the prefix that is placed inside the brackets in front of the table name.
            Dim strTableResName As String = String.Empty

            ' If the back end is neither MDB nor SQL, blnConnOpen stays False and the whole method
            ' does nothing.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                ' The MDB path creates the ADO Connection object before handing it to
                ' OpenConnection.
                rdP = CreateObject("ADODB.Connection")
                blnConnOpen = NTFSManagerCommon.mGlob.OpenConnection(rdP, _dataHandler.DbName("TempScheduleInfo"))
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                blnConnOpen = NTFSManagerCommon.mGlob.OpenDBConnectionEx(rdP, _dataHandler.SingleSQLDbName("TempScheduleInfo"))
                strTableResName = _dataHandler.GetTableResName("TempScheduleInfo")
            End If

            If blnConnOpen = True Then
                For lngIndex = 0 To objComputerList.Nodes.Count - 1

                    strReportName = CStr(objComputerList.Nodes(lngIndex).name)

                    ' Deleting first makes a repeat call replace that report's hosts for this type
                    ' instead of adding duplicate rows; 128 is ADO's adExecuteNoRecords, so no
                    ' result set is built for the delete.
                    rdP.Execute("Delete from [" & strTableResName & "tblHostsListForObjectEnum] where [Report Name] = " & NTFSManagerCommon.mGlob.Quotes(strReportName) & " and " & "[Enum Object Type] = " & NTFSManagerCommon.mGlob.Quotes(strEnumObjectType), , 128)

                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        rs = CreateObject("ADODB.Recordset")
                        ' "where 1=2" returns no rows but still exposes the table's columns, so
                        ' AddNew can append to it; forward-only with optimistic locking is enough
                        ' for inserts alone.
                        intRecOpen = (NTFSManagerCommon.mGlob.OpenRecordSet(rs, "Select * from tblHostsListForObjectEnum where 1=2", rdP, NTFSManagerCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSManagerCommon.mGlob.LockTypeEnum.adLockOptimistic))
                    ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                        intRecOpen = NTFSManagerCommon.mGlob.OpenRecordsetEx(rdP, rs, "Select * from [" & strTableResName & "tblHostsListForObjectEnum] where 1=2")
                    End If

                    ' If the recordset does not open, the delete above has already run, so that
                    ' report is left with no rows for this type.
                    If intRecOpen = True Then
                        For Each strItem As String In lstHosts
                            Dim strServerName As String = Nothing

                            strHostName = strItem
                            ' Takes the text after the first backslash, e.g. "DOM\SRV1" gives
                            ' "SRV1"; with no backslash InStr returns 0, so Mid starts at 1 and
                            ' the whole name is kept.
                            strServerName = Mid(strHostName, InStr(strHostName, "\") + 1)

                            rs.AddNew()
                            ' The full host string from the list is what gets stored.
                            rs("Host Name") = strHostName
                            rs("Report Name") = strReportName
                            rs("Enum Object Type") = strEnumObjectType
                            rs.Update()
                        Next

                        ' The recordset is closed inside the node loop, so a fresh one is opened
                        ' for each report.
                        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                            NTFSManagerCommon.mGlob.CloseRecordset(rs, True)
                        Else
                            NTFSManagerCommon.mGlob.CloseRecordsetEx(rs)
                        End If
                    End If
                Next lngIndex

                ' The connection is closed once, after all report nodes are done, and only when it
                ' was opened.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    NTFSManagerCommon.mGlob.CloseConnection(rdP)
                Else
                    NTFSManagerCommon.mGlob.CloseDBConnectionEx(rdP)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Returns True only when ScanProfile initializes and GetProfileComputerList returns True;
        ''' the list and its entry count come back through varComputerList and varEntriesRead, and
        ''' any runtime error is logged and yields False because blnOpen keeps its default.
        ''' </summary>
        Public Function GetComputerListForScanProfile(ByVal strProfileName As String, ByVal strDomainName As String, ByRef varComputerList As Object, ByRef varEntriesRead As Object) As Boolean
            On Error GoTo ErrFill

            Dim blnOpen As Boolean
            Dim objEnt As New NTFSManagerDomainScanner.ScanProfile


            ' Initialize receives the application folder, the error log file path and the product
            ' version number.
            If objEnt.Initialize(NTFSManagerCommon.mGlob.CurrentPath("", True), NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log"), PRODUCT_VERSION_NUMBER) = True Then
                blnOpen = objEnt.GetProfileComputerList(strProfileName, strDomainName, varComputerList, varEntriesRead)

            End If

ExitHere:
            ' Both the normal path and the error path reach here, so objEnt is released either
            ' way.
            objEnt = Nothing
            GetComputerListForScanProfile = blnOpen
            Exit Function


' Resume ExitHere clears the error and continues at the cleanup above.
ErrFill:
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "GetComputerListForScanProfile")
            Resume ExitHere

        End Function

        ''' <summary>
        ''' Same pattern as GetComputerListForScanProfile, but it reads the profile's domain list
        ''' and takes no domain name.
        ''' </summary>
        Public Function GetDomainListForScanProfile(ByVal strProfileName As String, ByRef varDomainList As Object, ByRef varEntriesRead As Object) As Boolean
            On Error GoTo ErrFill

            Dim blnOpen As Boolean
            Dim objEnt As New NTFSManagerDomainScanner.ScanProfile


            If objEnt.Initialize(NTFSManagerCommon.mGlob.CurrentPath("", True), NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log"), PRODUCT_VERSION_NUMBER) = True Then
                blnOpen = objEnt.GetProfileDomainList(strProfileName, varDomainList, varEntriesRead)

            End If

ExitHere:
            objEnt = Nothing
            GetDomainListForScanProfile = blnOpen
            Exit Function


ErrFill:
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "GetDomainListForScanProfile")
            Resume ExitHere

        End Function

        ''' <summary>
        ''' The reverse of WriteEnumHostsFromList: there is a single report, named by strHostName,
        ''' and its hosts are the node names in objComputerList. After the rows are written, the
        ''' report's host input option is saved as "from network".
        ''' </summary>
        Private Sub AddServersForPermissionsReports(ByRef objComputerList As Object, ByRef strEnumObjectType As String, ByVal strHostName As String)

            Try
                Dim lngIndex As Int16
                Dim rdP As Object = Nothing
                Dim rs As Object = Nothing
                Dim blnConnOpen As Boolean
                Dim intRecOpen As Boolean
                Dim strReportName As String = String.Empty
                Dim strTabName As String
                Dim strTableResName As String = String.Empty

                Dim strServerName As String

                blnConnOpen = False

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    rdP = CreateObject("ADODB.Connection")
                    ' Ordinary reports use the Reports database; search reports use
                    ' TempScheduleInfo.
                    If gobjReportInfo.IsSearchReport = False Then
                        blnConnOpen = NTFSManagerCommon.mGlob.OpenConnection(rdP, _dataHandler.DbName("Reports"))
                    Else
                        blnConnOpen = NTFSManagerCommon.mGlob.OpenConnection(rdP, _dataHandler.DbName("TempScheduleInfo"))
                    End If
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                    If gobjReportInfo.IsSearchReport = False Then
                        blnConnOpen = NTFSManagerCommon.mGlob.OpenDBConnectionEx(rdP, _dataHandler.SingleSQLDbName("Reports"))
                        strTableResName = _dataHandler.GetTableResName("Reports")
                    Else
                        blnConnOpen = NTFSManagerCommon.mGlob.OpenDBConnectionEx(rdP, _dataHandler.SingleSQLDbName("TempScheduleInfo"))
                        strTableResName = _dataHandler.GetTableResName("TempScheduleInfo")
                    End If
                End If

                If blnConnOpen = True Then
                    ' The strHostName parameter is used as the report name, not as a host.
                    strReportName = strHostName

                    If gobjReportInfo.IsSearchReport = False Then
                        rdP.Execute("Delete from [" & strTableResName & "tblHostsListForObjectEnum] where [Report Name] = " & NTFSManagerCommon.mGlob.Quotes(strReportName) & " and " & "[Enum Object Type] = " & NTFSManagerCommon.mGlob.Quotes(strEnumObjectType), , 128)
                    Else
                        ' For a search report, old rows are found by TaskName = TempReportName
                        ' instead of by Report Name.
                        rdP.Execute("Delete from [" & strTableResName & "tblHostsListForObjectEnum] where [TaskName] = " & NTFSManagerCommon.mGlob.Quotes(gobjReportInfo.TempReportName) & " and " & "[Enum Object Type] = " & NTFSManagerCommon.mGlob.Quotes(strEnumObjectType), , 128)
                    End If

                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        rs = CreateObject("ADODB.Recordset")
                        ' On MDB the prefix is empty, so this bracketed name comes out as the bare
                        ' table name.
                        intRecOpen = (NTFSManagerCommon.mGlob.OpenRecordSet(rs, "Select * from [" & strTableResName & "tblHostsListForObjectEnum] where 1=2", rdP, NTFSManagerCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSManagerCommon.mGlob.LockTypeEnum.adLockOptimistic))
                    ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                        intRecOpen = NTFSManagerCommon.mGlob.OpenRecordsetEx(rdP, rs, "Select * from [" & strTableResName & "tblHostsListForObjectEnum] where 1=2")
                    End If

                    If intRecOpen = True Then

                        For lngIndex = 0 To objComputerList.Nodes.Count - 1

                            strServerName = vbNullString
                            ' Each node's name becomes a stored Host Name value.
                            strTabName = CStr(objComputerList.Nodes(lngIndex).Name)

                            strServerName = Mid(strTabName, InStr(strTabName, "\") + 1)

                            rs.AddNew()
                            ' TaskName is filled only for search reports, which lets the TaskName
                            ' delete above find these rows on the next call.
                            If gobjReportInfo.IsSearchReport = True Then
                                rs("TaskName") = gobjReportInfo.TempReportName
                            End If

                            rs("Host Name") = strTabName
                            rs("Report Name") = strReportName
                            rs("Enum Object Type") = strEnumObjectType
                            rs.Update()

                        Next lngIndex

                        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                            NTFSManagerCommon.mGlob.CloseRecordset(rs, True)
                        Else
                            NTFSManagerCommon.mGlob.CloseRecordsetEx(rs)
                        End If

                    End If

                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        NTFSManagerCommon.mGlob.CloseConnection(rdP)
                    Else
                        NTFSManagerCommon.mGlob.CloseDBConnectionEx(rdP)
                    End If

                    ' Runs whenever the connection opened, even if the recordset did not, and
                    ' after the connection is closed, so any database work it does is separate
                    ' from this connection.
                    SavePermissionReportHostInputOption(strReportName, NTFSManagerCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork, Nothing, Nothing, 0, gobjReportInfo.IsSearchReport, gobjReportInfo.TempReportName)

                End If

            Catch ex As Exception
                ' Exceptions are logged and not rethrown, so the caller gets no sign of failure;
                ' VB fills the Err object when an exception is caught, which is where the number
                ' and description come from.
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "AddServersForPermissionsReportsInDBInteractive")
            End Try


        End Sub

        ''' <summary>
        ''' Same database choice, delete and insert steps as AddServersForPermissionsReports, but
        ''' the hosts come from lstHosts rather than tree nodes, and no host input option is saved
        ''' afterwards.
        ''' </summary>
        Private Sub SaveHostsForEnumType(ByRef strEnumObjectType As String, ByRef lstHosts As List(Of String), ByVal strHostName As String)

            Dim blnConnOpen As Boolean
            Dim rdP As Object = Nothing
            Dim rs As Object = Nothing

            blnConnOpen = False

            Dim intRecOpen As Boolean = False
            Dim strTabName As String
            Dim strReportName As String
            Dim strTableResName As String = String.Empty

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                rdP = CreateObject("ADODB.Connection")
                If gobjReportInfo.IsSearchReport = False Then
                    blnConnOpen = NTFSManagerCommon.mGlob.OpenConnection(rdP, _dataHandler.DbName("Reports"))
                Else
                    blnConnOpen = NTFSManagerCommon.mGlob.OpenConnection(rdP, _dataHandler.DbName("TempScheduleInfo"))
                End If
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                If gobjReportInfo.IsSearchReport = False Then
                    blnConnOpen = NTFSManagerCommon.mGlob.OpenDBConnectionEx(rdP, _dataHandler.SingleSQLDbName("Reports"))
                    strTableResName = _dataHandler.GetTableResName("Reports")
                Else
                    blnConnOpen = NTFSManagerCommon.mGlob.OpenDBConnectionEx(rdP, _dataHandler.SingleSQLDbName("TempScheduleInfo"))
                    strTableResName = _dataHandler.GetTableResName("TempScheduleInfo")
                End If
            End If

            If blnConnOpen = True Then
                ' As in AddServersForPermissionsReports, strHostName is the report name.
                strReportName = strHostName

                If gobjReportInfo.IsSearchReport = False Then
                    rdP.Execute("Delete from [" & strTableResName & "tblHostsListForObjectEnum] where [Report Name] = " & NTFSManagerCommon.mGlob.Quotes(strReportName) & " and " & "[Enum Object Type] = " & NTFSManagerCommon.mGlob.Quotes(strEnumObjectType), , 128)
                Else
                    rdP.Execute("Delete from [" & strTableResName & "tblHostsListForObjectEnum] where [TaskName] = " & NTFSManagerCommon.mGlob.Quotes(gobjReportInfo.TempReportName) & " and " & "[Enum Object Type] = " & NTFSManagerCommon.mGlob.Quotes(strEnumObjectType), , 128)
                End If

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    rs = CreateObject("ADODB.Recordset")
                    ' The MDB query uses the bare table name, which matches the empty prefix on
                    ' that path.
                    intRecOpen = (NTFSManagerCommon.mGlob.OpenRecordSet(rs, "Select * from tblHostsListForObjectEnum where 1=2", rdP, NTFSManagerCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSManagerCommon.mGlob.LockTypeEnum.adLockOptimistic))
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                    intRecOpen = NTFSManagerCommon.mGlob.OpenRecordsetEx(rdP, rs, "Select * from [" & strTableResName & "tblHostsListForObjectEnum] where 1=2")
                End If

                If intRecOpen = True Then
                    ' An empty lstHosts still leaves the delete in effect, which clears the
                    ' report's hosts for this type.
                    For Each strItem As String In lstHosts
                        Dim strServerName As String = Nothing

                        strTabName = strItem
                        ' Same split as above: text after the first backslash, or the whole string
                        ' when there is none.
                        strServerName = Mid(strTabName, InStr(strTabName, "\") + 1)

                        rs.AddNew()
                        If gobjReportInfo.IsSearchReport = True Then
                            rs("TaskName") = gobjReportInfo.TempReportName
                        End If

                        rs("Host Name") = strTabName
                        rs("Report Name") = strReportName
                        rs("Enum Object Type") = strEnumObjectType
                        rs.Update()
                    Next

                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        NTFSManagerCommon.mGlob.CloseRecordset(rs, True)
                    Else
                        NTFSManagerCommon.mGlob.CloseRecordsetEx(rs)
                    End If
                End If

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    NTFSManagerCommon.mGlob.CloseConnection(rdP)
                Else
                    NTFSManagerCommon.mGlob.CloseDBConnectionEx(rdP)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Works on SQL Server alone. For each selected report node it replaces the tblSchedules
        ''' row keyed by the node name (STab) with a row pointing at the scan profile, and it
        ''' records the host input option through SetReportHostInputOption before inserting.
        ''' </summary>
        Private Sub ApplyScanProfileToSelectedReportsSql(ByRef objReportsNodes As Object, ByRef p_eProfileType As NTFSManagerCommon.mVariables.ReportHostInputOptionEnum, ByRef p_strNameOfTheProfile As String, ByRef p_eRprofileType As NTFSManagerCommon.mVariables.ScanProfileTypeEnum)

            On Error GoTo ErrHandler

            Dim intCount As Int16
            Dim rs As Object = Nothing
            Dim rdP As Object = Nothing
            Dim strReportName As String
            Dim strSTab As String
            Dim strTableResName As String = String.Empty

            If NTFSManagerCommon.mGlob.OpenDBConnectionEx(rdP, _dataHandler.SingleSQLDbName("TempScheduleInfo")) Then

                strTableResName = _dataHandler.GetTableResName("TempScheduleInfo")

                ' Int16 counter again, so more than 32767 nodes would overflow it.
                For intCount = 0 To objReportsNodes.Nodes.Count - 1

                    strSTab = objReportsNodes.Nodes(intCount).Name
                    ' Removing the STab's existing rows first means this method leaves at most one
                    ' schedule row per STab.
                    rdP.Execute("Delete from [" & strTableResName & "tblSchedules] where [STab] = " & NTFSManagerCommon.mGlob.Quotes(strSTab), , 128)

                    ' Called for every node, before the schedule row is inserted and whether or
                    ' not the recordset below opens.
                    SetReportHostInputOption(strSTab, Nothing, True, p_eProfileType, p_strNameOfTheProfile, p_eRprofileType)

                    If NTFSManagerCommon.mGlob.OpenRecordsetEx(rdP, rs, "SELECT * FROM [" & strTableResName & "tblSchedules] WHERE 1=2") Then

                        rs.AddNew()
                        rs("Src Name") = p_strNameOfTheProfile
                        ' RLevel is the text before the first hyphen, e.g. "Perm-Weekly" gives
                        ' "Perm"; with no hyphen the whole STab is used, and a leading hyphen
                        ' gives an empty string.
                        If strSTab.Contains("-") = True Then
                            strReportName = Mid(strSTab, 1, InStr(strSTab, "-") - 1)
                        Else
                            strReportName = strSTab
                        End If
                        rs("RLevel") = strReportName
                        rs("STab") = strSTab
                        ' Stores the ReportHostInputOptionEnum value itself.
                        rs("Host Input Option") = p_eProfileType
                        rs.Update()
                        ' Closed each pass because the next node opens it again.
                        rs.Close()
                    End If

                Next intCount
            End If


' Reached on both success and error, so the cleanup calls run in either case.
ExitHere:
            NTFSManagerCommon.mGlob.CloseDBConnectionEx(rs)
            NTFSManagerCommon.mGlob.CloseDBConnectionEx(rdP)
            Exit Sub


' Any runtime error is logged and jumps to cleanup, so the remaining report nodes are skipped.
ErrHandler:

            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "ApplyScanProfileToSelectedReportsSQL")
            Resume ExitHere
        End Sub

    End Class
End Namespace
