' Loads saved report selections from the TempScheduleInfo database into the reports tree, answers
' whether any non-root node in a report tree is checked, and fills the domain and server grids
' with the hosts scheduled for a report tab. A click on a node in the domain or server tree calls
' LoadSelectedHosts. That method asks GetReportHostInputOption how hosts were chosen, then either
' lists the rows of tblSchedules or shows a single applied-profile row. The mouse-down handlers of
' three trees all write one shared _isDirty flag, which is True only after a right-button press.
' The node-click and double-click handlers check that flag, so a right-click on any of those trees
' blocks them until the next mouse-down. Every grid fill sets a wait cursor and locks window
' redraw, and puts both back at the end.
Option Strict Off
Option Explicit On


Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Added after a built-in domain name: scan option 0 gets FullScanLabel, and any other value
    ''' gets RestrictedScanLabel.
    ''' </summary>
    Private Const FullScanLabel As String = "[Full Scan]"
    Private Const RestrictedScanLabel As String = "[Restricted Scan]"

    ''' <summary>
    ''' Checks the tree node whose key matches each "Report Name" in tblScheduledReports. On Error
    ''' Resume Next lets one missing or bad row be skipped without stopping the loop.
    ''' </summary>
    Private Sub LoadScheduledReports(Optional ByRef pstrMsgUnChecked As String = "unchecked")
        On Error Resume Next
        Dim lobjConn As Object
        Dim lobjRecordSetTmp As Object
        Dim node As System.Windows.Forms.TreeNode

        lobjConn = CreateObject("ADODB.Connection")
        If OpenConnection(lobjConn, GObj_DataHandler.DbName("TempScheduleInfo")) Then
            lobjRecordSetTmp = CreateObject("ADODB.Recordset")
            If OpenRecordSet(lobjRecordSetTmp, "Select * from tblScheduledReports", lobjConn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) Then
                Do While Not lobjRecordSetTmp.EOF
                    ' Nodes.Find returns an empty array when no key matches, so the (0) index on
                    ' the next line raises an error and is skipped. Clearing node first keeps the
                    ' previous row's node from being checked and clicked a second time.
                    node = Nothing
                    node = tvwReports.Nodes.Find(lobjRecordSetTmp("Report Name").Value, True)(0)
                    If node IsNot Nothing Then
                        node.Checked = True
                        ' Calls the tree's click handler with a synthetic event, so each node
                        ' checked here is treated as if the user had clicked it.
                        OnTreeViewMouseClick(Me.tvwReports, New System.Windows.Forms.TreeNodeMouseClickEventArgs(node, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                    End If
                    lobjRecordSetTmp.MoveNext()
                Loop

                ' The recordset is closed before its connection, and only when it actually opened.
                CloseRecordset(lobjRecordSetTmp, True)
            End If

            CloseConnection(lobjConn)
        End If


    End Sub
    ''' <summary>
    ''' Returns True as soon as any node that IsRootNode_Builtin does not exclude is checked, at any
    ''' depth. An empty tree returns False. The function's own name is passed ByRef to the recursive
    ''' helper, so the helper sets the return value directly.
    ''' </summary>
    Private Function HasCheckedNodeExcludingBuiltin(ByRef tvwRepTree As System.Windows.Forms.TreeView) As Boolean
        Dim node As System.Windows.Forms.TreeNode

        For Each node In tvwRepTree.Nodes
            If Not IsRootNode_Builtin(node.Text) Then
                If node.Checked Then
                    HasCheckedNodeExcludingBuiltin = True
                    Exit For
                End If
            End If

            ' Also re-tests the top-level node itself, which gives the same answer as the test
            ' above, and then searches its whole subtree.
            Call FindCheckedNodeExcludingBuiltin(node, HasCheckedNodeExcludingBuiltin)
            If HasCheckedNodeExcludingBuiltin Then Exit For
        Next

    End Function

    ''' <summary>
    ''' Same search as HasCheckedNodeExcludingBuiltin, but nodes that IsRootNode accepts are skipped
    ''' instead. Root nodes still have their children searched.
    ''' </summary>
    Private Function HasCheckedNode(ByRef tvwRepTree As System.Windows.Forms.TreeView) As Boolean
        Dim node As System.Windows.Forms.TreeNode

        For Each node In tvwRepTree.Nodes
            If Not IsRootNode(node.Text) Then
                If node.Checked Then
                    HasCheckedNode = True
                    Exit For
                End If
            End If

            Call FindCheckedNode(node, HasCheckedNode)
            If HasCheckedNode Then Exit For
        Next

    End Function

    ''' <summary>
    ''' Depth-first search that sets SomeNodeSelected to True at the first checked node that is not
    ''' a root. It never sets the flag back to False, so the caller must pass in False. Every
    ''' sibling loop stops as soon as the flag turns True.
    ''' </summary>
    Private Sub FindCheckedNode(ByVal RepTreeNode As System.Windows.Forms.TreeNode, ByRef SomeNodeSelected As Boolean)
        Dim ChildNode As System.Windows.Forms.TreeNode

        If Not IsRootNode(RepTreeNode.Text) Then
            If RepTreeNode.Checked Then
                SomeNodeSelected = True
                Exit Sub
            End If
        End If

        For Each ChildNode In RepTreeNode.Nodes
            FindCheckedNode(ChildNode, SomeNodeSelected)
            If SomeNodeSelected Then
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Same as FindCheckedNode, except IsRootNode_Builtin decides which nodes are skipped.
    ''' </summary>
    Private Sub FindCheckedNodeExcludingBuiltin(ByVal RepTreeNode As System.Windows.Forms.TreeNode, ByRef SomeNodeSelected As Boolean)
        Dim ChildNode As System.Windows.Forms.TreeNode

        If Not IsRootNode_Builtin(RepTreeNode.Text) Then
            If RepTreeNode.Checked Then
                SomeNodeSelected = True
                Exit Sub
            End If
        End If

        For Each ChildNode In RepTreeNode.Nodes
            FindCheckedNodeExcludingBuiltin(ChildNode, SomeNodeSelected)
            If SomeNodeSelected Then Exit For
        Next

    End Sub

    ''' <summary>
    ''' Looks only a fixed number of levels deep. It tests the start node, then its children, and
    ''' its grandchildren when levels &gt;= 2. With levels &gt;= 2 it also walks the start node's
    ''' later siblings and tests each of them and their children and grandchildren the same way.
    ''' Nothing below grandchildren is examined, so any value of 2 or more, including the default 3,
    ''' behaves like 2. Example: with levels = 1, only the start node and its direct children are
    ''' tested, and the loop exits after one pass.
    ''' </summary>
    Private Function HasCheckedNodeWithinDepth(ByVal RepTreeNode As System.Windows.Forms.TreeNode, Optional ByVal levels As Short = 3) As Boolean
        Dim returnValue As Boolean
        Dim ChildNode1 As System.Windows.Forms.TreeNode
        Dim xNode As System.Windows.Forms.TreeNode = RepTreeNode
        Dim ChildNode As System.Windows.Forms.TreeNode
        If xNode.Checked Then
            HasCheckedNodeWithinDepth = True
            Exit Function
        Else
            returnValue = False

            Do While (xNode IsNot Nothing) And (Not returnValue)
                If xNode.GetNodeCount(False) > 0 And levels >= 1 Then
                    ChildNode = xNode.FirstNode
                    Do While (ChildNode IsNot Nothing) And (Not returnValue)
                        returnValue = ChildNode.Checked
                        If Not returnValue And ChildNode.GetNodeCount(False) > 0 And levels >= 2 Then
                            ChildNode1 = ChildNode.FirstNode
                            Do While (ChildNode1 IsNot Nothing) And (Not returnValue)
                                returnValue = ChildNode1.Checked
                                ChildNode1 = ChildNode1.NextNode
                            Loop
                        Else
                            returnValue = ChildNode.Checked
                        End If

                        ChildNode = ChildNode.NextNode
                    Loop
                Else
                    ' A node with no children (or levels below 1) is judged by its own check
                    ' state. For a later sibling this is how a checked leaf is found.
                    returnValue = xNode.Checked
                End If

                ' Moving to NextNode lets the outer loop cover the siblings after the start node.
                ' With levels below 2 the loop ends after the start node.
                If levels >= 2 Then xNode = xNode.NextNode Else Exit Do
            Loop

            HasCheckedNodeWithinDepth = returnValue
        End If
    End Function

    ''' <summary>
    ''' Rebuilds the grid with one column. Setting ColumnCount to 0 first removes whatever columns
    ''' an earlier fill left. A caption that ISEmpty accepts as non-empty overrides the default
    ''' header. Otherwise HostType True gives "Domain Name" and False gives "Server Name".
    ''' </summary>
    Private Sub ConfigureGridColumns(ByRef grdHost As Object, ByRef HostType As Boolean, Optional ByRef pstrHostTypeCaption As String = "")
        With grdHost
            .ColumnCount = 0
            .ColumnCount = 1

            If ISEmpty(pstrHostTypeCaption) Then
                If HostType Then
                    .Columns(0).HeaderText = "Domain Name"
                Else
                    .Columns(0).HeaderText = "Server Name"
                End If
            Else
                .Columns(0).HeaderText = pstrHostTypeCaption
            End If
        End With

    End Sub

    ''' <summary>
    ''' Lists the "Src Name" of each tblSchedules row for the tab, after mapping pstrSTab through
    ''' GetInternalTabNameFromDisplayTabName. For built-in domains, each name gets a scan label from
    ''' GetDomainScanOption, except rows whose STab is "Domains-Trust". Example: CORP with option 0
    ''' shows "CORP [Full Scan]", and with option 2 shows "CORP [Restricted Scan]".
    ''' </summary>
    Private Sub PopulateDomainGrid(ByRef grdHost As System.Windows.Forms.DataGridView, ByRef pstrSTab As String, ByRef IsBuiltInDomain As Boolean)
        Dim IsEmptyList As Boolean
        Dim intScanType As Short

        Dim strDomainOrServerName As String
        Dim lobjConn As Object
        Dim lobjRecordSetTmp As Object
        Dim lstrInternalTabName As String
        Dim lstrQuery As String

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' LockWindowUpdate stops the grid from repainting on every added row. The lock is released
        ' with LockWindowUpdate(0) at the end.
        LockWindowUpdate(grdHost.Handle.ToInt32)
        ConfigureGridColumns(grdHost, True, "")
        lobjConn = CreateObject("ADODB.Connection")
        lstrInternalTabName = GetInternalTabNameFromDisplayTabName(pstrSTab)
        ' The tab name goes through Quotes before it is joined into the SQL text.
        lstrQuery = "Select * from tblSchedules where [STab] = " & Quotes(lstrInternalTabName)

        If OpenConnection(lobjConn, GObj_DataHandler.DbName("TempScheduleInfo")) Then
            lobjRecordSetTmp = CreateObject("ADODB.Recordset")
            If OpenRecordSet(lobjRecordSetTmp, lstrQuery, lobjConn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) Then
                ' EOF is read before the loop, so it marks an empty result. If the connection or
                ' recordset fails to open, IsEmptyList stays False and no placeholder row is
                ' added.
                IsEmptyList = lobjRecordSetTmp.EOF
                Do While Not lobjRecordSetTmp.EOF
                    If IsBuiltInDomain Then
                        strDomainOrServerName = lobjRecordSetTmp("Src Name").Value
                        intScanType = GetDomainScanOption(strDomainOrServerName, lstrInternalTabName, "", True)
                        If lobjRecordSetTmp("STab").Value <> "Domains-Trust" Then
                            strDomainOrServerName = strDomainOrServerName & " " & IIf(intScanType = 0, FullScanLabel, RestrictedScanLabel)
                        End If
                        ' Each new row is added by growing RowCount by one and writing into the
                        ' last index.
                        grdHost.RowCount = grdHost.RowCount + 1
                        grdHost.Rows(grdHost.RowCount - 1).Cells(0).Value = strDomainOrServerName
                    Else
                        grdHost.RowCount = grdHost.RowCount + 1
                        grdHost.Rows(grdHost.RowCount - 1).Cells(0).Value = lobjRecordSetTmp("Src Name").Value
                    End If

                    lobjRecordSetTmp.MoveNext()
                Loop
                CloseRecordset(lobjRecordSetTmp, True)
            End If
            CloseConnection(lobjConn)
        End If

        ' The placeholder row appears only when the query ran and returned no rows.
        If IsEmptyList Then
            grdHost.RowCount = grdHost.RowCount + 1
            grdHost.Rows(grdHost.RowCount - 1).Cells(0).Value = "No Domain Selected"
        End If
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Chooses how to fill the grid from the input option that GetReportHostInputOption returns for
    ''' the tab. Option 0 lists schedule rows as domains or servers, depending on HostType. Option 1
    ''' shows the line string and list type filled in by that call as one profile row. Any other
    ''' option leaves the grid unchanged. Any error is logged, and the method still leaves through
    ''' ExitHandler.
    ''' </summary>
    Private Sub LoadSelectedHosts(ByRef grdHostGrid As Object, ByRef pstrHostTab As String, ByRef IsBuiltInHost As Boolean, ByRef HostType As NTFSManagerCommon.ReportHostTypeEnum)
        Dim lintListType As NTFSManagerCommon.ScanProfileTypeEnum
        On Error GoTo ErrorHandler
        Dim intInputOption As Short
        Dim lstrLineString As String
        Dim lstrInternalTabName As String = ""
        lstrLineString = ""
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        LockWindowUpdate(grdHostGrid.Handle.ToInt32)
        lstrInternalTabName = GetInternalTabNameFromDisplayTabName(pstrHostTab)
        intInputOption = GetReportHostInputOption(lstrInternalTabName, String.Empty, True, lstrLineString, lintListType)
        If intInputOption = 0 Then
            If HostType = NTFSManagerCommon.ReportHostTypeEnum.ReportHostTypeDomain Then
                PopulateDomainGrid(grdHostGrid, lstrInternalTabName, IsBuiltInHost)
            ElseIf HostType = NTFSManagerCommon.ReportHostTypeEnum.ReportHostTypeComputer Then
                PopulateServerGrid(grdHostGrid, lstrInternalTabName, IsBuiltInHost)
            End If
        ElseIf intInputOption = 1 Then
            AddAppliedProfileRow(grdHostGrid, lstrInternalTabName, IsBuiltInHost, lstrLineString, lintListType)
        End If
' Reached on success and after an error, so the cursor and window redraw are always restored.
ExitHandler:
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
ErrorHandler:
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmArchiveExport", "PrepareLoadSelectedHostsForReport")
        Resume ExitHandler
    End Sub

    ''' <summary>
    ''' Clears the grid to a single "Applied Scan Profile" column and shows pstrLineString as its
    ''' only row.
    ''' </summary>
    Private Sub AddAppliedProfileRow(ByRef grdHostGrid As Object, ByRef pstrHostTab As String, ByRef IsBuiltInHost As Boolean, ByRef pstrLineString As String, ByRef objScanProfileCB As NTFSManagerCommon.ScanProfileTypeEnum)
        Dim lobjConn As Object
        Dim lobjRecordSetTmp As Object
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        LockWindowUpdate(grdHostGrid.Handle.ToInt32)
        ConfigureGridColumns(grdHostGrid, False, "Applied Scan Profile")

        grdHostGrid.RowCount = grdHostGrid.RowCount + 1
        grdHostGrid.Rows(grdHostGrid.RowCount - 1).Cells(0).Value = pstrLineString
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub

    End Sub

    ''' <summary>
    ''' Lists servers scheduled for a tab, using pstrHostTab directly as the STab value without
    ''' remapping it. The empty-list placeholder works the same way as in PopulateDomainGrid.
    ''' </summary>
    Private Sub PopulateServerGrid(ByRef grdHostGrid As Object, ByRef pstrHostTab As String, ByRef IsBuiltInHost As Boolean)
        Dim IsEmptyList As Boolean

        Dim lstrServerName As String
        Dim lobjConn As Object
        Dim lobjRecordSetTmp As Object
        Dim lstrQuery As String

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        LockWindowUpdate(grdHostGrid.Handle.ToInt32)

        ConfigureGridColumns(grdHostGrid, False, "")
        lobjConn = CreateObject("ADODB.Connection")
        lstrQuery = "Select * from tblSchedules where [STab] = " & Quotes(pstrHostTab)

        If OpenConnection(lobjConn, GObj_DataHandler.DbName("TempScheduleInfo")) Then
            lobjRecordSetTmp = CreateObject("ADODB.Recordset")
            If OpenRecordSet(lobjRecordSetTmp, lstrQuery, lobjConn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) Then
                IsEmptyList = lobjRecordSetTmp.EOF
                Do While Not lobjRecordSetTmp.EOF
                    lstrServerName = lobjRecordSetTmp("Src Name").Value
                    ' Mid(..., 2) drops the first character of the stored name. Example: a stored
                    ' "ABC" is shown as "BC".
                    lstrServerName = Mid(lstrServerName, 2)
                    grdHostGrid.RowCount = grdHostGrid.RowCount + 1
                    grdHostGrid.Rows(grdHostGrid.RowCount - 1).Cells(0).Value = lstrServerName
                    Call lobjRecordSetTmp.MoveNext
                Loop
                CloseRecordset(lobjRecordSetTmp, True)
            End If
            CloseConnection(lobjConn)
        End If

        If IsEmptyList Then
            grdHostGrid.RowCount = grdHostGrid.RowCount + 1
            grdHostGrid.Rows(grdHostGrid.RowCount - 1).Cells(0).Value = "No Server Selected"
        End If

        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' CheckedChanged also fires when the option is cleared, so the work runs only on becoming
    ''' checked. It rebuilds the schedule summary, then turns off the month-day spinner and turns on
    ''' the day and week combos, giving them the normal window background.
    ''' </summary>
    Private Sub OnDayModeChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptThe.CheckedChanged
        If eventSender.Checked Then
            Call BuildScheduleSummary()
            UDMonthDay.Enabled = False
            cboday.Enabled = True
            cboday.BackColor = System.Drawing.SystemColors.Window
            WeekComboBox.Enabled = True
            WeekComboBox.BackColor = System.Drawing.SystemColors.Window
        End If
    End Sub

    ''' <summary>
    ''' Wired to DoubleClick. The description is reset to "Not Applicable" first, and only a leaf
    ''' node runs the criteria-settings click handler.
    ''' </summary>
    Private Sub OnCriteriaTreeAfterSelect(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tvwCriteriaSettings.DoubleClick
        If Not (tvwCriteriaSettings.SelectedNode Is Nothing) Then
            txtCriteriaDesc.Text = "Not Applicable"
            If tvwCriteriaSettings.SelectedNode.GetNodeCount(False) = 0 Then
                OnCriteriaClick(cmdCriteriaSettings, New System.EventArgs())
            End If
        End If
    End Sub

    ''' <summary>
    ''' Button is the MouseButtons value divided by &amp;H100000. Right (&amp;H200000) gives 2 and
    ''' Left (&amp;H100000) gives 1, so _isDirty is True only after a right-button press.
    ''' </summary>
    Private Sub OnCriteriaTreeMouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwCriteriaSettings.MouseDown
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim Y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        _isDirty = Button = 2
    End Sub

    ''' <summary>
    ''' Selects the clicked node explicitly, because the TreeView does not select on a right-click.
    ''' The settings button is enabled only for leaf nodes. The description is looked up by node
    ''' Name.
    ''' </summary>
    Private Sub OnReportsTreeNodeClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwCriteriaSettings.NodeMouseClick
        Dim item As System.Windows.Forms.TreeNode
        item = eventArgs.Node
        tvwCriteriaSettings.SelectedNode = item
        If tvwCriteriaSettings.SelectedNode.GetNodeCount(False) = 0 Then
            cmdCriteriaSettings.Enabled = True
        Else
            cmdCriteriaSettings.Enabled = False
        End If
        Call ShowCriteriaDescription(item.Name, _accountCollection)
    End Sub

    ''' <summary>
    ''' Resets _currentCriteria and sets its ReportName before the lookup, so it names the report
    ''' even if the lookup fails. With On Error Resume Next, a report missing from the collection
    ''' leaves strReptCriteria empty and the text stays "Not Applicable". A description made only of
    ''' spaces counts as none.
    ''' </summary>
    Private Sub ShowCriteriaDescription(ByRef reportname As String, ByRef Nodes As Collection)
        On Error Resume Next
        Dim strReptCriteria As String
        txtCriteriaDesc.Text = "Not Applicable"
        Call _currentCriteria.Initialize
        _currentCriteria.ReportName = reportname
        strReptCriteria = Nodes.Item(reportname).CriteriaDesc
        If Len(Trim(strReptCriteria)) > 0 Then
            txtCriteriaDesc.Text = strReptCriteria
            _currentCriteria.CriteriaDesc = strReptCriteria
        End If
    End Sub

    ''' <summary>
    ''' A double-click right after a right-button press does nothing. Otherwise it runs the
    ''' report-selection handler as if cmdDomainList0 had been clicked.
    ''' </summary>
    Private Sub OnFirstDomainListButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tvwDomainReports.DoubleClick
        If _isDirty Then

        Else
            Call OnSelectReportClick(cmdDomainList0, New System.EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' Sets the shared _isDirty flag from the domain tree with the same right-button test as the
    ''' criteria tree.
    ''' </summary>
    Private Sub OnDomainsGridMouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwDomainReports.MouseDown
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim Y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        _isDirty = Button = 2
    End Sub

    ''' <summary>
    ''' Does nothing after a right-button press. For standard reports the node's Text is passed as
    ''' the tab name, and otherwise its Name is passed. LoadSelectedHosts then maps that value to
    ''' the internal tab name.
    ''' </summary>
    Private Sub OnDomainTreeNodeClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwDomainReports.NodeMouseClick
        Dim item As System.Windows.Forms.TreeNode = eventArgs.Node
        Dim InternalTabName As String
        If Not _isDirty Then
            If _isStandardReport Then
                InternalTabName = item.Text
                LoadSelectedHosts(grdDomains, InternalTabName, _isStandardReport, NTFSManagerCommon.ReportHostTypeEnum.ReportHostTypeDomain)
            Else
                InternalTabName = item.Name
                LoadSelectedHosts(grdDomains, InternalTabName, _isStandardReport, NTFSManagerCommon.ReportHostTypeEnum.ReportHostTypeDomain)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rule as the domain tree's double-click, but it triggers the handler for cmdDomainList1.
    ''' </summary>
    Private Sub OnSecondDomainListButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tvwServerReports.DoubleClick
        If _isDirty Then
        Else
            Call OnSelectReportClick(cmdDomainList1, New System.EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' Sets the shared _isDirty flag from the server tree with the same right-button test.
    ''' </summary>
    Private Sub OnServersGridMouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwServerReports.MouseDown
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim Y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        _isDirty = Button = 2
    End Sub

    ''' <summary>
    ''' Does nothing after a right-button press. Both branches pass the node's Name and load the
    ''' server grid with the computer host type.
    ''' </summary>
    Private Sub OnServerTreeNodeClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwServerReports.NodeMouseClick
        Dim item As System.Windows.Forms.TreeNode = eventArgs.Node
        Dim InternalTabName As String

        If Not _isDirty Then
            If _isStandardReport Then
                InternalTabName = item.Name
                LoadSelectedHosts(grdServers, InternalTabName, _isStandardReport, NTFSManagerCommon.ReportHostTypeEnum.ReportHostTypeComputer)
            Else
                InternalTabName = item.Name
                LoadSelectedHosts(grdServers, InternalTabName, _isStandardReport, NTFSManagerCommon.ReportHostTypeEnum.ReportHostTypeComputer)
            End If
        End If
    End Sub
End Class
End Namespace
