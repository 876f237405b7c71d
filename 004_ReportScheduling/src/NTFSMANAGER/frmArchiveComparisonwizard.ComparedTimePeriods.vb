' Builds and edits a tree of compared reports, their servers or domains, and the time periods
' chosen for each, filled from the report selection grid; it also checks whether every server in
' the reference and compared trees has periods. Node kinds are told apart only by their Name, a
' fixed prefix joined to the node's Text, so every lookup and branch rebuilds that key. Periods
' reach a server node either one server at a time through the shared time-period dialog, or across
' all servers at once. The all-servers path first lists servers lacking any requested period in a
' validation dialog and then adds the periods only to servers not listed. Smaller helpers toggle
' split-panel visibility, bulk-change list check states and build a category tree of archive
' names. Every method except node removal catches its exceptions, logs them through
' mGlob.WriteToLog and carries on.
Imports NTFSManagerCommon
Imports NTFSMANAGER.Archive
Imports NTFSManagerAnalyser
Imports System.Data.OleDb
Imports NTFSManagerDomainScanner
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports Pelvera.ReportViewer.Manager
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.Compatibility
Imports Pelvera.Windows.Application
Imports Pelvera.Windows.Management
Imports Pelvera.NTFSManager.Common
Imports Pelvera.Windows.Application.VScrollMenu
Namespace NTFSMANAGER
Partial Public Class frmArchiveComparisonwizard
    Inherits System.Windows.Forms.Form

