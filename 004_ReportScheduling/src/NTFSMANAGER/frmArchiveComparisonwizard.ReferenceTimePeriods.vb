' Builds the reference side of the archive comparison wizard: a tree of reports, each holding one
' reference server or domain node, under which the user picks one exported time period. Node keys
' are a fixed prefix plus the node text, and the selection handlers rebuild that key from Name and
' Text to tell report, server and period nodes apart. Loading prunes the tree against
' _refServerTimes and then refills it from the selection grid. The add button fills the time
' period dialog with distinct export dates read from tblArchiveHistory, and the dialog's
' ApplyToserver event can push one period onto every report at once. Most errors are either
' swallowed or written through WriteToLog.
Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmArchiveComparisonwizard
    Inherits Form

    Public Sub LoadReports_For_RefTimePeriodSelection()
        Try
            ' An empty grid leaves the tree exactly as it is, without even pruning it.
            If dgServerSelByreports.RowCount > 0 Then
                ' Pruning first removes report nodes whose text is not in _refServerTimes, so
                ' reports that are no longer selected disappear before the grid rows are added
                ' again.
                CleanupReports_ForRefTimePeriodSelction(_refServerTimes)
                ' Only these two exact combo texts load anything; any other selection leaves the
                ' tree pruned but otherwise unchanged.
                If CboRepSelByreports.SelectedItem = "Domain reports" Then
                    For Each dataentry As DataGridViewRow In dgServerSelByreports.Rows
                        ' Domain reports take the reference node text from the Refdomain column; a
                        ' failing row jumps to the empty Catch, which stops the loop for the
                        ' remaining rows.
                        LoadItemsReferenceServerByreports(dataentry.Cells("ReportName").Value.ToString, dataentry.Cells("Refdomain").Value.ToString)
                    Next
                    ' Selecting the first report node raises AfterSelect, which disables both the
                    ' add and the remove buttons until a server or period node is chosen.
                    trvRefServerTimeSelByreports.SelectedNode = trvRefServerTimeSelByreports.Nodes(0)
                    trvRefServerTimeSelByreports.ExpandAll()
                ElseIf CboRepSelByreports.SelectedItem = "Server reports" Then
                    For Each dataentry As DataGridViewRow In dgServerSelByreports.Rows
                        ' Server reports take the reference node text from the RefServer column
                        ' instead.
                        LoadItemsReferenceServerByreports(dataentry.Cells("ReportName").Value.ToString, dataentry.Cells("RefServer").Value.ToString)
                    Next
                    trvRefServerTimeSelByreports.SelectedNode = trvRefServerTimeSelByreports.Nodes(0)
                    trvRefServerTimeSelByreports.ExpandAll()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Removes each top-level node whose text ISItemPresent_InList does not find in itemlist; child
    ''' nodes go with their parent. The loop walks a ToList copy because removing nodes from the
    ''' live collection would break the enumeration.
    ''' </summary>
    Public Sub CleanupReports_ForRefTimePeriodSelction(ByVal itemlist As List(Of String))
        Try
            If trvRefServerTimeSelByreports.Nodes.Count > 0 Then
                For Each e As TreeNode In trvRefServerTimeSelByreports.Nodes.Cast(Of TreeNode)().ToList()
                    If ISItemPresent_InList(e.Text, itemlist) = False Then
                        e.Remove()
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same pruning as the reference tree, applied to trvCompTimeSelection.
    ''' </summary>
    Public Sub CleanupReports_ForCompTimePeriodSelction(ByVal itemlist As List(Of String))
        Try
            If trvCompTimeSelection.Nodes.Count > 0 Then
                For Each e As TreeNode In trvCompTimeSelection.Nodes.Cast(Of TreeNode)().ToList()
                    If ISItemPresent_InList(e.Text, itemlist) = False Then
                        e.Remove()
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Makes sure a report node keyed "Reftimeperiodreport" &amp; reportname exists, then makes
    ''' sure it has the given server child. For report "Shares" and server "SRV1" the keys are
    ''' "ReftimeperiodreportShares" and "ReftimeperiodserverSRV1".
    ''' </summary>
    Public Sub LoadItemsReferenceServerByreports(ByVal reportname As String, ByVal servername As String)
        Try
            If trvRefServerTimeSelByreports.Nodes.ContainsKey("Reftimeperiodreport" & reportname) = False Then
                trvRefServerTimeSelByreports.Nodes.Add("Reftimeperiodreport" & reportname, reportname)
            End If

            ' If that server is not already the child, every existing child is cleared, including
            ' a different server and the period chosen under it, so a report keeps one reference
            ' server. If it is the same server, its chosen period survives the reload.
            If trvRefServerTimeSelByreports.Nodes("Reftimeperiodreport" & reportname).Nodes.ContainsKey("Reftimeperiodserver" & servername) = False Then
                trvRefServerTimeSelByreports.Nodes("Reftimeperiodreport" & reportname).Nodes.Clear()
                trvRefServerTimeSelByreports.Nodes("Reftimeperiodreport" & reportname).Nodes.Add("Reftimeperiodserver" & servername, servername.Trim)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadItemsReferenceServerByreports")
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the reference tree, existing server children are kept and each missing server is
    ''' added, so a compared report can hold several servers. A server name that occurs twice in the
    ''' list gives one node.
    ''' </summary>
    Public Sub LoadItems_ComapredServer_byreports(ByVal reportname As String, ByVal serverlist As List(Of String))
        Try
            If trvCompTimeSelection.Nodes.ContainsKey("Comptimeperiodreport" & reportname) = False Then
                trvCompTimeSelection.Nodes.Add("Comptimeperiodreport" & reportname, reportname)
            End If
            For Each servername As String In serverlist
                If trvCompTimeSelection.Nodes("Comptimeperiodreport" & reportname).Nodes.ContainsKey("Comptimeperiodserver" & servername) = False Then
                    trvCompTimeSelection.Nodes("Comptimeperiodreport" & reportname).Nodes.Add("Comptimeperiodserver" & servername, servername.Trim)
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ValidateReportItems(ByVal reportName As String, ByVal reportItems As List(Of String))
        Try
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The node kind comes from its key: report nodes disable both buttons, period nodes allow only
    ''' removal, and server nodes allow only adding.
    ''' </summary>
    Private Sub OnTreeViewAfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles trvRefServerTimeSelByreports.AfterSelect
        Try
            If e.Node.Name = "Reftimeperiodreport" & e.Node.Text Then
                cmdRemoveRefServerTimeByreports.Enabled = False
                cmdAddRefServerTimeByreports.Enabled = False
            ElseIf e.Node.Name = "RefTimePeriodSelected" & e.Node.Text Then
                cmdAddRefServerTimeByreports.Enabled = False
                cmdRemoveRefServerTimeByreports.Enabled = True
            ElseIf e.Node.Name = "Reftimeperiodserver" & e.Node.Text Then
                cmdRemoveRefServerTimeByreports.Enabled = False
                cmdAddRefServerTimeByreports.Enabled = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' NodeMouseClick also fires when the user clicks a node that is already selected, where
    ''' AfterSelect does not fire again, so this handler sets the buttons again for report and
    ''' server nodes.
    ''' </summary>
    Private Sub OnTreeNodeMouseClick3(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs) Handles trvRefServerTimeSelByreports.NodeMouseClick
        Try
            ' Any node that is neither a report node nor a selected period node enables adding
            ' time periods on mouse click. A period node keeps the buttons AfterSelect set for it.
            If e.Node.Name = "Reftimeperiodreport" & e.Node.Text Then
                cmdRemoveRefServerTimeByreports.Enabled = False
                cmdAddRefServerTimeByreports.Enabled = False
            ElseIf e.Node.Name <> "RefTimePeriodSelected" & e.Node.Text Then
                cmdRemoveRefServerTimeByreports.Enabled = False
                cmdAddRefServerTimeByreports.Enabled = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The add button is enabled only on server nodes, so SelectedNode is the server and its Parent
    ''' is the report. The lookup name is "server-report", for example "SRV1-Shares", which is
    ''' matched against ServerReportName.
    ''' </summary>
    Private Sub OnSelectTimePeriodsClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAddRefServerTimeByreports.Click
        Try
            If CboRepSelByreports.SelectedItem = "Domain reports" Then
                objtimeperiodselection.TimeSelectionList.Items.Clear()
                Dim templist As New List(Of String)
                Dim timeperioddictionary As New Dictionary(Of String, String)
                ' The dictionary maps each export date to its ExportPath, and templist is filled
                ' in place with the same dates in the order they were read.
                timeperioddictionary = GetExportedTimeperiodsUsingDictionary(trvRefServerTimeSelByreports.SelectedNode.Text & "-" & trvRefServerTimeSelByreports.SelectedNode.Parent.Text, templist)
                For Each timeperiod As String In templist
                    objtimeperiodselection.TimeSelectionList.Items.Add(timeperiod)
                Next
                ' The select-all and clear-all buttons are hidden because a reference takes a
                ' single period. IsReferenceTimePeriod tells the ApplyToserver handler which path
                ' to take.
                objtimeperiodselection.SelectAllButton.Visible = False
                objtimeperiodselection.ClearAllButton.Visible = False
                objtimeperiodselection.IsReferenceTimePeriod = True
                objtimeperiodselection.Text = trvRefServerTimeSelByreports.SelectedNode.Parent.Text
                objtimeperiodselection.PeriodLabel.Text = "Select time periods for" & Space(1) & trvRefServerTimeSelByreports.SelectedNode.Text
                ' The dialog is modal, so DialogResult is read only after the user closes it.
                objtimeperiodselection.ShowDialog()
                If objtimeperiodselection.DialogResult = DialogResult.OK Then
                    Dim temptag As String = String.Empty
                    ' Only the first checked date is used. If nothing is checked, CheckedItems(0)
                    ' throws and the empty Catch ends the click without adding a node. A date with
                    ' no entry in the dictionary leaves temptag as Nothing.
                    timeperioddictionary.TryGetValue(objtimeperiodselection.TimeSelectionList.CheckedItems(0).ToString, temptag)
                    ' The export path for the chosen date becomes the Tag of the new period node
                    ' under the selected server.
                    AddTimePeriodtoDomainReferenceTest(trvRefServerTimeSelByreports.SelectedNode, objtimeperiodselection.TimeSelectionList.CheckedItems(0).ToString, temptag)
                End If
            ElseIf CboRepSelByreports.SelectedItem = "Server reports" Then
                objtimeperiodselection.TimeSelectionList.Items.Clear()
                Dim templist As New List(Of String)
                ' Server reports read only the dates, with no export paths.
                templist = GetExportedTimeperiods(trvRefServerTimeSelByreports.SelectedNode.Text & "-" & trvRefServerTimeSelByreports.SelectedNode.Parent.Text)
                For Each timeperiod As String In templist
                    objtimeperiodselection.TimeSelectionList.Items.Add(timeperiod)
                Next
                objtimeperiodselection.SelectAllButton.Visible = False
                objtimeperiodselection.ClearAllButton.Visible = False
                objtimeperiodselection.IsReferenceTimePeriod = True
                objtimeperiodselection.Text = trvRefServerTimeSelByreports.SelectedNode.Parent.Text
                objtimeperiodselection.PeriodLabel.Text = "Select time periods for" & Space(1) & trvRefServerTimeSelByreports.SelectedNode.Text
                objtimeperiodselection.ShowDialog()
                If objtimeperiodselection.DialogResult = DialogResult.OK Then
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Replaces any children of the server node with a single period node that has no Tag. Because
    ''' the children were just cleared, the ContainsKey test always passes.
    ''' </summary>
    Public Sub AddTimePeriodtoDomain_Reference(ByVal currentnode As TreeNode, ByVal itemtoadd As String)
        Try
            currentnode.Nodes.Clear()
            If currentnode.Nodes.ContainsKey("RefTimePeriodSelected" & itemtoadd) = False Then
                currentnode.Nodes.Add("RefTimePeriodSelected" & itemtoadd, itemtoadd)
            End If
            currentnode.ExpandAll()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same replacement as AddTimePeriodtoDomain_Reference, but it stores itemtag (the export path)
    ''' on the new node's Tag and logs failures.
    ''' </summary>
    Public Sub AddTimePeriodtoDomainReferenceTest(ByVal currentnode As TreeNode, ByVal itemtoadd As String, ByVal itemtag As String)
        Try
            currentnode.Nodes.Clear()
            If currentnode.Nodes.ContainsKey("RefTimePeriodSelected" & itemtoadd) = False Then
                currentnode.Nodes.Add("RefTimePeriodSelected" & itemtoadd, itemtoadd).Tag = itemtag
            End If
            currentnode.ExpandAll()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddTimePeriodtoDomainReferenceTest")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the compared server node and then adds one node per distinct item: ["A","B","A"]
    ''' gives two nodes, A and B, in that order.
    ''' </summary>
    Public Sub AddTimePeriodtoDomainCompared(ByVal currentnode As TreeNode, ByVal itemtoadd As List(Of String))
        Try
            currentnode.Nodes.Clear()
            For Each itemtobeadded As String In itemtoadd
                If currentnode.Nodes.ContainsKey("CompTimePeriodSelected" & itemtobeadded) = False Then
                    currentnode.Nodes.Add("CompTimePeriodSelected" & itemtobeadded, itemtobeadded)
                End If
            Next
            currentnode.ExpandAll()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddTimePeriodtoDomainCompared")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the archive database at CurrentPath("Archive.src", True) through late-bound ADODB COM
    ''' objects. It returns the distinct Exported Date values for one ServerReportName, or an empty
    ''' list if the connection or recordset does not open or an error is logged.
    ''' </summary>
    Public Function GetExportedTimeperiods(ByVal reportname As String) As List(Of String)
        Dim myconnection = Nothing
        Dim rs = Nothing
        Dim sql As String = String.Empty
        Dim timeperiods As New List(Of String)
        Try
            timeperiods.Clear()
            myconnection = CreateObject("ADODB.Connection")
            rs = CreateObject("ADODB.RecordSet")
            If mGlob.OpenConnection(myconnection, CurrentPath("Archive.src", True)) = True Then
                ' reportname is placed into the SQL text through mGlob.Quotes.
                sql = "Select distinct [Exported Date] from [tblArchiveHistory] where [ServerReportName]=" & mGlob.Quotes(reportname)
                If mGlob.OpenRecordSet(rs, sql, myconnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly) = True Then
                    Do While Not rs.eof
                        ' Field values are compared and added as they are read, so Contains
                        ' prevents duplicates among the returned values.
                        If Not timeperiods.Contains(rs("Exported Date").Value) Then
                            timeperiods.Add(rs("Exported Date").Value)
                        End If
                        rs.MoveNext()
                    Loop
                End If
                ' The recordset is closed only when the connection opened, while CloseConnection
                ' runs in either case.
                mGlob.CloseRecordset(rs, True)
            End If
            mGlob.CloseConnection(myconnection)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetExportedTimeperiods")
        Finally
            If Not myconnection Is Nothing Then
                myconnection = Nothing
            End If
            If Not rs Is Nothing Then
                rs = Nothing
            End If
        End Try
        Return timeperiods
    End Function

    ''' <summary>
    ''' Works like GetExportedTimeperiods but also selects ExportPath. DISTINCT applies to the pair,
    ''' so one date can come back with several paths, and the first row read wins: rows (P1,D1) and
    ''' (P2,D1) give D1→P1 and a list of [D1].
    ''' </summary>
    Public Function GetExportedTimeperiodsUsingDictionary(ByVal reportname As String, ByVal timeperiodlist As List(Of String)) As Dictionary(Of String, String)
        Dim myconnection = Nothing
        Dim rs = Nothing
        Dim sql As String = String.Empty
        Dim timeperiods As New Dictionary(Of String, String)
        Try
            timeperiods.Clear()
            myconnection = CreateObject("ADODB.Connection")
            rs = CreateObject("ADODB.RecordSet")
            If mGlob.OpenConnection(myconnection, CurrentPath("Archive.src", True)) = True Then
                sql = "Select distinct [ExportPath], [Exported Date] from [tblArchiveHistory] where [ServerReportName]=" & mGlob.Quotes(reportname)
                If mGlob.OpenRecordSet(rs, sql, myconnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly) = True Then
                    Do While Not rs.eof
                        If Not timeperiods.ContainsKey(rs("Exported Date").Value) Then
                            timeperiods.Add(rs("Exported Date").Value, rs("ExportPath").Value)
                        End If
                        ' The caller's list is appended to and never cleared here, so the caller
                        ' must pass a fresh list.
                        If Not timeperiodlist.Contains(rs("Exported Date").Value) Then
                            timeperiodlist.Add(rs("Exported Date").Value)
                        End If
                        rs.MoveNext()
                    Loop
                End If
                mGlob.CloseRecordset(rs, True)
            End If
            mGlob.CloseConnection(myconnection)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetExportedTimeperiodsUsingDictionary")
        Finally
            If Not myconnection Is Nothing Then
                myconnection = Nothing
            End If
            If Not rs Is Nothing Then
                rs = Nothing
            End If
        End Try
        Return timeperiods
    End Function

    ''' <summary>
    ''' Raised by the dialog. In reference mode the first checked period is pushed to every report.
    ''' Otherwise the checked items are de-duplicated in check order and passed on as one list. In
    ''' reference mode an empty selection throws at CheckedItems(0) and is logged.
    ''' </summary>
    Public Sub objtimeperiodsel_ApplyToserver() Handles objtimeperiodselection.ApplyToserver
        Try
            If objtimeperiodselection.IsReferenceTimePeriod = True Then
                ApplyTimePeriodAccrossDomains(objtimeperiodselection.TimeSelectionList.CheckedItems(0).ToString)
            Else
                Dim dislist As New List(Of String)
                For Each itemtbd As String In objtimeperiodselection.TimeSelectionList.CheckedItems
                    If Not dislist.Contains(itemtbd) Then
                        dislist.Add(itemtbd)
                    End If
                Next
                ApplyTimePeriodAccrossDomainsCompared(dislist)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "objtimeperiodselection.ApplyToserver")
        End Try
    End Sub

    ''' <summary>
    ''' This button is enabled only for period nodes, so removing one leaves its server node without
    ''' a chosen period.
    ''' </summary>
    Private Sub OnRemoveSelectedNodeClick2(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRemoveRefServerTimeByreports.Click
        Try
            trvRefServerTimeSelByreports.SelectedNode.Remove()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdRemoveRefServerTimeByreports.Click")
        End Try
    End Sub

    ''' <summary>
    ''' Collects the reports whose reference server has not exported itemtoapply, then writes the
    ''' period under the server of every other report. A report node with no server child throws at
    ''' Nodes(0), and the error is logged before any period is applied.
    ''' </summary>
    Public Sub ApplyTimePeriodAccrossDomains(ByVal itemtoapply As String)
        Dim reftodeleteReports As New List(Of String)
        Try
            For Each refreportchild As TreeNode In trvRefServerTimeSelByreports.Nodes
                If refreportchild.Name = "Reftimeperiodreport" & refreportchild.Text Then
                    Dim templist As New List(Of String)
                    Dim selectedreportname As String = String.Empty
                    ' The first child is the single reference server, so the lookup name is
                    ' "server-report", the same form the add button uses.
                    selectedreportname = refreportchild.Nodes(0).Text & "-" & refreportchild.Text
                    templist = GetExportedTimeperiods(selectedreportname)
                    If ISItemPresent_InList(itemtoapply, templist) = False Then
                        If Not reftodeleteReports.Contains(refreportchild.Text) Then
                            reftodeleteReports.Add(refreportchild.Text)
                        End If
                    End If
                End If
            Next
            ' When some reports lack the period, DisplayNotApplicableReports is shown for them
            ' first, and only the remaining reports receive it. Otherwise every report receives
            ' it.
            If reftodeleteReports.Count > 0 Then
                DisplayNotApplicableReports(reftodeleteReports)
                For Each rfcchildnode As TreeNode In trvRefServerTimeSelByreports.Nodes
                    If rfcchildnode.Name = "Reftimeperiodreport" & rfcchildnode.Text Then
                        For Each rfctimeperiods As TreeNode In rfcchildnode.Nodes
                            ' Example: with reports A and B, where only B lacks the period, A's
                            ' server gets the new period node and B keeps whatever it had.
                            If Not ISItemPresent_InList(rfcchildnode.Text, reftodeleteReports) Then
                                AddTimePeriodtoDomain_Reference(rfctimeperiods, itemtoapply)
                            End If
                        Next
                    End If
                Next
            Else
                For Each rfcchildnode As TreeNode In trvRefServerTimeSelByreports.Nodes
                    If rfcchildnode.Name = "Reftimeperiodreport" & rfcchildnode.Text Then
                        For Each rfctimeperiods As TreeNode In rfcchildnode.Nodes
                            ' AddTimePeriodtoDomain_Reference replaces any earlier period and sets
                            ' no Tag, unlike the node added by the add button.
                            AddTimePeriodtoDomain_Reference(rfctimeperiods, itemtoapply)
                        Next
                    End If
                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ApplyTimePeriodAccrossDomains")
        End Try
    End Sub

End Class
End Namespace
