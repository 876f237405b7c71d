' Moves scheduling state for the enterprise tree between the form and the TempScheduleInfo store.
' RestoreScheduledSelection reads the saved rows for one schedule tab from tblSchedules and
' replays each source name into the tree as a check. The two save routines rewrite
' tblHostsListForObjectEnum for every child of a root node: one takes hosts from a tree of nodes,
' the other from a list of strings. Each routine opens its own connection, picking the MDB or SQL
' helpers from the configured back end and, for SQL, prefixing table names with a resolved name,
' then closes the recordset and connection through the matching helpers. The last two functions
' pass profile lookups to a new ScanProfile and return False after logging any error.
Imports NTFSManagerDomainScanner
Imports System.ComponentModel

Namespace ReportScheduling
Partial Friend Class EnterpriseForm
    Inherits System.Windows.Forms.Form

    Private Sub RestoreScheduledSelection(ByRef vRootElement As Object, ByRef strTableName As String, ByRef bChecked As Boolean)
        ' Errors on any row are ignored and execution carries on, so the window unlock and cursor
        ' reset at the end are still reached after a failure.
        On Error Resume Next

        Dim bFlag As Boolean
        Dim oConn As Object = Nothing
        Dim oRs As Object = Nothing
        Dim bRecordSetOpen As Boolean
        Dim nodIter As TreeNode = Nothing

        bFlag = False
        bRecordSetOpen = False

        Dim strSQL As String
        Dim strTempResQueryItem As String = String.Empty

        Cursor.Current = Cursors.WaitCursor

        ' Stops the form from repainting while many nodes change state; it is released only by
        ' LockWindowUpdate(0) near the end.
        LockWindowUpdate(Me.Handle.ToInt32())

        ' Any back end other than MDB takes the SQL helpers here. strTempResQueryItem stays empty
        ' for MDB, so the bracketed table name is plain tblSchedules.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            oConn = CreateObject("ADODB.Connection")
            bFlag = OpenConnection(oConn, GObj_DataHandler.DbName("TempScheduleInfo"))
        Else
            bFlag = OpenDBConnectionEx(oConn, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strTempResQueryItem = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        If bFlag Then
            ' Each returned row is one saved selection for the tab given by strTableName.
            strSQL = "Select * from [" & strTempResQueryItem & "tblSchedules] where [STab] = " & Quotes(strTableName)

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                oRs = CreateObject("ADODB.Recordset")
                bRecordSetOpen = OpenRecordSet(oRs, strSQL, oConn, CursorType.adOpenDynamic, LockType.adLockPessimistic)
            Else
                bRecordSetOpen = OpenRecordsetEx(oConn, oRs, strSQL)
            End If

            If bRecordSetOpen Then
                ' Cleared before the rows are replayed, so every HandleNodeCheck call below sees
                ' it as False.
                _isLoadingHosts = False

                If Not (oRs.EOF) Then

                    While Not oRs.EOF
                        If Not nodIter Is Nothing Then
                            nodIter.ImageKey = "unchecked"
                            nodIter.SelectedImageKey = "unchecked"
                        Else
                            ' Passes the text between the first character and the first backslash;
                            ' for "XCORP\SRV1", InStr returns 6 and Mid(s, 2, 4) yields "CORP". A
                            ' name with no backslash, or with one in first position, gives a
                            ' negative length, which raises and is passed over.
                            CheckNodeByName(Mid(CStr(oRs("Src Name").value), 2, InStr(oRs("Src Name").value, "\") - 2), False)
                        End If

                        ' Find searches all levels and uses the first match; with no match, (0)
                        ' raises and the row is skipped. The check state is set rather than
                        ' flipped, so a name listed twice stays checked.
                        tvwEnterprise.Nodes.Find(Trim(oRs("Src Name").value), True)(0).Checked = True
                        ' Sends the checked node through the same handler a mouse click uses, so
                        ' the check logic runs as if the user had clicked.
                        HandleNodeCheck(tvwEnterprise, New  _
                                TreeNodeMouseClickEventArgs(tvwEnterprise.Nodes.Find(Trim(oRs("Src Name").value), _
                                True)(0), MouseButtons.None, 0, 0, 0))

                        oRs.MoveNext()

                    End While
                End If

                ' The recordset is closed with the helper that matches the helper that opened it.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(oRs, True)
                Else
                    CloseRecordsetEx(oRs)
                End If
            End If

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(oConn)
            Else
                CloseDBConnectionEx(oConn)
            End If
        End If

        ' Reached on every path, including when the connection failed to open, so the form always
        ' repaints again.
        LockWindowUpdate(0)

        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' For each child of vRootElement, taken as a report by its name, replaces that report's rows
    ''' of the given enum type with one row per node in objHostList, then records the network as its
    ''' host source. Every report receives the same host set. No error handler is set, so a failing
    ''' Execute or Update raises to the caller.
    ''' </summary>
    Private Sub SaveHostsForObjectEnum(ByRef vRootElement As Object, ByRef objHostList As Object, ByRef strEnumObjectType As String)
        Dim bFlag As Boolean
        Dim iCount As Short
        Dim jCount As Short
        Dim oConn As Object = Nothing
        Dim oRs As Object = Nothing
        Dim strLines As String
        Dim strNode As String = String.Empty
        Dim strHostName As String
        Dim bRecordSetExists As Boolean = False
        Dim strTempResQueryItem As String = String.Empty

        bFlag = False
        bRecordSetExists = False

        ' Only MDB and SQL are handled; any other back end leaves bFlag False and nothing is
        ' written.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            oConn = CreateObject("ADODB.Connection")
            bFlag = OpenConnection(oConn, GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            bFlag = OpenDBConnectionEx(oConn, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strTempResQueryItem = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        If bFlag Then
            For iCount = 0 To vRootElement.Nodes.Count - 1 Step 1
                strNode = vRootElement.Nodes(iCount).name

                ' Deleting first makes a second save replace earlier rows instead of adding to
                ' them. The filter uses both report name and enum type, so rows of other types for
                ' the same report stay.
                oConn.Execute("Delete from [" & strTempResQueryItem & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strNode) & " and [Enum Object Type] = " & Quotes(strEnumObjectType), , mGlob.adExecuteNoRecords)

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    oRs = CreateObject("ADODB.Recordset")
                    ' The 1=2 condition returns no rows but carries the table's columns, giving an
                    ' empty recordset for AddNew. There is no prefix here, which matches the empty
                    ' strTempResQueryItem on the MDB path.
                    bRecordSetExists = OpenRecordSet(oRs, "Select * from tblHostsListForObjectEnum where 1=2", oConn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    bRecordSetExists = OpenRecordsetEx(oConn, oRs, "Select * from [" & strTempResQueryItem & "tblHostsListForObjectEnum] where 1=2")
                End If

                If bRecordSetExists Then
                    For jCount = 0 To objHostList.Nodes.Count - 1 Step 1

                        strHostName = Nothing

                        strLines = objHostList.Nodes(jCount).Name

                        strHostName = Mid(strLines, InStr(strLines, "\") + 1)

                        oRs.AddNew()
                        ' The full node name, including any part before the backslash, is stored
                        ' as Host Name.
                        oRs("Host Name") = strLines
                        oRs("Report Name") = strNode
                        oRs("Enum Object Type") = strEnumObjectType
                        oRs.Update()

                    Next

                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(oRs, True)
                    Else
                        CloseRecordsetEx(oRs)
                    End If
                End If

                ' Reached once per report even when its recordset did not open.
                Dim strTempHostsListForObjectEnum As String = Nothing
                ' Marks the network as this report's host source.
                SaveReportHostInputOption(strNode, strTempHostsListForObjectEnum, True, NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork, Nothing, vbNullString)

            Next

            ' Closed once, after all reports have been processed.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(oConn)
            Else
                CloseDBConnectionEx(oConn)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Follows the same delete-then-insert pass per report as SaveHostsForObjectEnum, but takes
    ''' hosts from a string list and leaves the report's host input option untouched. With an empty
    ''' objHostCol, the existing rows for each report are deleted and none are added.
    ''' </summary>
    Private Sub SaveEnumeratedHosts(ByRef vRootElement As Object, ByRef strEnumObjectType As String, ByRef objHostCol As List(Of String))
        Dim iCount As Short
        Dim bFlag As Boolean
        Dim oConn As Object = Nothing
        Dim oRs As Object = Nothing
        Dim bRecordsetExists As Boolean
        Dim strLines As String
        Dim strNode As String
        Dim strHostName As String
        Dim strTempResQueryItem As String = String.Empty

        bFlag = False
        bRecordsetExists = False

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            oConn = CreateObject("ADODB.Connection")
            bFlag = OpenConnection(oConn, GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            bFlag = OpenDBConnectionEx(oConn, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strTempResQueryItem = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        If bFlag Then
            For iCount = 0 To vRootElement.Nodes.Count - 1 Step 1
                strNode = vRootElement.Nodes(iCount).name

                oConn.Execute("Delete from [" & strTempResQueryItem & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strNode) & " and [Enum Object Type] = " & Quotes(strEnumObjectType), , mGlob.adExecuteNoRecords)

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    oRs = CreateObject("ADODB.Recordset")
                    bRecordsetExists = OpenRecordSet(oRs, "Select * from tblHostsListForObjectEnum where 1=2", oConn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    bRecordsetExists = OpenRecordsetEx(oConn, oRs, "Select * from [" & strTempResQueryItem & "tblHostsListForObjectEnum] where 1=2")
                End If

                If bRecordsetExists Then
                    ' Each string is written as given, one row per entry, in list order.
                    For Each strHost As String In objHostCol

                        strHostName = Nothing

                        strLines = strHost

                        strHostName = Mid(strLines, InStr(strLines, "\") + 1)

                        oRs.AddNew()
                        oRs("Host Name") = strLines
                        oRs("Report Name") = strNode
                        oRs("Enum Object Type") = strEnumObjectType
                        oRs.Update()

                    Next

                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(oRs, True)
                    Else
                        CloseRecordsetEx(oRs)
                    End If
                End If

            Next

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(oConn)
            Else
                CloseDBConnectionEx(oConn)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Initializes a new ScanProfile with the current path and its error log path, then fills
    ''' varComputerList and varEntriesRead from the named profile for the domain. Returns False when
    ''' Initialize fails. If an error is raised, it is logged and control resumes at ProcExit with
    ''' bReturn still False.
    ''' </summary>
    Public Function GetComputerListForScanProfile(ByVal strProfileName As String, ByVal strDomainName As String, ByRef varComputerList As Object, ByRef varEntriesRead As Object) As Boolean
        On Error GoTo ErrorHandler

        Dim bReturn As Boolean = False

        Dim objScanProfile As New ScanProfile

        If objScanProfile.Initialize(NTFSManagerCommon.mGlob.CurrentPath, NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log"), "") Then
            bReturn = objScanProfile.GetProfileComputerList(strProfileName, strDomainName, varComputerList, varEntriesRead)
        End If

ProcExit:
        ' Runs on both the normal and the error path, so the profile reference is dropped either
        ' way.
        objScanProfile = Nothing

        GetComputerListForScanProfile = bReturn

        Exit Function

ErrorHandler:
        ' Logs the error number and description under this form's tag and the procedure name;
        ' resuming at ProcExit then returns False.
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterprise", "GetComputerListForScanProfile")
        Resume ProcExit


    End Function

    ''' <summary>
    ''' Works like GetComputerListForScanProfile but asks the profile for its domain list and has no
    ''' domain argument. Both out parameters are filled only when Initialize succeeds.
    ''' </summary>
    Public Function GetDomainListForScanProfile(ByVal strProfileName As String, ByRef varDomainList As Object, ByRef varEntriesRead As Object) As Boolean
        On Error GoTo ErrorHandler

        Dim bReturn As Boolean = False

        Dim objScanProfile As New ScanProfile

        If objScanProfile.Initialize(NTFSManagerCommon.mGlob.CurrentPath, NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log"), "") Then
            bReturn = objScanProfile.GetProfileDomainList(strProfileName, varDomainList, varEntriesRead)
        End If

ProcExit:
        objScanProfile = Nothing


        GetDomainListForScanProfile = bReturn


        Exit Function

ErrorHandler:
        ' Logs and resumes at ProcExit the same way, so a failure returns False.
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterprise", "GetDomainListForScanProfile")
        Resume ProcExit
    End Function
End Class
End Namespace
