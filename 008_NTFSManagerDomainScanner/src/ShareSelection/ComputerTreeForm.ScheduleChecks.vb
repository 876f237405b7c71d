' Restores and saves the schedule-related check state of the enterprise tree, using the
' TempScheduleInfo database. That database is opened either as an Access file through a new ADODB
' connection or through the shared SQL helpers, which add a table-name prefix. LoadScheduleChecks
' and RestoreScheduleNodeChecks read the tblSchedules rows for one schedule tab and replay them
' onto tvwEnterprise. Before looking up nodes, they pass domains to ExpandOrCheckDomainNode, and
' they send every node they change through HandleNodeCheckClick. SaveHostSelections goes the other
' way, rewriting tblHostsListForObjectEnum from the nodes of two trees. All three methods open and
' close their own connection, and the two loaders also hold a wait cursor and a redraw lock until
' they finish.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.OleDb
Imports Microsoft.Win32
Imports System.DirectoryServices
Imports NTFSManagerCommon
Imports NTFSManagerAnalyser.DataHandler
Imports NTFSManagerCommon.mGlob
Imports NTFSManagerCommon.mVariables
Namespace ShareSelection
Partial Friend Class ComputerTreeForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' With checkHostOptions set, each schedule row's Src Name is looked up with
    ''' GetDomainScanOption. Option 0 checks the whole domain node, and any other value replays that
    ''' domain's hosts from tblDomainSummaryHostsList one by one. Without checkHostOptions, every
    ''' row is treated as a whole-domain check. Errors are resumed, so a failed lookup skips that
    ''' statement and the method still reaches the cleanup at the end.
    ''' </summary>
    Private Sub LoadScheduleChecks(ByRef targetTree As Object, ByVal scheduleTab As String, ByVal checkHostOptions As Boolean)
        On Error Resume Next
        Dim isConnected, isScheduleOpen, isHostsOpen As Boolean
        Dim scanOption As Short
        Dim connection As Object = Nothing
        Dim scheduleRs As Object = Nothing
        Dim hostsRs As Object = Nothing
        Dim hostNode As TreeNode = Nothing
        isConnected = False
        isScheduleOpen = False
        isHostsOpen = False
        Dim nodeKey, sqlQuery As String
        Dim tablePrefix As String = String.Empty
        Cursor.Current = Cursors.WaitCursor
        ' Window redraw is suspended while many nodes change; LockWindowUpdate(0) at the end of
        ' the method releases it.
        LockWindowUpdate(Me.Handle.ToInt32)
        ' MDB uses unprefixed table names, so tablePrefix stays empty; for any other backend the
        ' prefix is prepended to every table name in the queries below.
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            connection = CreateObject("ADODB.Connection")
            isConnected = OpenConnection(connection, _dataHandler.DbName("TempScheduleInfo"))
        Else
            isConnected = NTFSManagerCommon.mGlob.OpenDBConnectionEx(connection, _dataHandler.SingleSQLDbName("TempScheduleInfo"))
            tablePrefix = _dataHandler.GetTableResName("TempScheduleInfo")
        End If
        If isConnected Then
            sqlQuery = "Select * from [" & tablePrefix & "tblSchedules] where [STab] = " & Quotes(scheduleTab)
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                scheduleRs = CreateObject("ADODB.Recordset")
                isScheduleOpen = OpenRecordSet(scheduleRs, sqlQuery, connection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockPessimistic)
            Else
                isScheduleOpen = OpenRecordsetEx(connection, scheduleRs, sqlQuery)
            End If
            If isScheduleOpen Then
                ' _isLoading is cleared before any node is touched, so it is False while
                ' HandleNodeCheckClick runs below.
                _isLoading = False
                If Not scheduleRs.EOF Then
                    If checkHostOptions = True Then
                        Do Until scheduleRs.EOF
                            scanOption = GetDomainScanOption(scheduleRs("Src Name").value, scheduleTab, "", True)
                            Select Case scanOption
                                Case 0
                                    ExpandOrCheckDomainNode(scheduleRs("Src Name").value, True)
                                    Exit Select
                                Case Else
                                    If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                                        hostsRs = CreateObject("ADODB.Recordset")
                                        isHostsOpen = OpenRecordSet(hostsRs, "Select [Domain Name], [Host Name] from tblDomainSummaryHostsList where [Domain Name] = " & Quotes(scheduleRs("Src Name").value), connection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
                                    Else
                                        isHostsOpen = OpenRecordsetEx(connection, hostsRs, "Select [Domain Name], [Host Name] from [" & tablePrefix & "tblDomainSummaryHostsList] where [Domain Name] = " & Quotes(scheduleRs("Src Name").value))
                                    End If
                                    If isHostsOpen Then
                                        Do Until hostsRs.EOF
                                            ' Host node keys are built as D + domain + \ + host;
                                            ' for domain CORP and host SRV1 the key is DCORP\SRV1.
                                            nodeKey = "D" & hostsRs("Domain Name").value & "\"
                                            nodeKey = nodeKey & hostsRs("Host Name").value
                                            hostNode = Nothing
                                            ' Find returns an empty array when no node has the
                                            ' key, and indexing it raises an error that On Error
                                            ' Resume Next skips. hostNode therefore keeps the
                                            ' Nothing assigned just above, which is why it is
                                            ' reset on each pass.
                                            hostNode = targetTree.Nodes.Find(nodeKey, True)(0)
                                            If Not hostNode Is Nothing Then
                                                hostNode.Checked = False
                                            Else
                                                ' A host node that cannot be found has its domain
                                                ' passed to ExpandOrCheckDomainNode with False
                                                ' before the key is looked up in tvwEnterprise.
                                                ExpandOrCheckDomainNode(hostsRs("Domain Name").value, False)
                                            End If
                                            ' The node's check state is flipped, then
                                            ' HandleNodeCheckClick receives a synthetic click on
                                            ' that node with no button and zero coordinates, so
                                            ' the change goes through the normal click handling.
                                            tvwEnterprise.Nodes.Find(nodeKey, True)(0).Checked = VB.IIf(tvwEnterprise.Nodes.Find(nodeKey, True)(0).Checked = False, True, False)
                                            HandleNodeCheckClick(tvwEnterprise, New TreeNodeMouseClickEventArgs(tvwEnterprise.Nodes.Find(nodeKey, True)(0), Windows.Forms.MouseButtons.None, 0, 0, 0))
                                            hostsRs.MoveNext()
                                        Loop
                                        ' The hosts recordset is opened and closed once per
                                        ' schedule row, using the close routine that matches the
                                        ' backend.
                                        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                                            CloseRecordset(hostsRs, True)
                                        Else
                                            CloseRecordsetEx(hostsRs)
                                        End If

                                    End If
                            End Select
                            scheduleRs.MoveNext()
                        Loop
                    Else
                        ' Every row here is handled as a whole domain, checked through
                        ' ExpandOrCheckDomainNode.
                        Do Until scheduleRs.EOF
                            ExpandOrCheckDomainNode(scheduleRs("Src Name").value, True)
                            scheduleRs.MoveNext()
                        Loop
                    End If
                End If
            End If
            ' The recordset is closed only if it opened; the connection is closed either way.
            CloseReportDbObjects(connection, scheduleRs, True, isScheduleOpen)
        End If
        LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' Each Src Name in the tab's tblSchedules rows is used as a full node key. Its domain is
    ''' expanded, then the node with that key is set checked and passed to HandleNodeCheckClick. The
    ''' connection, redraw lock, wait cursor and error resumption work as in LoadScheduleChecks.
    ''' </summary>
    Private Sub RestoreScheduleNodeChecks(ByRef targetTree As Object, ByRef scheduleTab As String, ByRef applyChecks As Boolean)
        On Error Resume Next
        Dim isConnected, isScheduleOpen As Boolean
        Dim connection As Object = Nothing
        Dim scheduleRs As Object = Nothing
        Dim foundNode As TreeNode = Nothing
        isConnected = False
        isScheduleOpen = False
        Dim sqlQuery, tablePrefix As String
        tablePrefix = String.Empty
        Cursor.Current = Cursors.WaitCursor
        LockWindowUpdate(Me.Handle.ToInt32)
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            connection = CreateObject("ADODB.Connection")
            isConnected = OpenConnection(connection, _dataHandler.DbName("TempScheduleInfo"))
        Else
            isConnected = NTFSManagerCommon.mGlob.OpenDBConnectionEx(connection, _dataHandler.SingleSQLDbName("TempScheduleInfo"))
            tablePrefix = _dataHandler.GetTableResName("TempScheduleInfo")
        End If
        If isConnected Then
            sqlQuery = "Select * from [" & tablePrefix & "tblSchedules] where [STab] = " & Quotes(scheduleTab)

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                scheduleRs = CreateObject("ADODB.Recordset")
                isScheduleOpen = OpenRecordSet(scheduleRs, sqlQuery, connection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockPessimistic)
            Else
                isScheduleOpen = OpenRecordsetEx(connection, scheduleRs, sqlQuery)
            End If

            If isScheduleOpen Then
                _isLoading = False
                If Not scheduleRs.EOF Then
                    Do Until scheduleRs.EOF
                        If Not foundNode Is Nothing Then
                            foundNode.ImageKey = "unchecked"
                            foundNode.SelectedImageKey = "unchecked"
                        Else
                            ' The domain is cut from between the leading character and the first
                            ' backslash. For DCORP\SRV1, InStr finds the backslash at 6, so Mid
                            ' takes 4 characters from position 2, giving CORP.
                            ExpandOrCheckDomainNode(Mid(scheduleRs("Src Name").value, 2, VB.InStr(scheduleRs("Src Name").value, "\") - 2), False)
                        End If
                        ' The node is set checked rather than toggled, so a host that is
                        ' already checked stays checked.
                        tvwEnterprise.Nodes.Find(Trim(scheduleRs("Src Name").value), True)(0).Checked = True
                        ' The stored key is trimmed before both lookups, so trailing spaces in Src
                        ' Name do not stop the match.
                        HandleNodeCheckClick(tvwEnterprise, New TreeNodeMouseClickEventArgs(tvwEnterprise.Nodes.Find(Trim(scheduleRs("Src Name").value), True)(0), Windows.Forms.MouseButtons.None, 0, 0, 0))

                        scheduleRs.MoveNext()
                    Loop
                End If
            End If

            ' The recordset is closed only if it opened; the connection is closed either way.
            CloseReportDbObjects(connection, scheduleRs, True, isScheduleOpen)

        End If


        LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' For one enum object type, the host list of every node in reportTree is replaced by the names
    ''' of every node in hostTree. With 2 reports and 3 hosts, that leaves 6 rows. No error handler
    ''' is set, so database errors reach the caller. A backend that is neither MDB nor SQL leaves
    ''' isConnected False, and nothing is written.
    ''' </summary>
    Private Sub SaveHostSelections(ByRef reportTree As Object, ByRef hostTree As Object, ByRef enumObjectType As String)
        Dim isConnected As Boolean
        Dim reportIndex, hostIndex As Short
        Dim connection As Object = Nothing
        Dim hostsRs As Object = Nothing
        Dim isHostsOpen As Boolean
        Dim hostName As String
        Dim reportName As String = String.Empty
        isConnected = False
        isHostsOpen = False
        Dim tablePrefix As String = String.Empty
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            connection = CreateObject("ADODB.Connection")
            isConnected = OpenConnection(connection, _dataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
            isConnected = NTFSManagerCommon.mGlob.OpenDBConnectionEx(connection, _dataHandler.SingleSQLDbName("TempScheduleInfo"))
            tablePrefix = _dataHandler.GetTableResName("TempScheduleInfo")
        End If
        If isConnected Then
            For reportIndex = 0 To reportTree.Nodes.Count - 1
                reportName = reportTree.Nodes(reportIndex).name
                ' The report's old rows for this object type are deleted first, so saving replaces
                ' its list instead of appending to it; the delete returns no rows, hence
                ' adExecuteNoRecords.
                connection.Execute("Delete from [" & tablePrefix & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(reportName) & " and [Enum Object Type] = " & Quotes(enumObjectType), , mGlob.adExecuteNoRecords)
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    hostsRs = CreateObject("ADODB.Recordset")
                    ' The 1=2 condition matches no rows; the recordset only supplies the table's
                    ' columns so AddNew can insert into it.
                    isHostsOpen = OpenRecordSet(hostsRs, "Select * from tblHostsListForObjectEnum where 1=2", connection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                    isHostsOpen = OpenRecordsetEx(connection, hostsRs, "Select * from [" & tablePrefix & "tblHostsListForObjectEnum] where 1=2")
                End If
                If isHostsOpen Then
                    ' The Short indexes limit both loops to 32,767 nodes.
                    For hostIndex = 0 To hostTree.Nodes.Count - 1
                        Dim hostOnly As String = Nothing
                        hostName = hostTree.Nodes(hostIndex).Name
                        hostOnly = Mid$(hostName, VB.InStr(hostName, "\") + 1)

                        hostsRs.AddNew()
                        ' The full node name is stored as Host Name, and Update writes each row
                        ' before the next AddNew.
                        hostsRs("Host Name") = hostName
                        hostsRs("Report Name") = reportName
                        hostsRs("Enum Object Type") = enumObjectType
                        hostsRs.Update()
                    Next

                    If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        CloseRecordset(hostsRs, True)
                    Else
                        CloseRecordsetEx(hostsRs)
                    End If
                End If

                ' Called for each report node, so each one's saved host input option is reset.
                SaveReportHostInputOption(reportName, Nothing, True, Nothing, Nothing, Nothing)
            Next

            ' The connection is closed only after every report node has been processed, using the
            ' close routine that matches the backend.
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(connection)
            Else
                CloseDBConnectionEx(connection)
            End If
        End If

    End Sub
End Class
End Namespace