#Region "Methods"
#Region "PrivateMethods_LoadComapredReportTreeviewbasedonSelection"
    ''' <summary>
    ''' Sets the Remove and Add buttons from the kind of node selected: a report node disables both,
    ''' a time-period node allows only Remove, and a server node allows only Add. A node matching
    ''' none of the three name patterns leaves both buttons as they were.
    ''' </summary>
    Private Sub OnCompTimeSelectionAfterSelect(ByVal sender As Object, _
     ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trvCompTimeSelection.AfterSelect
        Try
            If e.Node.Name = "Comptimeperiodreport" + e.Node.Text Then
                cmdRemove.Enabled = False
                cmdAddComparedTimeByreports.Enabled = False
            ElseIf e.Node.Name = "CompTimePeriodSelected" + e.Node.Text Then
                cmdAddComparedTimeByreports.Enabled = False
                cmdRemove.Enabled = True
            ElseIf e.Node.Name = "Comptimeperiodserver" + e.Node.Text Then
                cmdRemove.Enabled = False
                cmdAddComparedTimeByreports.Enabled = True
            End If

        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "trvCompTimeSelection.AfterSelect")
        End Try
    End Sub

    Private Sub OnCompTimeSelectionNodeMouseClick(ByVal sender As Object, _
ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles trvCompTimeSelection.NodeMouseClick
        Try
            ' Any node that is neither a report node nor a time-period node enables adding time
            ' periods. A time-period node keeps the buttons AfterSelect set for it.
            If e.Node.Name = "Comptimeperiodreport" + e.Node.Text Then
                cmdRemove.Enabled = False
                cmdAddComparedTimeByreports.Enabled = False
            ElseIf e.Node.Name <> "CompTimePeriodSelected" + e.Node.Text Then
                cmdRemove.Enabled = False
                cmdAddComparedTimeByreports.Enabled = True
            End If

        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "trvCompTimeSelection.NodeMouseClick")
        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds the compared tree from every row of the report selection grid; with an empty grid
    ''' nothing is cleared or loaded.
    ''' </summary>
    Public Sub LoadReportsForComparedTimePeriodSelection()
        Try
            If dgServerSelByreports.RowCount > 0 Then
                ' Clears the previous compared entries before reloading so report nodes are not
                ' added twice.
                Call Me.CleanupReports_ForCompTimePeriodSelction(_refServerTimes)
                ' Domain reports take their target list from the Compdomain column, server reports
                ' from CompServer; both branches then do the same work.
                If CboRepSelByreports.SelectedItem = "Domain reports" Then
                    For Each rw As DataGridViewRow In dgServerSelByreports.Rows
                        Dim objservers_in_report As New List(Of String)
                        Dim servers As String = String.Empty
                        Dim splitservers() As String
                        servers = rw.Cells("Compdomain").Value.ToString()
                        ' The cell holds one name per line; for example "srvA" CRLF "srvB" CRLF
                        ' "srvA" CRLF yields srvA, srvB, srvA and an empty entry, which the checks
                        ' below reduce to srvA and srvB.
                        splitservers = Split(servers, vbCrLf)
                        If Not splitservers Is Nothing Then
                            For Each server As String In splitservers
                                If server <> "" Then
                                    If Not (objservers_in_report.Contains(server)) Then
                                        objservers_in_report.Add(server)
                                    End If
                                End If
                            Next

                        End If
                        Call LoadItems_ComapredServer_byreports(rw.Cells("ReportName").Value.ToString(), objservers_in_report)
                    Next

                    ' Selects the first top-level node so the button state is driven from a known
                    ' node, then expands the tree so every server is visible.
                    trvCompTimeSelection.SelectedNode = trvCompTimeSelection.Nodes.Item(0)
                    trvCompTimeSelection.ExpandAll()
                Else
                    For Each rw As DataGridViewRow In dgServerSelByreports.Rows
                        Dim objservers_in_report As New List(Of String)
                        Dim servers As String = String.Empty
                        Dim splitservers() As String
                        servers = rw.Cells("CompServer").Value.ToString()
                        splitservers = Split(servers, vbCrLf)
                        If Not splitservers Is Nothing Then
                            For Each server As String In splitservers
                                If server <> "" Then
                                    If Not (objservers_in_report.Contains(server)) Then
                                        objservers_in_report.Add(server)
                                    End If
                                End If
                            Next

                        End If
                        Call LoadItems_ComapredServer_byreports(rw.Cells("ReportName").Value.ToString(), objservers_in_report)
                    Next

                    trvCompTimeSelection.SelectedNode = trvCompTimeSelection.Nodes.Item(0)
                    trvCompTimeSelection.ExpandAll()

                End If
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadReportsForComparedTimePeriodSelection")
        End Try
    End Sub
#End Region

#Region "cmdAddComparedTimeByreports_Click"
    ''' <summary>
    ''' Offers the periods exported for the selected server under its parent report and adds the
    ''' ones the user checks to that server. The button is enabled only for server nodes, so
    ''' SelectedNode.Parent is the report node here.
    ''' </summary>
    Private Sub OnAddComparedTimeByReportsClick(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles cmdAddComparedTimeByreports.Click
        Try

            If CboRepSelByreports.SelectedItem = "Domain reports" Then

                ' The selection dialog is one shared instance, so its list is cleared first to
                ' drop periods left from an earlier server.
                objtimeperiodselection.TimeSelectionList.Items.Clear()
                Dim objlisttimeperiods As New List(Of String)
                ' The lookup key is server text, a hyphen, then report text; server FS01 under
                ' report Permissions gives "FS01-Permissions".
                objlisttimeperiods = GetExportedTimeperiods(trvCompTimeSelection.SelectedNode.Text + "-" + trvCompTimeSelection.SelectedNode.Parent.Text)
                For Each objtime As String In objlisttimeperiods
                    objtimeperiodselection.TimeSelectionList.Items.Add(objtime)
                Next
                objtimeperiodselection.SelectAllButton.Visible = True
                objtimeperiodselection.ClearAllButton.Visible = True
                ' Marks the dialog as picking compared periods, not reference periods.
                objtimeperiodselection.IsReferenceTimePeriod = False
                objtimeperiodselection.Text = trvCompTimeSelection.SelectedNode.Parent.Text
                objtimeperiodselection.PeriodLabel.Text = "Select time periods for" + Space(1) + trvCompTimeSelection.SelectedNode.Text

                objtimeperiodselection.ShowDialog()
                ' Cancelling the dialog adds nothing; on OK the checked periods are collected once
                ' each before being added to the server node.
                If objtimeperiodselection.DialogResult = Windows.Forms.DialogResult.OK Then
                    Dim objlistTimeperiods_tobeApplied As New List(Of String)
                    For Each itm As String In objtimeperiodselection.TimeSelectionList.CheckedItems
                        If Not objlistTimeperiods_tobeApplied.Contains(itm) Then
                            objlistTimeperiods_tobeApplied.Add(itm)
                        End If
                    Next
                    Call AddTimePeriodtoDomainCompared(trvCompTimeSelection.SelectedNode, objlistTimeperiods_tobeApplied)
                End If
            ElseIf CboRepSelByreports.SelectedItem = "Server reports" Then
                objtimeperiodselection.TimeSelectionList.Items.Clear()
                Dim objlisttimeperiods As New List(Of String)
                objlisttimeperiods = GetExportedTimeperiods(trvCompTimeSelection.SelectedNode.Text + "-" + trvCompTimeSelection.SelectedNode.Parent.Text)
                For Each objtime As String In objlisttimeperiods
                    objtimeperiodselection.TimeSelectionList.Items.Add(objtime)
                Next
                objtimeperiodselection.SelectAllButton.Visible = True

                objtimeperiodselection.ClearAllButton.Visible = True
                objtimeperiodselection.IsReferenceTimePeriod = False
                objtimeperiodselection.Text = trvCompTimeSelection.SelectedNode.Parent.Text
                objtimeperiodselection.PeriodLabel.Text = "Select time periods for" + Space(1) + trvCompTimeSelection.SelectedNode.Text
                objtimeperiodselection.ShowDialog()
                If objtimeperiodselection.DialogResult = Windows.Forms.DialogResult.OK Then
                    Dim objlistTimeperiods_tobeApplied As New List(Of String)
                    For Each itm As String In objtimeperiodselection.TimeSelectionList.CheckedItems
                        If Not objlistTimeperiods_tobeApplied.Contains(itm) Then
                            objlistTimeperiods_tobeApplied.Add(itm)
                        End If
                    Next
                    Call AddTimePeriodtoDomainCompared(trvCompTimeSelection.SelectedNode, objlistTimeperiods_tobeApplied)

                End If
            End If

        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdAddComparedTimeByreports.Click")
        End Try
    End Sub
#Region "Public Methods_AddComparedTimeperiod"
    ''' <summary>
    ''' Returns True only when at least one server node was found under the reference report nodes
    ''' and each of them has one or more time-period children. It returns False as soon as a server
    ''' without periods is met, and also when there are no report nodes or no server nodes.
    ''' </summary>
    Public Function IsTimeSelectedForAllReference() As Boolean
        Dim timeselectedall As Boolean = False
        Try
            For Each refnode As TreeNode In trvRefServerTimeSelByreports.Nodes()
                If refnode.Name = "Reftimeperiodreport" + refnode.Text Then
                    ' Looking the node up by its own key returns the first top-level node with
                    ' that key, which is refnode unless two reports share the same text.
                    For Each Subnode As TreeNode In trvRefServerTimeSelByreports.Nodes("Reftimeperiodreport" + refnode.Text).Nodes()
                        If Subnode.Nodes.Count > 0 Then
                            timeselectedall = True

                        Else
                            timeselectedall = False
                            Exit Function
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsTimeSelectedForAllReference")
        End Try
        Return timeselectedall
    End Function

    ''' <summary>
    ''' Same test as IsTimeSelectedForAllReference, applied to the compared tree: True only if some
    ''' server exists and every server under a report node has at least one period.
    ''' </summary>
    Public Function IsTimeSelectedForAllCompared() As Boolean
        Dim timeselectedall As Boolean = False
        Try
            For Each refnode As TreeNode In trvCompTimeSelection.Nodes()
                If refnode.Name = "Comptimeperiodreport" + refnode.Text Then
                    For Each Subnode As TreeNode In trvCompTimeSelection.Nodes("Comptimeperiodreport" + refnode.Text).Nodes()
                        If Subnode.Nodes.Count > 0 Then
                            timeselectedall = True

                        Else
                            timeselectedall = False
                            Exit Function
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsTimeSelectedForAllCompared")
        End Try
        Return timeselectedall
    End Function

    ''' <summary>
    ''' Removes whichever node is selected along with its children; the Remove button is enabled
    ''' only for time-period nodes.
    ''' </summary>
    Private Sub OnRemoveSelectedNodeClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        trvCompTimeSelection.SelectedNode.Remove()
    End Sub

    ''' <summary>
    ''' Applies the given periods to every compared server that has exported data for all of them.
    ''' Servers where ISItemPresent_InList reports any of the periods missing are gathered per
    ''' report, shown in a validation dialog, and then skipped entirely, so they receive none of the
    ''' periods.
    ''' </summary>
    Public Sub ApplyTimePeriodAccrossDomainsCompared(ByVal itemtoapply As List(Of String))
        Dim comparedtimenodes As New List(Of String)
        Dim objdialogshowitemmissing As New ValidationDialog
        Dim comparednodelist As New List(Of String)
        Try
            For Each selectednode As TreeNode In trvCompTimeSelection.Nodes()
                If selectednode.Name = "Comptimeperiodreport" + selectednode.Text Then
                    For Each subnode As TreeNode In trvCompTimeSelection.Nodes("Comptimeperiodreport" + selectednode.Text).Nodes()
                        Dim objlisttimeperiods As New List(Of String)
                        Dim serverReportKey As String = String.Empty
                        serverReportKey = subnode.Text + "-" + selectednode.Text
                        objlisttimeperiods = GetExportedTimeperiods(serverReportKey)
                        For Each base As String In itemtoapply
                            If ISItemPresent_InList(base, objlisttimeperiods) = False Then
                                ' A server is recorded once per report even if several of the
                                ' requested periods are missing for it.
                                If Not comparedtimenodes.Contains(subnode.Text) Then
                                    comparedtimenodes.Add(subnode.Text)
                                End If
                            End If
                        Next
                    Next
                End If
                ' Called for every top-level node, including ones that are not report nodes, in
                ' which case the list is empty. The list is cleared afterwards so each report's
                ' group holds only its own servers.
                Call AddItemsAsGroup(selectednode.Text, comparedtimenodes, objdialogshowitemmissing)
                comparedtimenodes.Clear()
            Next

            If objdialogshowitemmissing.ReportList.Items.Count > 0 Then
                objdialogshowitemmissing.MessageLabel.Text = "The following shows the list of reports with servers/domains that don't have any data for the selected time period.Time period will be applied only to applicable servers"
                objdialogshowitemmissing.Text = "Report list"
                objdialogshowitemmissing.Height = 350
                objdialogshowitemmissing.ShowDialog()

            End If
            ' None covers the case where no server was missing and the dialog was never shown, so
            ' application still goes ahead; cancelling a shown dialog skips applying altogether.
            If objdialogshowitemmissing.DialogResult = Windows.Forms.DialogResult.OK Or objdialogshowitemmissing.DialogResult = Windows.Forms.DialogResult.None Then
                Dim itemstoignore As New List(Of String)
                Call FilterInvalidListItems(objdialogshowitemmissing, itemstoignore)
                Call ApplyItemsToApplicableList(itemtoapply, itemstoignore)
            End If

        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ApplyTimePeriodAccrossDomainsCompared")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a key of item text, a hyphen and group name for every listed item to the caller's list,
    ''' once each. These keys match the server-report keys checked in ApplyItemsToApplicableList
    ''' only when items carry server text and groups are named by report text.
    ''' </summary>
    Public Sub FilterInvalidListItems(ByVal objdialog As ValidationDialog, ByRef comparedlist As List(Of String))
        Try
            For Each group As ListViewGroup In objdialog.ReportList.Groups
                For Each lsv As ListViewItem In group.Items
                    If Not comparedlist.Contains(lsv.Text + "-" + group.Name) Then
                        comparedlist.Add(lsv.Text + "-" + group.Name)
                    End If
                Next
            Next
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FilterInvalidListItems")
        End Try
    End Sub
    ''' <summary>
    ''' Adds the full set of periods to each server under each report node, except servers whose
    ''' server-report key appears in the ignore list.
    ''' </summary>
    Public Sub ApplyItemsToApplicableList(ByVal itemstoapply As List(Of String), ByVal itemstoignore As List(Of String))
        Try

            For Each selectednode As TreeNode In trvCompTimeSelection.Nodes()
                If selectednode.Name = "Comptimeperiodreport" + selectednode.Text Then
                    For Each subnode As TreeNode In trvCompTimeSelection.Nodes("Comptimeperiodreport" + selectednode.Text).Nodes()
                        If ISItemPresent_InList(subnode.Text + "-" + selectednode.Text, itemstoignore) = False Then
                            Call Me.AddTimePeriodtoDomainCompared(subnode, itemstoapply)
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ApplyItemsToApplicableList")
        End Try
    End Sub

    ''' <summary>
    ''' Sets every item whose Checked equals check to changeto; passing True and False unchecks all
    ''' checked items and leaves unchecked ones alone.
    ''' </summary>
    Private Sub SetCheckedStateForItems(ByVal lsv As ListView, ByVal check As Boolean, ByVal changeto As Boolean)
        Try
            For Each itm As ListViewItem In lsv.Items
                If itm.Checked = check Then
                    itm.Checked = changeto
                End If
            Next
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ClearAllItems")
        End Try
    End Sub

    ''' <summary>
    ''' Collapses the second panel of spCon3ByArchives and shows toolstripShowReport;
    ''' OnExpandSecondPanelClick reverses both.
    ''' </summary>
    Private Sub OnCollapseSecondPanelClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TlbutHide.Click
        Try
            spCon3ByArchives.Panel2Collapsed = True
            toolstripShowReport.Visible = True
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ToolStripButton3_Click")
        End Try
    End Sub

    Private Sub OnExpandSecondPanelClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolstripShow.Click
        Try
            spCon3ByArchives.Panel2Collapsed = False
            toolstripShowReport.Visible = False
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "toolstripShowReports_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Collapses the compared-reports panel and shows ToolStripShowCompReports as the way back;
    ''' OnExpandCompReportsPanelClick restores it.
    ''' </summary>
    Private Sub OnCollapseCompReportsPanelClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ActionButton.Click
        Try
            spcontComparebyArchiveSeleItems.Panel2Collapsed = True
            ToolStripShowCompReports.Visible = True
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ToolStripButton2_Click_2")
        End Try
    End Sub

    Private Sub OnExpandCompReportsPanelClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextButton.Click
        Try
            spcontComparebyArchiveSeleItems.Panel2Collapsed = False
            ToolStripShowCompReports.Visible = False
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ToolStripButton3_Click_1")
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when the box becomes checked, unchecking every archive list item; unchecking the
    ''' box changes nothing.
    ''' </summary>
    Private Sub OnClearAllCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If OptionCheckBox.Checked Then
                Call SetCheckedStateForItems(ArchiveListView, True, False)
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkClearAll_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds trv as a root node, one child per non-empty category, and under each category every
    ''' archive name that contains that category text. The match is a case-sensitive substring test,
    ''' so categories Perm and Share with names PermA and ShareB put PermA under Perm and ShareB
    ''' under Share. A name containing several categories appears under each of them.
    ''' </summary>
    Private Sub LoadArchiveNamesTree(ByVal categories As List(Of String), ByVal archiveNames As List(Of String), ByVal rootText As String, ByVal trv As TreeView)
        Try
            trv.Nodes.Clear()
            ' With no archive names the tree gets only a root node carrying the no-reports
            ' message, whatever categories were passed.
            If archiveNames.Count <> 0 Then
                trv.Nodes.Add("ArchiveNamesRootNode", rootText)
                For Each category As String In categories
                    If category <> "" Then
                        trv.Nodes("ArchiveNamesRootNode").Nodes.Add("ArchiveNamesSubNodes" + category, category)
                        For Each archiveName As String In archiveNames
                            If Not String.IsNullOrEmpty(archiveName) Then
                                If archiveName.Contains(category) Then
                                    ' Node keys keep a name from being added twice under the same
                                    ' category when the list holds duplicates.
                                    If Not trv.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + category).Nodes.ContainsKey("ArchiveNamesSubNodes1" + archiveName) Then
                                        trv.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + category).Nodes.Add("ArchiveNamesSubNodes1" + archiveName, archiveName)
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
            Else
                trv.Nodes.Add("ArchiveNamesRootNode", "There are no reports available for the selected item")
            End If
            trv.ExpandAll()
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadTreeviewItemsbyCategory")
        End Try
    End Sub

#End Region
#End Region
#End Region

End Class
End Namespace
