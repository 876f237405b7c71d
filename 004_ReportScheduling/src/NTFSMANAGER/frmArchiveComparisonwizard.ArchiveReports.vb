' Drives the report-selection steps of the archive comparison wizard form. Checking archives in
' the list views rebuilds the report trees. The compared-archive tree keeps only reports that
' exist as CSV files in every compared archive. Report names come from the archive folders, an
' ADODB archive database or an XML settings file, and are grouped by the text before their first
' hyphen. Checked report nodes fill a grid whose extra columns depend on the report-type combo.
' The Start and Export methods close the wizard and pass the collected inputs to a new
' frmComparison. ShowLoadingDialog sets ItemToLoad and _progressWizard, and Prepare reads both.
Imports NTFSManagerCommon
Imports System.IO
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmArchiveComparisonwizard
    Inherits System.Windows.Forms.Form

#Region "Variables"

    ''' <summary>
    ''' Handles a check change in the compared-archive list. The item whose ImageKey equals
    ''' TempReferenceArchive cannot be checked: it is unchecked again, painted red and a message is
    ''' shown.
    ''' </summary>
    Private Sub OnArchiveListItemChecked(sender As Object, e As System.Windows.Forms.ItemCheckedEventArgs) Handles ArchiveListView.ItemChecked
        Dim archiveReports As New List(Of String)
        Dim reportlist As New List(Of String)
        Dim objbrush As Color
        If e.Item.Checked And e.Item.ImageKey = TempReferenceArchive Then
            e.Item.Checked = False
            e.Item.BackColor = Color.Red
            e.Item.Selected = False
            MessageBox.Show("Please select archive(s) other than reference archive for comparison", "Archive comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ElseIf e.Item.Checked Or e.Item.Checked = False Then
            ' archiveReports receives only the report names present in all compared archives, and
            ' reportlist is derived from that list.
            ShowFilteredReports(archiveReports)
            GetRootCategories(archiveReports, reportlist)
            ' The selected category node's text picks which category to load; with no selection it
            ' falls back to "Archive reports".
            If Not trvArchiveNameCompSelByArchives.SelectedNode Is Nothing Then
                LoadTreeViewItemsByCategory(reportlist, archiveReports, trvArchiveNameCompSelByArchives.SelectedNode.Text, ReportTreeView)
            Else
                LoadTreeViewItemsByCategory(reportlist, archiveReports, "Archive reports", ReportTreeView)
            End If

            ReportTreeView.ExpandAll()
        End If
    End Sub

    ''' <summary>
    ''' Select-all skips the reference archive. When the box is checked, every unchecked item
    ''' becomes checked; when it is cleared, every checked item becomes unchecked.
    ''' </summary>
    Private Sub OnSelectAllCheckedChanged(sender As Object, e As System.EventArgs) Handles OptionCheckBox.CheckedChanged
        Try
            If OptionCheckBox.Checked = True Then
                SelectAllItems(TempReferenceArchive, ArchiveListView, False, True)
            Else
                SelectAllItems(TempReferenceArchive, ArchiveListView, True, False)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckSelectall_CheckedChanged")
        End Try

    End Sub

    ''' <summary>
    ''' Items whose ImageKey equals strGroupname are left alone. Only items whose current state
    ''' equals CheckedTobeChanged are set to seletechanges, so an item already in the target state
    ''' is never reassigned.
    ''' </summary>
    Private Sub SelectAllItems(ByVal strGroupname As String, ByVal lst As Windows.Forms.ListView, ByVal CheckedTobeChanged As Boolean, ByVal seletechanges As Boolean)
        Try
            For Each lv As ListViewItem In lst.Items
                If lv.ImageKey <> strGroupname Then
                    If lv.Checked = CheckedTobeChanged Then lv.Checked = seletechanges
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SelectAllItems")
        End Try

    End Sub

    ''' <summary>
    ''' Closes the wizard first, then hands one set of inputs to a new comparison form and lets
    ''' Intalizeresultwindow open its results.
    ''' </summary>
    Public Sub StartProcedure(ByVal objInputs As ComparisonInputs)
        Me.Close()
        Dim obj As frmComparison = New frmComparison
        obj.CompareParmater = objInputs
        Intalizeresultwindow(obj)
    End Sub

    ''' <summary>
    ''' Same flow as StartProcedure, but for a list of per-report inputs, which goes into
    ''' ReportCompareParameters.
    ''' </summary>
    Public Sub StartProcedure_ForReports(ByVal objInputs As List(Of ComparisonInputs))
        Me.Close()
        Dim obj As frmComparison = New frmComparison
        obj.ReportCompareParameters = objInputs
        IntalizeresultwindowByReports(obj)
    End Sub

    ''' <summary>
    ''' Export paths skip the result window and call ExportDetails on the new form directly.
    ''' </summary>
    Public Sub StartExporting(ByVal objInputs As ComparisonInputs)
        Me.Close()
        Dim obj As frmComparison = New frmComparison
        obj.CompareParmater = objInputs
        obj.ExportDetails()
    End Sub

    Public Sub StartExporting_ForReports(ByVal objInputs As List(Of ComparisonInputs))
        Me.Close()
        Dim obj As frmComparison = New frmComparison
        obj.ReportCompareParameters = objInputs
        obj.ExportDetails()
    End Sub

    ''' <summary>
    ''' Builds the union of CSV report names across the compared archives, then keeps each name
    ''' whose per-archive score adds up to the archive count. The caller's list is not cleared, but
    ''' names already in it are not added twice. With no compared archives, the union is empty and
    ''' nothing is added.
    ''' </summary>
    Public Sub ShowFilteredReports(ByRef validreportlist As List(Of String))
        Dim selectedreports As New List(Of String)
        Dim repotnames As New List(Of String)
        Dim commonfilefoldercount As Int64
        Dim diretory As String

        Try
            selectedreports.Clear()

            GetComparedArchives(selectedreports)
            For Each selitem As String In selectedreports
                LoadCommonfiles(selitem, repotnames)
            Next

            For Each item As String In repotnames
                ' The counter is reset for each report name. Each archive that has the report adds
                ' one and each archive that lacks it subtracts one.
                commonfilefoldercount = 0
                Dim existance As Boolean = False
                Dim lvitem As New ListViewItem()
                For Each diretory In selectedreports
                    If HasComparedArchive(diretory, item) Then
                        existance = True
                        commonfilefoldercount += 1
                    Else
                        existance = False
                        commonfilefoldercount -= 1
                    End If
                Next


                ' Because each miss subtracts one, the count can reach selectedreports.Count only
                ' when every archive has the report. With 3 archives and the report in all 3, the
                ' count is 3 = 3 and the name is kept. With the report in 2 of 3, the count is 1
                ' and the name is dropped.
                If existance = True Then
                    If commonfilefoldercount = selectedreports.Count Then
                        If Not validreportlist.Contains(item) Then
                            validreportlist.Add(item)
                        End If
                    End If
                End If

            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ShowFilteredReports")
        End Try
    End Sub

    ''' <summary>
    ''' Adds the base name of each .csv file directly inside path to grp, skipping names already
    ''' present (List.Contains compares case-sensitively). A missing directory adds nothing, and
    ''' errors are shown in a message box.
    ''' </summary>
    Public Sub LoadCommonfiles(ByVal path As String, ByRef grp As List(Of String))
        Dim strfile As String
        Try
            If (System.IO.Directory.Exists(path)) Then
                For Each strfile In System.IO.Directory.GetFiles(path, "*.csv")
                    If Not grp.Contains(System.IO.Path.GetFileNameWithoutExtension(strfile)) Then
                        grp.Add(System.IO.Path.GetFileNameWithoutExtension(strfile))
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "LoadCommonfiles")
        End Try
    End Sub

    ''' <summary>
    ''' When a reference archive is checked, its ImageKey is used as the folder to read. If any of
    ''' the four standard categories appears, the category tree is built; otherwise the
    ''' archive-names tree is built. If trvRefNameSelByArchives has no selected node, the exception
    ''' is caught and logged.
    ''' </summary>
    Private Sub OnArchiveSelectionChanged(sender As Object, e As System.Windows.Forms.ItemCheckedEventArgs) Handles lstRefArchiveNameSelectionByArchives.ItemChecked
        Dim archiveReports As New List(Of String)
        Dim reportlist As New List(Of String)
        Try
            If (e.Item.Checked) Then
                Call DomainTreeHelpers.LoadFiles(e.Item.ImageKey, archiveReports)
                Call GetRootItemsForReports(e.Item.ImageKey, reportlist)
                If reportlist.Contains("Permission") Or reportlist.Contains("Domains") Or reportlist.Contains("Shares and Resources") Or reportlist.Contains("User and Groups") Then
                    LoadTreeViewItemsByCategory(reportlist, archiveReports, trvRefNameSelByArchives.SelectedNode.Text, trvReportlistRefSeleByArchives)
                Else
                    LoadArchiveNamesTree(reportlist, archiveReports, trvRefNameSelByArchives.SelectedNode.Text, trvReportlistRefSeleByArchives)
                End If

                ' Hands the newly checked item to CheckOnlyItem after its tree is loaded.
                CheckOnlyItem(lstRefArchiveNameSelectionByArchives, e.Item)
            End If
            ' Runs on both check and uncheck, so the tree is expanded even when nothing was
            ' reloaded.
            trvReportlistRefSeleByArchives.ExpandAll()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "lstRefArchiveNameSelectionByArchives")
        End Try
    End Sub
    ''' <summary>
    ''' Has no Handles clause. It refuses a check on the item whose ImageKey equals _exportFolder,
    ''' the same way the reference archive is refused above.
    ''' </summary>
    Private Sub OnReferenceArchiveItemChecked(sender As Object, e As System.Windows.Forms.ItemCheckedEventArgs)
        If e.Item.Checked And e.Item.ImageKey = _exportFolder Then
            e.Item.Checked = False
            e.Item.BackColor = Color.Red
            e.Item.Selected = False
            MessageBox.Show("Please select archive(s) other than reference archive for comparison", "Archive comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        Dim objbrush As Color

    End Sub

    ''' <summary>
    ''' ItemToLoad must be set before the dialog is shown, because Prepare reads it to decide what
    ''' to load. The dialog runs as a modal marquee with its cancel button hidden and disabled, and
    ''' this form is its data collector.
    ''' </summary>
    Private Sub ShowLoadingDialog(ByVal itemName As String)
        ItemToLoad = itemName
        Dim ctlAnalysis As New ProgressDialogForm

        ctlAnalysis.ProgressControl.Style = ProgressBarStyle.Marquee
        ctlAnalysis.CancelButton.Visible = False

        _progressWizard = New ReportScheduling.ProgressDialogController()
        _progressWizard.ProgressDialog = ctlAnalysis
        _progressWizard.DataCollectorObject = Me

        _progressWizard.ShowCancelButton(False)
        _progressWizard.CancelButtonEnabled = False

        _progressWizard.ShowProgressBar(False)
        _progressWizard.ShowDialog()
    End Sub

    ''' <summary>
    ''' Only "Start" does any work, by running InitializeWizard. The other listed keys and any
    ''' unknown key just close the dialog. If _progressWizard was never created, the exception is
    ''' logged.
    ''' </summary>
    Public Sub Prepare()
        Try
            _progressWizard.SetTitle("Loading...")
            _progressWizard.SetReportDescription("Initializing comparison wizard...")

            Select Case ItemToLoad
                Case "Start"
                    InitializeWizard()
                Case "LoadResults"
                Case "LoadComboresults"
                Case "Export"

            End Select

            _progressWizard.SetTitle("Closing...")
            _progressWizard.CloseDialog()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Prepare")
        End Try

    End Sub

    ''' <summary>
    ''' Maps each CSV file in path to its report category and adds each new category once. grp is
    ''' passed ByVal, but the caller still sees the additions because only the reference is copied.
    ''' </summary>
    Private Sub GetRootItemsForReports(ByVal path As String, ByVal grp As List(Of String))
        Dim strfile As String
        Dim _Category As String
        Try
            If Directory.Exists(path) Then
                For Each strfile In Directory.GetFiles(path, "*.csv")
                    ' Reset for each file so a category from the previous file cannot carry over
                    ' if none is assigned.
                    _Category = String.Empty
                    DomainTreeHelpers.GetCategoryForReports(System.IO.Path.GetFileNameWithoutExtension(strfile), "", _Category)
                    If Not grp.Contains(_Category) Then grp.Add(_Category)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetRootItemsForReports")
        End Try
    End Sub


    ''' <summary>
    ''' Reads the distinct report names for the selected combo category from tblArchiveHistory in
    ''' the database found at Archive.src. ReportRootItems is cleared and gets each new name;
    ''' ReportNames is not cleared and gets each new name's root category. The ADODB objects are
    ''' late-bound through CreateObject.
    ''' </summary>
    Public Sub GetArchiveReports(ByRef ReportNames As List(Of String), ByRef ReportRootItems As List(Of String))

        Dim cnn = Nothing
        Dim strsql As String = String.Empty
        Dim objrs = Nothing
        Dim reportCategory As String

        Dim strSource As String

        Try

            ReportRootItems.Clear()

            cnn = CreateObject("ADODB.Connection")
            objrs = CreateObject("ADODB.RecordSet")

            strSource = "Archive.src"

            If (mGlob.OpenConnection(cnn, NTFSManagerCommon.mGlob.CurrentPath(strSource, True))) Then
                ' The category value goes through mGlob.Quotes before being placed in the SQL. If
                ' no combo item is selected, the ToString call throws and the error is logged.
                strsql = "Select distinct  [ReportName] from [tblArchiveHistory] where [ReportCategory]=" & mGlob.Quotes(CboRepSelByreports.SelectedItem.ToString())
                If (mGlob.OpenRecordSet(objrs, strsql, cnn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)) Then

                    While (Not objrs.eof)
                        If Not ReportRootItems.Contains(objrs("ReportName").Value) Then
                            ReportRootItems.Add(objrs("ReportName").Value)

                            reportCategory = String.Empty
                            Call GetRootCategory(objrs("ReportName").Value, reportCategory)

                            If Not ReportNames.Contains(reportCategory) Then ReportNames.Add(reportCategory)

                        End If
                        objrs.MoveNext()
                    End While
                End If
                ' The recordset is closed only when the connection opened, but CloseConnection is
                ' called either way.
                mGlob.CloseRecordset(objrs, True)
            End If
            mGlob.CloseConnection(cnn)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetArchiveReports")
        Finally
            If cnn IsNot Nothing Then cnn = Nothing
            If objrs IsNot Nothing Then objrs = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Reads the XML settings file into a DataSet and filters its first table by ReportCategory.
    ''' Each distinct value from column index 3 of the matching rows goes into grp, which is cleared
    ''' first.
    ''' </summary>
    Public Sub GetArchiveReports1(ByRef grp As List(Of String))

        Dim _xmlFilePath As String
        Dim _dsArchiveReports As New DataSet("Test")
        Dim Resultrows1() As DataRow
        Dim _archivereportname As String = String.Empty

        Try


            grp.Clear()
            _dsArchiveReports.ReadXml(NTFSManagerCommon.mGlob.CurrentPath("NTFSAUDITOREXPORTSETTINGS.XML", True))
            ' Single quotes are doubled for the DataTable filter syntax: a category Server's
            ' becomes 'Server''s'.
            Resultrows1 = _dsArchiveReports.Tables(0).Select("[ReportCategory]='" & CboRepSelByreports.SelectedItem.ToString().Replace("'", "''") & "'")

            For Each resultrow In Resultrows1
                _archivereportname = String.Empty

                If Not grp.Contains(resultrow(3).ToString()) Then grp.Add(resultrow(3).ToString())

            Next


        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetArchivesName")
        End Try
    End Sub


    ''' <summary>
    ''' Replaces grp with the distinct root categories of the given report names.
    ''' </summary>
    Public Sub GetArchiveRootCategory(ByVal reportlist As List(Of String), ByRef grp As List(Of String))
        Dim Rootname As String
        Try
            grp.Clear()
            For Each item As String In reportlist
                Rootname = String.Empty
                Call GetRootCategory(item, Rootname)
                If Not grp.Contains(Rootname) Then grp.Add(Rootname)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetArchivesName")
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the text before the first hyphen, because the split is limited to 2 parts.
    ''' "Permission-Folder-Report" gives "Permission", and "Domains - Users" gives "Domains " with
    ''' its trailing space. A name with no hyphen is returned whole.
    ''' </summary>
    Public Sub GetRootCategory(ByVal ReportName As String, ByRef Rootname As String)
        Dim values() As String
        Try
            ' And does not short-circuit, so a Nothing ReportName still reaches Contains. The
            ' exception goes to the message box and Rootname is left unchanged.
            If ReportName <> "" And ReportName.Contains("-") Then
                values = Split(ReportName, "-", 2)
                Rootname = values(0)

            Else
                Rootname = ReportName
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetRootCategory_For_StandardReports")
        End Try
    End Sub

    ''' <summary>
    ''' Same split-at-first-hyphen rule as GetRootCategory.
    ''' </summary>
    Public Sub GetRootCategory_ForDomainReports(ByVal ReportName As String, ByRef Rootname As String)

        Dim values() As String
        Try
            If ReportName <> "" And ReportName.Contains("-") Then
                values = Split(ReportName, "-", 2)
                Rootname = values(0)

            Else
                Rootname = ReportName
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetRootCategory_For_StandardReports")
        End Try
    End Sub

    ''' <summary>
    ''' Same split-at-first-hyphen rule as GetRootCategory.
    ''' </summary>
    Public Sub GetRootCategory_ForServerReports(ByVal ReportName As String, ByRef Rootname As String)

        Dim values() As String
        Try
            If ReportName <> "" And ReportName.Contains("-") Then
                values = Split(ReportName, "-", 2)
                Rootname = values(0)

            Else
                Rootname = ReportName
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetRootCategory_For_StandardReports")
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the text before the first "(". "Server1 (C$)" gives "Server1 " with its trailing
    ''' space, and a name with no parenthesis is returned whole.
    ''' </summary>
    Public Sub GetKey_FromServerReports(ByVal ReportName As String, ByRef Rootname As String)

        Dim values() As String
        Try
            If ReportName <> "" And ReportName.Contains("(") Then
                values = Split(ReportName, "(", 2)
                Rootname = values(0)

            Else
                Rootname = ReportName
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetRootCategory_For_StandardReports")
        End Try
    End Sub

    ''' <summary>
    ''' Changing the report type rebuilds the report tree and removes every grid row and column;
    ''' AddItemsToGridView recreates the columns it needs later.
    ''' </summary>
    Private Sub ClearReportSelection(sender As Object, e As System.EventArgs) Handles CboRepSelByreports.SelectedIndexChanged
        InitializeForReports(trvRepSelByreports)
        dgServerSelByreports.Rows.Clear()
        dgServerSelByreports.Columns.Clear()
    End Sub

    ''' <summary>
    ''' Next is enabled only while some report node is checked.
    ''' </summary>
    Private Sub OnTreeViewAfterCheck(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles trvRepSelByreports.AfterCheck
        cmdNext.Enabled = IsAnyNodeSelected(trvRepSelByreports)
    End Sub

    ''' <summary>
    ''' Acts only on nodes named "ArchiveNamesSubNodes" plus their own text. It sets IsUserInput
    ''' before pushing the node's check state to its children.
    ''' </summary>
    Private Sub OnTreeNodeMouseClick2(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles trvRepSelByreports.NodeMouseClick
        If e.Node.Name = "ArchiveNamesSubNodes" & e.Node.Text Then
            IsUserInput = True

            If (e.Node.Checked) Then
                CheckChildNodes_ReportSelection(trvRepSelByreports, True, e.Node)
            ElseIf Not (e.Node.Checked) Then
                CheckChildNodes_ReportSelection(trvRepSelByreports, False, e.Node)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Looks only at top-level nodes and their immediate children, so a checked node two or more
    ''' levels down is not seen. If an error is caught, the function returns the default False.
    ''' </summary>
    Private Function IsAnyNodeSelected(ByVal treVW As TreeView) As Boolean
        Dim treVWNode As TreeNode
        Dim _bNodeSelected As Boolean = False
        Try

            For Each treVWNode In treVW.Nodes
                If treVWNode.Checked Then
                    _bNodeSelected = True
                    Exit For
                ElseIf HasCheckedSubNode(treVWNode) Then
                    _bNodeSelected = True
                    Exit For
                End If
            Next
            Return _bNodeSelected
        Catch ex As Exception
            MessageBox.Show(ex.Message, "IsNodeSelected")
        End Try
    End Function
    ''' <summary>
    ''' Checks only the direct children of objNode, not deeper descendants.
    ''' </summary>
    Private Function HasCheckedSubNode(ByVal objNode As TreeNode) As Boolean
        Dim subNode As TreeNode
        Dim _bSubNodeFound As Boolean = False
        Try

            For Each subNode In objNode.Nodes
                'search immediate subnodes
                If subNode.Checked Then
                    _bSubNodeFound = True
                    Exit For
                End If

            Next subNode
        Catch ex As Exception
            MessageBox.Show(ex.Message, "SearchSubnodes")
        End Try
        Return _bSubNodeFound
    End Function

    ''' <summary>
    ''' Has no Handles clause; it hides the second panel of spCon3ByArchives.
    ''' </summary>
    Private Sub CollapseSecondPanel(sender As Object, e As System.EventArgs)
        spCon3ByArchives.Panel2Collapsed = True
    End Sub

    ''' <summary>
    ''' Each top-level node's children are found by looking up the key "ArchiveNamesSubNodes" plus
    ''' its text in the top-level collection. If no node has that key, the lookup yields Nothing and
    ''' the error is shown in a message box. Checked child texts are gathered without duplicates and
    ''' then pushed to the grid.
    ''' </summary>
    Public Sub LoadSelectedreportsinTreeview(ByVal trvReference As System.Windows.Forms.TreeView, ByRef selectedreports As List(Of String))
        Try
            selectedreports.Clear()
            For Each parentNode As TreeNode In trvReference.Nodes
                For Each childnode As TreeNode In trvReference.Nodes.Item("ArchiveNamesSubNodes" & parentNode.Text).Nodes
                    If childnode.Checked Then
                        If Not selectedreports.Contains(childnode.Text) Then selectedreports.Add(childnode.Text)
                    End If

                Next
            Next
            AddItemsToGridView(selectedreports, dgServerSelByreports)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "LoadSelectedreportsinGridView")
        End Try
    End Sub
    ''' <summary>
    ''' Works on dgServerSelByreports regardless of the gridview argument. With an empty list, only
    ''' the ReportName column is ensured: existing rows are not removed and no other columns are
    ''' added.
    ''' </summary>
    Public Sub AddItemsToGridView(ByVal itemlist As List(Of String), ByVal gridview As DataGridView)
        Try
            If dgServerSelByreports.Columns.Contains("ReportName") = False Then
                dgServerSelByreports.Columns.Add("ReportName", "Report Name")
            End If
            If itemlist.Count > 0 Then
                For Each item As String In itemlist
                    Dim str(0) As String
                    str(0) = item

                    ' Adds a row only for reports not already in the grid.
                    ' RemoveUnwnatedReports_GridView then receives the full list.
                    If isItemPresentInGridView(item) = False Then
                        dgServerSelByreports.Rows.Add(str)
                    End If
                    str = Nothing

                Next
                RemoveUnwnatedReports_GridView(itemlist)
                ' SelectedItem is an Object, so this compares it to a string through late binding.
                ' Domain reports get reference and compared domain columns at positions 1 and 2;
                ' server reports get the matching server columns.
                If (CboRepSelByreports.SelectedItem = "Domain reports") Then
                    If Not dgServerSelByreports.Columns.Contains("Refdomain") Then
                        AddTextColumn("Reference domain", "Refdomain", 1)
                    End If

                    If Not dgServerSelByreports.Columns.Contains("Compdomain") Then
                        AddTextColumn("Compared domain(s)", "Compdomain", 2)
                    End If
                ElseIf (CboRepSelByreports.SelectedItem = "Server reports") Then
                    If Not dgServerSelByreports.Columns.Contains("Refserver") Then
                        AddTextColumn("Reference Server", "Refserver", 1)

                    End If

                    If Not dgServerSelByreports.Columns.Contains("Compserver") Then
                        AddTextColumn("Compared Servers", "Compserver", 2)
                    End If
                End If
                FillEmptyCellsWithAdd()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "AddItemsToGridView")
        End Try
    End Sub
    ''' <summary>
    ''' Scans the grid rows in order and stops at the first ReportName cell equal to item. Any
    ''' exception is swallowed and the flag reached so far is returned.
    ''' </summary>
    Public Function isItemPresentInGridView(ByVal item As String) As Boolean
        Dim flag As Boolean = False
        Try
            For Each Row As DataGridViewRow In dgServerSelByreports.Rows
                If Row.Cells("ReportName").Value = item Then
                    flag = True
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try
        Return flag
    End Function

#End Region

End Class
End Namespace
