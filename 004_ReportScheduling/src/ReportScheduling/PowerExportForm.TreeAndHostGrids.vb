' Builds the report-selection tree, restores its check marks from the saved schedule table,
' answers whether anything below the category headers is checked, and fills a one-column host grid
' for a report from the schedule data. Every database routine branches on
' ADConnectionManager.BackEndDatabase: the MDB path opens ADODB objects by file name, the SQL path
' opens through the Ex helpers with a table-name prefix, and each path closes its recordset before
' its connection with the matching helper. Tree checks are matched by node key, so
' PopulateReportTree has to run before LoadScheduledReportChecks. The grid loaders lock window
' repainting while they add rows and unlock it when done.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Friend Class PowerExportForm
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds tvwReports from scratch with two top-level category nodes, then fills each through
    ''' LoadCategoriesEx, passing True for the domain branch and False for the server branch.
    ''' </summary>
    Private Sub PopulateReportTree()
        Dim tNode As TreeNode

        Me.tvwReports.Nodes.Clear()
        ' The first argument is the node key used by Nodes.Find and Nodes.Item lookups; the second
        ' is the text the user sees.
        tNode = Me.tvwReports.Nodes.Add("Domains", "Domain Reports")
        Call LoadCategoriesEx(Me.tvwReports, tNode, True)
        tNode = Me.tvwReports.Nodes.Add("Servers Reports", "Server Reports")
        Call LoadCategoriesEx(Me.tvwReports, tNode, False)
        ' After expanding, the first root is scrolled into view and selected, so the tree always
        ' opens with the domain branch current.
        Me.tvwReports.ExpandAll()
        Me.tvwReports.Nodes.Item(0).EnsureVisible()
        tvwReports.SelectedNode = tvwReports.Nodes(0)
    End Sub

    ''' <summary>
    ''' Marks every report listed in tblScheduledReports as checked in tvwReports, so the tree shows
    ''' what is already scheduled; the optional argument is not read here.
    ''' </summary>
    Private Sub LoadScheduledReportChecks(Optional ByRef sLastReport As String = "unchecked")
        ' Any runtime error skips the failing statement and execution carries on with the next
        ' one, so a failed lookup or open does not abort the load.
        On Error Resume Next

        Dim adoCon, adoRs As Object
        Dim bln As Boolean
        Dim blnCon As Boolean
        Dim sTabResname As String
        Dim nodFound As TreeNode
        adoCon = Nothing
        adoRs = Nothing
        bln = False
        blnCon = False
        sTabResname = String.Empty

        ' Only the two known backends are handled; with any other value bln stays False and the
        ' tree is left unchanged.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            adoCon = CreateObject("ADODB.Connection")
            bln = OpenConnection(adoCon, GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
            bln = OpenDBConnectionEx(adoCon, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            sTabResname = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        ' The recordset is attempted only when the connection opened, and the connection is closed
        ' only in that case too.
        If bln = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                adoRs = CreateObject("ADODB.Recordset")
                blnCon = OpenRecordSet(adoRs, "Select * from tblScheduledReports", adoCon, _
                                       DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
                blnCon = OpenRecordsetEx(adoCon, adoRs, "Select * from [" & sTabResname & "tblScheduledReports]")
            End If
            If blnCon = True Then
                Do While Not adoRs.EOF
                    ' The stored "Report Name" is looked up as a node key across all descendants
                    ' (the True argument), and the first match is taken.
                    nodFound = tvwReports.Nodes.Find(adoRs("Report Name").Value, True)(0)
                    nodFound.Checked = True
                    ' Passing a synthetic click with no button runs the same check-handling code a
                    ' real user click would, keeping related nodes and controls in step with the
                    ' restored check.
                    ReportTreeNodeCheck(tvwReports, New TreeNodeMouseClickEventArgs(nodFound, MouseButtons.None, 0, 0, 0))
                    adoRs.MoveNext()
                Loop
                ' The close helper has to match the backend that opened the object: CloseRecordset
                ' for the MDB path, CloseRecordsetEx for SQL.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(adoRs, True)
                Else
                    CloseRecordsetEx(adoRs)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(adoCon)
            Else
                CloseDBConnectionEx(adoCon)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True as soon as any node not classed as a root by IsRootNode_Builtin is checked;
    ''' checked root headers are ignored, and an empty tree returns False.
    ''' </summary>
    Private Function HasCheckedBuiltinNode(ByRef tvw As TreeView) As Boolean
        Dim nod As TreeNode
        Dim blnRet As Boolean
        blnRet = False
        For Each nod In tvw.Nodes
            If IsRootNode_Builtin(nod.Text) = False Then
                If nod.Checked = True Then
                    blnRet = True
                    Exit For
                End If
            End If
            ' Descends depth-first through the root's subtree; the shared ByRef flag stops both
            ' the recursion and this loop at the first hit.
            Call FindCheckedBuiltinNodes(nod, blnRet)
            If blnRet = True Then Exit For
        Next
        HasCheckedBuiltinNode = blnRet
    End Function

    ''' <summary>
    ''' Same search as HasCheckedBuiltinNode, but it uses IsRootNode to decide which nodes count as
    ''' headers, so the two can disagree on the same tree.
    ''' </summary>
    Private Function HasCheckedNode(ByRef tvw As TreeView) As Boolean
        Dim nod As TreeNode
        Dim blnRet As Boolean
        blnRet = False
        For Each nod In tvw.Nodes
            If IsRootNode(nod.Text) = False Then
                If nod.Checked = True Then
                    blnRet = True
                    Exit For
                End If
            End If
            Call FindCheckedNodes(nod, blnRet)
            If blnRet = True Then Exit For
        Next
        HasCheckedNode = blnRet
    End Function

    ''' <summary>
    ''' Recursive helper: the caller must pass the flag as False, and once it turns True each level
    ''' exits its loop, so the search unwinds without visiting further nodes.
    ''' </summary>
    Private Sub FindCheckedNodes(ByVal tNode As TreeNode, ByRef blnChildExists As Boolean)
        Dim nod As TreeNode
        If IsRootNode(tNode.Text) = False Then
            If tNode.Checked = True Then
                blnChildExists = True
                Exit Sub
            End If
        End If
        For Each nod In tNode.Nodes
            Call FindCheckedNodes(nod, blnChildExists)
            If blnChildExists = True Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' Mirror of FindCheckedNodes that skips headers by IsRootNode_Builtin instead of IsRootNode.
    ''' </summary>
    Private Sub FindCheckedBuiltinNodes(ByVal tNode As TreeNode, ByRef blnChildExists As Boolean)
        Dim nod As TreeNode
        If IsRootNode_Builtin(tNode.Text) = False Then
            If tNode.Checked = True Then
                blnChildExists = True
                Exit Sub
            End If
        End If
        For Each nod In tNode.Nodes
            Call FindCheckedBuiltinNodes(nod, blnChildExists)
            If blnChildExists = True Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' Checks tNode, its children and grandchildren, plus following siblings of tNode with their
    ''' children and grandchildren, for a checked node; deeper levels are never read, so any
    ''' intLevel of 2 or more behaves like 2.
    ''' </summary>
    Private Function HasCheckedWithinDepth(ByVal tNode As TreeNode, Optional ByVal intLevel As Short = 3) As Boolean
        Dim blnReturn As Boolean
        Dim oChildNode As TreeNode
        Dim tNodes As TreeNode
        Dim tCurrent As TreeNode = tNode
        ' A checked starting node returns at once; it is the only node whose own check is read
        ' before its children.
        If tCurrent.Checked = True Then
            HasCheckedWithinDepth = True
            Exit Function
        End If
        blnReturn = False
        ' With intLevel 1 the loop runs once: only tNode's direct children are read and siblings
        ' are skipped; with intLevel 0 no child is read and the result is False.
        Do Until tCurrent Is Nothing Or blnReturn = True
            ' For a sibling that has children, only those children and grandchildren are examined
            ' here, not the sibling's own check.
            If tCurrent.GetNodeCount(False) > 0 And intLevel >= 1 Then
                tNodes = tCurrent.FirstNode
                Do Until tNodes Is Nothing Or blnReturn = True
                    blnReturn = tNodes.Checked
                    ' Grandchildren are scanned only when the child itself is unchecked, has
                    ' children and intLevel is at least 2; otherwise the child's own state stands.
                    If blnReturn = False And tNodes.GetNodeCount(False) > 0 And intLevel >= 2 Then
                        oChildNode = tNodes.FirstNode
                        Do Until oChildNode Is Nothing Or blnReturn = True
                            blnReturn = oChildNode.Checked
                            oChildNode = oChildNode.NextNode
                        Loop
                    Else
                        blnReturn = tNodes.Checked
                    End If
                    tNodes = tNodes.NextNode
                Loop
            Else
                ' A node with no children, or when intLevel is below 1, is judged on its own check
                ' alone.
                blnReturn = tCurrent.Checked
            End If
            ' Walking on to NextNode is what brings the siblings of the starting node into the
            ' search.
            If intLevel >= 2 Then
                tCurrent = tCurrent.NextNode
            Else
                Exit Do
            End If
        Loop
        HasCheckedWithinDepth = blnReturn
    End Function

    ''' <summary>
    ''' Resets the grid to a single column and sets its header: the criteria text when one is given,
    ''' otherwise "Domain Name" or "Server Name" chosen by the flag.
    ''' </summary>
    Private Sub SetupGridColumns(ByRef dgd As Object, ByRef blnisDomain As Boolean, Optional ByRef sCriteria As String = "")
        With dgd
            ' Dropping to zero columns first discards whatever column layout a previous load left
            ' before the single new column is made.
            .ColumnCount = 0
            .ColumnCount = 1
            If ISEmpty(sCriteria) = True Then
                If blnisDomain = True Then
                    .Columns(0).HeaderText = "Domain Name"
                Else
                    .Columns(0).HeaderText = "Server Name"
                End If
            Else
                .Columns(0).HeaderText = sCriteria
            End If
        End With
    End Sub

    ''' <summary>
    ''' Lists the domains scheduled for the report's tab, one per row under a "Domain Name" header,
    ''' adding the scan-type label when scheduling is enabled.
    ''' </summary>
    Private Sub LoadDomainScanRows(ByRef dgd As DataGridView, _
                                   ByRef sDisplayTabName As String, _
                                   ByRef blnisScheduleEnabled As Boolean)
        Dim Val As Boolean
        Dim adoConnection As Object
        Dim adoRecordset As Object
        Dim blnOpen As Boolean
        Dim blnRs As Boolean
        Dim iScan As Short
        Dim sDomName As String, sQuery As String
        Dim sTabName As String
        Dim sTabResName As String
        adoConnection = Nothing
        adoRecordset = Nothing
        blnOpen = False
        blnRs = False
        Cursor.Current = Cursors.WaitCursor
        ' Repainting of the grid is suppressed while rows are added one by one and released by
        ' LockWindowUpdate(0) at the end; an error here goes to the caller's handler, which also
        ' unlocks.
        Call LockWindowUpdate(dgd.Handle.ToInt32)

        SetupGridColumns(dgd, True)

        ' The name passed in is translated to the internal tab name, and that internal name is
        ' what the STab column is matched against.
        sTabName = GetInternalTabNameFromDisplayTabName(sDisplayTabName)

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            adoConnection = CreateObject("ADODB.Connection")
            sQuery = "Select * from tblSchedules where [STab] = " & Quotes(sTabName)
            blnOpen = OpenConnection(adoConnection, GObj_DataHandler.DbName("TempScheduleInfo"))
            If blnOpen = True Then
                adoRecordset = CreateObject("ADODB.Recordset")
                blnRs = OpenRecordSet(adoRecordset, sQuery, adoConnection, _
                                        DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
            sTabResName = String.Empty
            sTabResName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
            blnOpen = OpenDBConnectionEx(adoConnection, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            sQuery = "Select * from [" & sTabResName & "tblSchedules] where [STab] = " & Quotes(sTabName)
            If blnOpen = True Then
                blnRs = OpenRecordsetEx(adoConnection, adoRecordset, sQuery)
            End If
        End If
        If blnOpen = True Then
            If blnRs = True Then
                ' EOF is captured before the loop, so Val is True only when the query opened and
                ' returned no rows; if the open failed, Val stays False and no placeholder is
                ' added.
                Val = adoRecordset.EOF
                Do While Not adoRecordset.EOF
                    If blnisScheduleEnabled = True Then
                        sDomName = adoRecordset("Src Name").Value
                        ' The scan option is looked up per domain for this tab; 0 picks
                        ' FullScanLabel and any other value picks RestrictedScanLabel.
                        iScan = GetDomainScanOption(sDomName, sTabName, "", True)
                        ' Rows whose tab is "Domains-Trust" keep the bare domain name; for
                        ' example, a source "CORP" with option 0 on another tab shows as "CORP "
                        ' followed by FullScanLabel.
                        If adoRecordset("STab").Value <> "Domains-Trust" Then
                            sDomName = sDomName & " " & IIf(iScan = 0, FullScanLabel, RestrictedScanLabel)
                        End If
                        ' Rows are appended by raising RowCount by one and writing column 0 of the
                        ' new last row.
                        dgd.RowCount = dgd.RowCount + 1
                        dgd.Rows.Item(dgd.RowCount - 1).Cells(0).Value = sDomName
                    Else
                        dgd.RowCount = dgd.RowCount + 1
                        dgd.Rows.Item(dgd.RowCount - 1).Cells(0).Value = adoRecordset("Src Name").Value
                    End If
                    adoRecordset.MoveNext()
                Loop
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(adoRecordset, True)
                Else
                    CloseRecordsetEx(adoRecordset)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(adoConnection)
            Else
                CloseDBConnectionEx(adoConnection)
            End If
        End If
        ' The placeholder row tells the user that the schedule holds no domains for this tab.
        If Val = True Then
            dgd.RowCount = dgd.RowCount + 1
            dgd.Rows.Item(dgd.RowCount - 1).Cells(0).Value = "No Domain Selected"
        End If
        Call LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Chooses how the host grid is filled from the tab's host-input option: network input loads
    ''' the domain or server list by eHostType, scan-profile input shows the applied profile name,
    ''' and any other option leaves the grid untouched.
    ''' </summary>
    Private Sub LoadSelectedHostsForReport(ByRef dgd As Object, _
                                           ByRef sDisplayTabName As String, _
                                           ByRef blnisScheduleEnabled As Boolean, _
                                           ByRef eHostType As NTFSManagerCommon.ReportHostTypeEnum)
        Dim eHostInputType As NTFSManagerCommon.ScanProfileTypeEnum
        On Error GoTo err_trap
        Dim sInternalTabName, sTableQualifier As String
        sInternalTabName = ""
        sTableQualifier = ""
        Cursor.Current = Cursors.WaitCursor
        Call LockWindowUpdate(dgd.Handle.ToInt32)

        sInternalTabName = GetInternalTabNameFromDisplayTabName(sDisplayTabName)

        ' The table qualifier given here is what AddAppliedProfileRow later shows as the applied
        ' profile name, and eHostInputType is passed on to it as well.
        Dim iHostInputType As Short = GetReportHostInputOption(sInternalTabName, _
                                                                String.Empty, True, sTableQualifier, eHostInputType)

        Select Case iHostInputType
            Case NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork
                If eHostType = NTFSManagerCommon.ReportHostTypeEnum.ReportHostTypeDomain Then
                    Call LoadDomainScanRows(dgd, sInternalTabName, blnisScheduleEnabled)
                ElseIf eHostType = NTFSManagerCommon.ReportHostTypeEnum.ReportHostTypeComputer Then
                    Call LoadServerRows(dgd, sInternalTabName, blnisScheduleEnabled)
                End If

            ' Profile-based input has no per-host rows, so the grid holds one row naming the
            ' profile.
            Case NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromScanProfile
                Call AddAppliedProfileRow(dgd, sInternalTabName, blnisScheduleEnabled, sTableQualifier, eHostInputType)

        End Select
errLabel:
        Call LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
        Exit Sub
' Errors raised here or in the loaders called above are logged, then execution resumes at errLabel
' so repainting and the cursor are always restored.
err_trap:
        Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "PrepareLoadSelectedHostsForReport")
        Resume errLabel
    End Sub


    ''' <summary>
    ''' Shows one row under the header "Applied Scan Profile" whose value is the table qualifier;
    ''' the remaining arguments are not read.
    ''' </summary>
    Private Sub AddAppliedProfileRow(ByRef dgd As Object, _
                                     ByRef sDisplayTabName As String, _
                                     ByRef blnisScheduleEnabled As Boolean, _
                                     ByRef sTableQualifier As String, _
                                     ByRef eHostInputType As NTFSManagerCommon.ScanProfileTypeEnum)

        Dim adoCon As Object = Nothing
        Dim adoRs As Object = Nothing
        Cursor.Current = Cursors.WaitCursor
        Call LockWindowUpdate(dgd.Handle.ToInt32)

        ' Passing criteria text makes SetupGridColumns use it as the header, so the blnisDomain
        ' flag has no effect here.
        Call SetupGridColumns(dgd, False, "Applied Scan Profile")

        dgd.RowCount = dgd.RowCount + 1
        dgd.Rows(dgd.RowCount - 1).Cells(0).Value = sTableQualifier


        Call LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Lists the scheduled servers for a tab under a "Server Name" header; unlike
    ''' LoadDomainScanRows, the tab name is matched as given, without translation.
    ''' </summary>
    Private Sub LoadServerRows(ByRef dgd As Object, _
                               ByRef sDisplayTabName As String, _
                               ByRef blnisScheduleEnabled As Boolean)
        Dim bln As Boolean
        Dim adoConnection As Object
        Dim adoRecordset As Object
        Dim blnOpen As Boolean
        Dim blnRs As Boolean
        Dim sCompName, sQuery As String
        adoConnection = Nothing
        adoRecordset = Nothing
        blnOpen = False
        blnRs = False
        Cursor.Current = Cursors.WaitCursor
        Call LockWindowUpdate(dgd.Handle.ToInt32)

        Call SetupGridColumns(dgd, False)

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            adoConnection = CreateObject("ADODB.Connection")
            blnOpen = OpenConnection(adoConnection, GObj_DataHandler.DbName("TempScheduleInfo"))
            ' The tab name is quoted by Quotes and compared against STab; only rows scheduled for
            ' that tab are returned.
            sQuery = "Select * from tblSchedules where [STab] = " & Quotes(sDisplayTabName)
            If blnOpen = True Then
                adoRecordset = CreateObject("ADODB.Recordset")
                blnRs = OpenRecordSet(adoRecordset, sQuery, adoConnection, _
                                      DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
            blnOpen = OpenDBConnectionEx(adoConnection, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            sQuery = "Select * from [" & GObj_DataHandler.GetTableResName("TempScheduleInfo") & _
                           "tblSchedules] where [STab] = " & Quotes(sDisplayTabName)
            If blnOpen = True Then
                blnRs = OpenRecordsetEx(adoConnection, adoRecordset, sQuery)
            End If
        End If

        If blnOpen = True Then
            If blnRs = True Then
                bln = adoRecordset.EOF
                Do While Not adoRecordset.EOF
                    sCompName = adoRecordset("Src Name").Value
                    ' The stored source name loses its first character before display; for
                    ' example, "XSRV01" becomes "SRV01", and a one-character name becomes an empty
                    ' string.
                    sCompName = Mid(sCompName, 2)
                    dgd.RowCount = dgd.RowCount + 1
                    dgd.Rows(dgd.RowCount - 1).Cells(0).Value = sCompName
                    adoRecordset.MoveNext()
                Loop
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(adoRecordset, True)
                Else
                    CloseRecordsetEx(adoRecordset)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(adoConnection)
            Else
                CloseDBConnectionEx(adoConnection)
            End If
        End If
        ' As with domains, the placeholder appears only when the recordset opened and was empty.
        If bln = True Then
            dgd.RowCount = dgd.RowCount + 1
            dgd.Rows(dgd.RowCount - 1).Cells(0).Value = "No Server Selected"
        End If
        Call LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' CheckedChanged fires on both check and uncheck, so the state is tested and the controls
    ''' change only when the option becomes checked.
    ''' </summary>
    Private Sub OnReportCheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptThe.CheckedChanged
        ' Choosing this option switches the schedule from a day of the month to a weekday in a
        ' given week: the month-day control is disabled while the day and week combos are enabled
        ' and given the normal window background.
        If eventSender.Checked Then
            UpdateScheduleText()
            Me.UDMonthDay.Enabled = False
            Me.cboday.Enabled = True
            Me.cboday.BackColor = System.Drawing.SystemColors.Window
            Me.WeekComboBox.Enabled = True
            Me.WeekComboBox.BackColor = System.Drawing.SystemColors.Window
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking a criteria node resets the description text, and for a leaf node it opens
    ''' the settings just as clicking cmdCriteriaSettings would; nodes with children only get the
    ''' text reset.
    ''' </summary>
    Private Sub OnCriteriaSelectionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tvwCriteriaSettings.DoubleClick
        If tvwCriteriaSettings.SelectedNode IsNot Nothing Then
            Me.txtCriteriaDesc.Text = "Not Applicable"
            If tvwCriteriaSettings.SelectedNode.GetNodeCount(False) = 0 Then
                OnCriteriaSettingsClicked(cmdCriteriaSettings, New System.EventArgs())
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts the mouse-down button into the VB6 button code and records whether it was a right
    ''' click.
    ''' </summary>
    Private Sub OnReportTreeMouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwCriteriaSettings.MouseDown
        ' MouseButtons values are single bits from &H100000 upward, so integer division gives 1
        ' for left, 2 for right and 4 for middle.
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim Y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        ' Each press overwrites the flag: it becomes True for a right click and False for any
        ' other button.
        _hasUnsavedChanges = (Button = VB6.MouseButtonConstants.RightButton)
    End Sub
End Class
End Namespace
