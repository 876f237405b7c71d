' Rebuilds and saves host selections on the form's enterprise tree from schedule tables in the
' "TempScheduleInfo" database. For the MDB back end the tables are reached through a fresh ADODB
' connection. Otherwise the extended connection helpers are used, and table names carry a resolved
' prefix. The two loading routines read tblSchedules rows whose STab matches the chosen view and
' replay them as checks on tvwEnterprise, passing each checked node to OnNodeMouseClick as if the
' user had clicked it. The saving routine works in the reverse direction, rewriting per-report
' host lists for one enumeration object type. Each routine opens and closes its own connection.
Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Class ShareSelectionForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' For each schedule row of the view, checks either the whole domain or its individual hosts,
    ''' depending on the domain's scan option. With selectNodes False, every row is checked by its
    ''' source name. treeObject is only searched during the host lookup; the check toggles and click
    ''' replays act on tvwEnterprise.
    ''' </summary>
    Private Sub LoadDomainHostChecks(ByRef treeObject As Object, ByVal viewName As String, ByVal selectNodes As Boolean) 'TreeView, SelectedView Name,Select

        ' Any runtime error resumes at the next statement, so a failed open or lookup skips only
        ' that step and the routine still reaches the redraw unlock and cursor reset at the end.
        On Error Resume Next

        Dim connected As Boolean
        Dim scanOption As Short
        Dim connection As Object = Nothing
        Dim schedules As Object = Nothing
        Dim hosts As Object = Nothing
        Dim schedulesOpened As Boolean
        Dim hostsOpened As Boolean
        Dim node As TreeNode = Nothing

        connected = False
        schedulesOpened = False
        hostsOpened = False
        Dim nodeKey As String
        Dim sql As String
        Dim tablePrefix As String = String.Empty

        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' Suspends repainting of the form window while many nodes change; LockWindowUpdate(0) at
        ' the end releases it.
        mGlob.LockWindowUpdate(Handle.ToInt32)

        ' The MDB branch opens the database by name and leaves tablePrefix empty; the other branch
        ' gets its connection from the helper and prefixes every table name with the resolved
        ' resource name.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            connection = CreateObject("ADODB.Connection")
            connected = mGlob.OpenConnection(connection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        Else
            connected = mGlob.OpenDBConnectionEx(connection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            tablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        If connected Then
            ' viewName passes through mGlob.Quotes before it is placed in the SQL text.
            sql = "Select * from [" & tablePrefix & "tblSchedules] where [STab] = " & mGlob.Quotes(viewName)
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                schedules = CreateObject("ADODB.Recordset")
                schedulesOpened = mGlob.OpenRecordSet(schedules, sql, connection, DomainTreeHelpers.CursorType.adOpenDynamic, DomainTreeHelpers.LockType.adLockPessimistic)
            Else
                schedulesOpened = mGlob.OpenRecordsetEx(connection, schedules, sql)
            End If
            If schedulesOpened Then
                ' Cleared before any node below is checked or replayed.
                _isApplying = False
                If Not schedules.EOF Then
                    If selectNodes Then

                        While (schedules.EOF = False)
                            ' Asks, per domain named in Src Name, whether this view scans the
                            ' whole domain. SCAN_OPTION_ALL checks the domain node itself; any
                            ' other option falls through to checking the domain's hosts one by
                            ' one.
                            scanOption = DomainTreeHelpers.GetDomainScanOption(schedules("Src Name").value, viewName, "", True)
                            Select Case scanOption
                                Case NTFSManagerCommon.ScanOptionEnum.SCAN_OPTION_ALL
                                    SelectNodeByText(schedules("Src Name").value, True)
                                Case Else
                                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                        hosts = CreateObject("ADODB.Recordset")
                                        ' Hosts come from tblDomainSummaryHostsList on the same
                                        ' connection, filtered by the schedule row's domain name.
                                        hostsOpened = mGlob.OpenRecordSet(hosts, "Select [Domain Name], [Host Name] from tblDomainSummaryHostsList where [Domain Name] = " & mGlob.Quotes(schedules("Src Name").value), connection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
                                    Else
                                        hostsOpened = mGlob.OpenRecordsetEx(connection, hosts, "Select [Domain Name], [Host Name] from [" & tablePrefix & "tblDomainSummaryHostsList] where [Domain Name] = " & mGlob.Quotes(schedules("Src Name").value))
                                    End If

                                    If hostsOpened Then
                                        While (hosts.EOF = False)
                                            ' Builds a host node key, e.g. domain "CORP" and host
                                            ' "PC1" give "DCORP\PC1".
                                            nodeKey = "D" & hosts("Domain Name").value & "\" & hosts("Host Name").value
                                            node = Nothing
                                            ' Nodes.Find returns an array. When that array is
                                            ' empty, indexing (0) raises an error that On Error
                                            ' Resume Next passes over, so node stays Nothing.
                                            node = treeObject.Nodes.Find(nodeKey, True)(0)
                                            ' A found node is cleared first, so when treeObject is
                                            ' tvwEnterprise the toggle below always leaves it
                                            ' checked. When the node is missing, SelectNodeByText
                                            ' runs on its domain before tvwEnterprise is searched
                                            ' again for the same key.
                                            If Not node Is Nothing Then
                                                node.Checked = False
                                            Else
                                                SelectNodeByText(hosts("Domain Name").value, False)
                                            End If
                                            ' Inverts the host's check state in tvwEnterprise;
                                            ' each Find on the same key returns the same first
                                            ' match.
                                            tvwEnterprise.Nodes.Find(nodeKey, True)(0).Checked = IIf(Not tvwEnterprise.Nodes.Find(nodeKey, True)(0).Checked, True, False)
                                            ' Replays a click with no mouse button so the form's
                                            ' own click handler runs for the node just toggled.
                                            OnNodeMouseClick(tvwEnterprise, New TreeNodeMouseClickEventArgs(tvwEnterprise.Nodes.Find(nodeKey, True)(0), MouseButtons.None, 0, 0, 0))
                                            hosts.MoveNext()
                                        End While
                                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                            mGlob.CloseRecordset(hosts, True)
                                        Else
                                            mGlob.CloseRecordsetEx(hosts)
                                        End If
                                    End If
                            End Select
                            schedules.MoveNext()
                        End While
                    Else
                        ' Without selectNodes there is no scan-option check or host lookup; each
                        ' row's Src Name is checked by text.
                        While (schedules.EOF = False)
                            SelectNodeByText(schedules("Src Name").value, True)
                            schedules.MoveNext()
                        End While
                    End If
                End If
                ' Reached whether or not the schedule had rows, so the recordset and connection
                ' are always closed once opened.
                mGlob.CloseRecordset(schedules, True)
            End If
            mGlob.CloseConnection(connection)
        End If

        ' Always reached, because errors above resume rather than leave the routine.
        mGlob.LockWindowUpdate(0)
        Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Replays saved selections where each Src Name is a full host key of the form
    ''' "D&lt;domain&gt;\&lt;host&gt;". The exact node is checked in tvwEnterprise, with no
    ''' scan-option branching.
    ''' </summary>
    Private Sub RestoreScheduledHostSelection(ByRef treeObject As Object, ByRef viewName As String, ByRef selectNodes As Boolean) 'TreeView object, SelectedView

        ' Errors resume at the next statement, so a failed step for one row does not stop the
        ' remaining rows.
        On Error Resume Next

        Dim connected As Boolean
        Dim connection As Object = Nothing
        Dim schedules As Object = Nothing
        Dim opened As Boolean
        Dim node As TreeNode = Nothing

        connected = False
        opened = False
        Dim sql As String
        Dim tablePrefix As String = String.Empty
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        mGlob.LockWindowUpdate(Handle.ToInt32)

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            connection = CreateObject("ADODB.Connection")
            connected = mGlob.OpenConnection(connection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        Else
            connected = mGlob.OpenDBConnectionEx(connection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            tablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        If connected Then

            sql = "Select * from [" & tablePrefix & "tblSchedules] where [STab] = " & mGlob.Quotes(viewName)
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                schedules = CreateObject("ADODB.Recordset")
                opened = mGlob.OpenRecordSet(schedules, sql, connection, DomainTreeHelpers.CursorType.adOpenDynamic, DomainTreeHelpers.LockType.adLockPessimistic)
            Else
                opened = mGlob.OpenRecordsetEx(connection, schedules, sql)
            End If

            If opened Then
                _isApplying = False

                Dim domainName As String
                If Not schedules.EOF Then
                    While (schedules.EOF = False)
                        If Not node Is Nothing Then
                            node.ImageKey = "unchecked"
                            node.SelectedImageKey = "unchecked"
                        Else
                            ' Takes the text between the leading "D" and the first backslash. For
                            ' "DCORP\PC1", InStr gives 6, so Mid starts at 2 and takes 4
                            ' characters, yielding "CORP". A key with no backslash gives a
                            ' negative length; that raises an error, which is skipped, and
                            ' domainName keeps its previous value.
                            domainName = Mid(schedules("Src Name").value, 2, InStr(schedules("Src Name").value, "\") - 2)
                            SelectNodeByText(domainName, False)
                        End If
                        ' Looks the node up by the trimmed "Src Name", so stored keys may carry
                        ' surrounding spaces. The node is set checked, not toggled, so a host that
                        ' is already checked stays checked.
                        tvwEnterprise.Nodes.Find(Trim(schedules("Src Name").value), True)(0).Checked = True
                        ' Uses the same trimmed key as the line above, so the simulated click
                        ' targets the node just checked.
                        OnNodeMouseClick(tvwEnterprise, New TreeNodeMouseClickEventArgs(tvwEnterprise.Nodes.Find(Trim(schedules("Src Name").value), True)(0), MouseButtons.None, 0, 0, 0)) 'Treeview Node (Node) Selected View
                        schedules.MoveNext()
                    End While
                End If
                ' Closes with the helper that matches the back end that opened the recordset.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(schedules, True)
                Else
                    mGlob.CloseRecordsetEx(schedules)
                End If
            End If
            ' The connection is closed by the same back-end-specific helper family that opened it.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(connection)
            Else
                mGlob.CloseDBConnectionEx(connection)
            End If
        End If

        mGlob.LockWindowUpdate(0)
        Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' For every report node in reportTree, replaces that report's stored host list for
    ''' enumObjectType with the Name of each node in hostTree. It then records the network as the
    ''' report's host source. This routine has no error trap, so a failing ADO call raises to the
    ''' caller.
    ''' </summary>
    Private Sub SaveHostObjectEnum(ByRef reportTree As Object, ByRef hostTree As Object, ByRef enumObjectType As String)

        Dim connected As Boolean
        Dim reportIndex, hostIndex As Short
        Dim connection As Object = Nothing
        Dim hosts As Object = Nothing
        Dim opened As Boolean
        Dim hostName As String
        Dim reportName As String = String.Empty

        connected = False
        opened = False
        Dim tablePrefix As String = String.Empty
        ' Only the MDB and SQL back ends are handled. Any other back end leaves connected False,
        ' and nothing is written.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            connection = CreateObject("ADODB.Connection")
            connected = mGlob.OpenConnection(connection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            connected = mGlob.OpenDBConnectionEx(connection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            tablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        If connected Then
            For reportIndex = 0 To reportTree.Nodes.Count - 1

                reportName = reportTree.Nodes(reportIndex).name
                ' Old rows for this report and type are deleted first, so repeated saves replace
                ' the list instead of adding duplicates. Rows for other object types are kept.
                connection.Execute("Delete from [" & tablePrefix & "tblHostsListForObjectEnum] where [Report Name] = " & mGlob.Quotes(reportName) & " and [Enum Object Type] = " & mGlob.Quotes(enumObjectType), , mGlob.adExecuteNoRecords)
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    hosts = CreateObject("ADODB.Recordset")
                    ' The 1=2 filter matches no rows, which gives an empty updatable recordset
                    ' used only for AddNew with the table's columns.
                    opened = mGlob.OpenRecordSet(hosts, "Select * from tblHostsListForObjectEnum where 1=2", connection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    opened = mGlob.OpenRecordsetEx(connection, hosts, "Select * from [" & tablePrefix & "tblHostsListForObjectEnum] where 1=2")
                End If
                If opened Then
                    ' Writes one row per host node per report. For example, 3 reports and 4 hosts
                    ' give 12 rows. Each row stores the node's full Name, domain part included, as
                    ' Host Name.
                    For hostIndex = 0 To hostTree.Nodes.Count - 1
                        hostName = hostTree.Nodes(hostIndex).Name
                        Dim hostOnly As String = Mid(hostName, InStr(hostName, "\") + 1)
                        hosts.AddNew()
                        hosts("Host Name") = hostName
                        hosts("Report Name") = reportName
                        hosts("Enum Object Type") = enumObjectType
                        hosts.Update()
                    Next
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(hosts, True)
                    Else
                        mGlob.CloseRecordsetEx(hosts)
                    End If
                End If
                ' Marks the network as this report's host source.
                Call DomainTreeHelpers.SaveReportHostInputOption(reportName, CType(Nothing, String), True, NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork, Nothing, CType(CType(Nothing, String), NTFSManagerCommon.ScanProfileTypeEnum))
            Next
            ' Closed once, after all reports are written, by the helper that matches the back end.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(connection)
            Else
                mGlob.CloseDBConnectionEx(connection)
            End If
        End If
    End Sub
End Class
End Namespace
