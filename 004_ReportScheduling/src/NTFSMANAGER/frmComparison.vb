' Compares report CSV files from a reference archive folder against one or more compared archive
' folders and shows the added, deleted and modified records in a grid, with HTML export and print
' preview. Each step runs behind a modal progress dialog: LoadthereporttData stores an event id,
' hands this form to a new dialog controller as its data collector and shows it, and Prepare runs
' the step that EventId names and then closes the dialog. A single-archive comparison fills
' CompareSpecifiedtable, while "Compare all" merges every archive's results into Comparedata, and
' SetDatasource binds one of those tables according to the selected tab. Itemdictionary maps combo
' display text back to archive paths, so LoadAnalyzerwindow must fill it before
' GetItemfromdictionary or the export methods can resolve the compared archive. Batch export
' (ExportDetails to ExportWithStatus) bypasses the grid and writes one HTML file per report and
' compared archive into a timestamped folder.
Imports System.IO
Imports System.Text
Imports ReportScheduling
Namespace NTFSMANAGER
Public Class frmComparison
    ''' <summary>
    ''' Tag passed with every WriteToLog call in this class, next to a method label, so log entries
    ''' can be traced back to this form.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSMANAGER-Main-frmComparison"
    ''' <summary>
    ''' Keys are the formatted display text from GetArchiveFormatDetails and values are the raw
    ''' archive folder paths. The extra "Compare all" entry maps to itself. Add throws on a
    ''' duplicate key, so two archives that format to the same text stop LoadAnalyzerwindow at the
    ''' second one.
    ''' </summary>
    Public Itemdictionary As New Dictionary(Of String, String)
    ''' <summary>
    ''' Results for "Compare all": the Added, Deleted and Modified tables of every compared archive,
    ''' merged by table name into one set.
    ''' </summary>
    Private Comparedata As New DataSet
    ''' <summary>
    ''' Results of comparing the reference archive with the single archive picked in the combo box.
    ''' CompareGivenInputs fills this dataset directly.
    ''' </summary>
    Private CompareSpecifiedtable As New DataSet
    ''' <summary>
    ''' Comparison inputs: reference archive path, list of compared archive paths, report names and
    ''' export folder. All loading and export steps read from it.
    ''' </summary>
    Private _CompareParmater As New ComparisonInputs()
    Private _ReportCompareParameters As New List(Of ComparisonInputs)
    ''' <summary>
    ''' Declared WithEvents so the cancel event reaches objProcessingDlg_onReportCollectionCanceled.
    ''' LoadthereporttData replaces the instance on every call, and VB moves the Handles wiring to
    ''' each new instance on assignment.
    ''' </summary>
    Private WithEvents objProcessingDlg As New ReportScheduling.ProgressDialogController()
    Private objProgressDisplay As New ProgressDialogForm()
    ''' <summary>
    ''' Timestamped folder created by ExportWithStatus. ExportInHTML_Allrecords builds every batch
    ''' file name from it, so it must be set before any batch file is written.
    ''' </summary>
    Private _exportpath As String = String.Empty
    ''' <summary>
    ''' Chooses the branch Prepare runs. It is written by LoadthereporttData just before the dialog
    ''' is shown.
    ''' </summary>
    Private _eventid As String = String.Empty
    ''' <summary>
    ''' Set to True by the dialog's cancel event. ExportWithStatus checks it before each archive
    ''' comparison.
    ''' </summary>
    Private _Cancelled As Boolean = False
    ''' <summary>
    ''' Text of the last report node clicked in the tree. When it is not empty, LoadComboresults
    ''' compares that report instead of the tree's selected node.
    ''' </summary>
    Private _absoluteNode As String = String.Empty

    Public Property AbsoluteNode() As String
        Get
            Return _absoluteNode
        End Get
        Set(ByVal value As String)
            _absoluteNode = value
        End Set
    End Property

    Public Property Cancelled() As Boolean
        Get
            Return _Cancelled
        End Get
        Set(ByVal value As Boolean)
            _Cancelled = value
        End Set
    End Property

    Public Property EventId() As String
        Get
            Return _eventid
        End Get
        Set(ByVal value As String)
            _eventid = value
        End Set
    End Property

    Public Property ExportPath() As String
        Get
            Return _exportpath
        End Get
        Set(ByVal value As String)
            _exportpath = value
        End Set
    End Property


    Public Property CompareParmater() As ComparisonInputs
        Get
            Return _CompareParmater
        End Get
        Set(ByVal value As ComparisonInputs)
            _CompareParmater = value
        End Set
    End Property


    Public Property ReportCompareParameters() As List(Of ComparisonInputs)
        Get
            Return _ReportCompareParameters
        End Get
        Set(ByVal value As List(Of ComparisonInputs))
            _ReportCompareParameters = value
        End Set
    End Property

    ''' <summary>
    ''' Load analysis window
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadthereporttData(sEventId As String, Optional bEnableProgressDisplay As Boolean = False)
        ' Must be assigned before ShowDialog, because Prepare reads EventId while the dialog is
        ' open.
        EventId = sEventId
        ' A fresh progress form is built for each call, separate from the objProgressDisplay
        ' field. The progress bar area is shown only when the caller asks for it, which in this
        ' class is only ExportDetails.
        Dim objprogressDisplay As New ProgressDialogForm()
        objprogressDisplay.ProgressControl.Visible = bEnableProgressDisplay

        ' A new controller per call means the cancel handler always follows the dialog that is
        ' currently open.
        objProcessingDlg = New ReportScheduling.ProgressDialogController()
        objProcessingDlg.ProgressDialog = objprogressDisplay
        objProcessingDlg.DataCollectorObject = Me
        ' The cancel button and progress bar are hidden. Later SetProgress calls from the steps
        ' still go to the controller.
        objProcessingDlg.ShowCancelButton(False)
        objProcessingDlg.CancelButtonEnabled = False
        objProcessingDlg.ShowProgressBar(False)
        ' ShowDialog is modal, so the caller waits here until Prepare (or its error path) calls
        ' CloseDialog.
        objProcessingDlg.ShowDialog()
    End Sub

    ''' <summary>
    ''' Analysis begins here
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Prepare()
        Try
            objProcessingDlg.SetTitle("Loading...")

            ' An EventId that matches none of the cases runs no step, and the dialog is simply
            ' closed below.
            Select Case EventId
                Case "Start"
                    LoadDetails()
                Case "LoadResults"
                    SetDatasource()
                Case "LoadComboresults"
                    LoadComboresults()
                Case "Export"
                    ExportWithStatus()
            End Select

            objProcessingDlg.SetTitle("Closing...")
            ' If any step throws, the error is logged and the dialog is closed in the handler.
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            ' In VB, Err.Number and Err.Description hold the details of the exception just caught.
            ' The dialog is still closed so the modal ShowDialog call returns.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Prepare")
            objProcessingDlg.CloseDialog()
        End Try
    End Sub

    ''' <summary>
    ''' Function to control the load event of the analysis
    ''' </summary>
    ''' <remarks></remarks>
    Public Function LoadDetails() As Boolean
        ' After the window is filled, a default report and archive are selected only if the form
        ' is on screen.
        LoadAnalyzerwindow()
        If Me.Visible Then
            ' Assumes the tree has at least root, category and report levels. An empty tree throws
            ' here, and the exception reaches Prepare's handler, which logs it and closes the
            ' dialog.
            ReportsTree.SelectedNode = ReportsTree.Nodes(0).Nodes(0).Nodes(0)
            ' When this changes the combo selection, SelectedValueChanged fires and
            ' Comparedarchives_Refreshcomparison starts a comparison in a second dialog.
            ComparedArchiveComboBox.SelectedIndex = 0
        End If
    End Function

    ''' <summary>
    ''' Entry function
    ''' </summary>
    ''' <param name="objInputs"></param>
    ''' <remarks></remarks>
    Public Sub PrcStart(ByVal objInputs As ComparisonInputs)
        ' Opens a new instance of this form rather than using the one it is called on, so any
        ' instance can act as a launcher.
        Dim admin As New frmComparison()
        admin.MdiParent = My.Forms.MainForm
        ' Inputs are set before Show so that every later Prepare step on the new window reads
        ' them.
        admin.CompareParmater = objInputs
        admin.Show()
    End Sub

    ''' <summary>
    ''' Loads the treeview for the analysis window
    ''' Loads the archive items
    ''' </summary>
    ''' <param name="archivename"></param>
    ''' <param name="strRootnode"></param>
    ''' <remarks></remarks>
    Private Sub LoadTreeview(ByVal archivename As List(Of String), ByVal strRootnode As String, ByVal sControlTreeView As TreeView)
        ' Builds a three-level tree. The root is keyed "ArchiveNamesRootNode", each distinct root
        ' category gets a child keyed "ArchiveNamesSubNodes" plus the category, and each report
        ' becomes a leaf keyed "ArchiveNamesSubNodes1" plus its name. For example, reports "R1"
        ' and "R2" that both resolve to category "C" give root, then C, then R1 and R2. A Nothing
        ' list leaves only the cleared, empty tree.
        Try
            sControlTreeView.Nodes.Clear()
            If Not archivename Is Nothing Then

                'fill root nodes
                sControlTreeView.Nodes.Add("ArchiveNamesRootNode", strRootnode)
                sControlTreeView.Nodes("ArchiveNamesRootNode").ForeColor = Color.Blue

                For Each item As String In archivename
                    Dim strRoot As String = String.Empty

                    ' GetRootCategoryForStandardReports writes the report's category into strRoot
                    ' through its ByRef argument.
                    DomainTreeHelpers.GetRootCategoryForStandardReports(item, strRoot)

                    ' The category key pattern matters: ReportsTreeView_NodeMouseClick recognises
                    ' category nodes by comparing a node's name with "ArchiveNamesSubNodes" plus
                    ' its text. The ContainsKey checks keep repeated categories and reports from
                    ' being added twice.
                    If Not sControlTreeView.Nodes("ArchiveNamesRootNode").Nodes.ContainsKey("ArchiveNamesSubNodes" & strRoot) Then
                        sControlTreeView.Nodes("ArchiveNamesRootNode").Nodes.Add("ArchiveNamesSubNodes" & strRoot, strRoot)
                        If Not sControlTreeView.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & strRoot).Nodes.ContainsKey("ArchiveNamesSubNodes1" & item) Then
                            sControlTreeView.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & strRoot).Nodes.Add("ArchiveNamesSubNodes1" & item, item)
                        End If

                    Else
                        If Not sControlTreeView.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & strRoot).Nodes.ContainsKey("ArchiveNamesSubNodes1" & item) Then
                            sControlTreeView.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & strRoot).Nodes.Add("ArchiveNamesSubNodes1" & item, item)
                        End If
                    End If

                Next
            End If
            sControlTreeView.ExpandAll()
        Catch ex As Exception
            ' Errors are logged under the label "LoadTreeviewItemsprev", not under this method's
            ' name.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadTreeviewItemsprev")
        End Try
    End Sub

    ''' <summary>
    ''' Compare all
    ''' </summary>
    ''' <param name="SelectedReport"></param>
    ''' <param name="ResultantDataset"></param>
    ''' <remarks></remarks>
    Private Sub IteratempleteEnumerateobjForcompareAll(ByVal SelectedReport As String, ByRef ResultantDataset As DataSet)
        Dim objresult As Object = New Object()
        ' For example, reference "D:\A\Ref" with report "Rpt" gives "D:\A\Ref\Rpt.csv". Only the
        ' compared side changes inside the loop.
        Dim Referencearchivepath As String = CompareParmater.ReferenceArchive & "\" & SelectedReport & ".csv"
        Dim Enumeratercount As Long = 0
        Try
            objProcessingDlg.SetTitle("Loading...")
            objProcessingDlg.SetReportDescription("Loading details of:" & SelectedReport)
            ' Progress runs from 1 to the number of compared archives. With three archives it
            ' reports 1/3, 2/3 and 3/3.
            objProcessingDlg.SetMaxProgressBarValue(CompareParmater.CompareArchive.Count)
            ' Dropping the tables makes the first Merge below recreate them, so earlier results
            ' don't pile up across calls.
            ResultantDataset.Tables.Clear()
            Dim value As String
            For Each value In CompareParmater.CompareArchive
                Dim lstPrimaryKeys As New List(Of String)
                Dim strRoot As String = String.Empty
                objProcessingDlg.SetReportItemDescription("Comparing:" & DomainTreeHelpers.GetArchiveFormatDetails(value))
                DomainTreeHelpers.GetRootCategoryForStandardReports(SelectedReport, strRoot)
                ' The key list depends only on the report's category, so each pass reloads the
                ' same keys from the database.
                GetPrimayKeyList(strRoot, lstPrimaryKeys)
                Dim Resultdataset As New DataSet
                Resultdataset.Clear()
                ' The result used is read back from ArchiveComparer.ComparedDataset on the next
                ' line, not from the dataset passed in here.
                ArchiveComparer.CompareGivenInputs(SelectedReport, Referencearchivepath, value & "\" & SelectedReport & ".csv", lstPrimaryKeys, NTFSManagerCommon.mGlob.CurrentPath("", False), Resultdataset, "Shares")
                Resultdataset = ArchiveComparer.ComparedDataset
                ' Removes the "No data is available" row from each table before merging, so the
                ' merged tables don't gain one placeholder per archive.
                MakeEmptyRowDataset(Resultdataset)
                ' DataSet.Merge matches tables by name. Added, Deleted and Modified rows from
                ' every archive therefore collect in the same three tables, which the first merge
                ' creates.
                ResultantDataset.Merge(Resultdataset)
                Enumeratercount += 1
                Call objProcessingDlg.SetProgress(CInt(Enumeratercount), CompareParmater.CompareArchive.Count)
            Next
            ' With no compared archives there are no tables, so Tables(0) throws and the handler
            ' logs it.
            ResultGrid.DataSource = ResultantDataset.Tables(0)
            ' A new EventArgs instance is never EventArgs.Empty, so the handler calls
            ' SetDatasource directly inside the dialog that is already open instead of opening
            ' another one.
            Call CategoryTabControl_SelectedIndexChanged(objresult, New System.EventArgs)
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadCompareAllDetails")
        End Try
    End Sub

    ''' <summary>
    ''' Compare only specified
    ''' </summary>
    ''' <param name="SelectedReport"></param>
    ''' <param name="ReferenceArchive"></param>
    ''' <param name="ComparedArchive"></param>
    ''' <remarks></remarks>
    Private Sub IteratempleteEnumerateobjForcompareoneReport(ByVal SelectedReport As String, ByVal ReferenceArchive As String, ByVal ComparedArchive As String)

        ' Compares one report between the reference folder and one compared folder. The result
        ' stays in CompareSpecifiedtable for SetDatasource and SetCompareResult.
        Dim objresult As Object = New Object()
        Dim lstPrimaryKeys As New List(Of String)
        Dim strRoot As String = String.Empty
        Try
            objProcessingDlg.SetTitle("Loading...")
            objProcessingDlg.SetReportDescription("Loading details of:" & SelectedReport)
            objProcessingDlg.SetMaxProgressBarValue(1)
            ' Both the rows and the tables are dropped, so CompareGivenInputs starts from an empty
            ' dataset and no table from the previous archive is left behind.
            CompareSpecifiedtable.Clear()
            CompareSpecifiedtable.Tables.Clear()
            DomainTreeHelpers.GetRootCategoryForStandardReports(SelectedReport, strRoot)
            GetPrimayKeyList(strRoot, lstPrimaryKeys)
            ' Both paths follow <folder>\<report>.csv. ReferenceArchive is the raw path from the
            ' text box Tag, and ComparedArchive is the raw path from Itemdictionary.
            ArchiveComparer.CompareGivenInputs(SelectedReport, ReferenceArchive & "\" & SelectedReport & ".csv", ComparedArchive & "\" & SelectedReport & ".csv", lstPrimaryKeys, NTFSManagerCommon.mGlob.CurrentPath("", False), CompareSpecifiedtable, "Shares")
            ' A new EventArgs takes the direct SetDatasource branch of the tab handler, as in the
            ' compare-all method.
            Call CategoryTabControl_SelectedIndexChanged(objresult, New System.EventArgs)
            objProcessingDlg.SetProgress(1, 1)
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadComparisonDetails")
        End Try
    End Sub

    ''' <summary>
    ''' Load analyzer window
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadAnalyzerwindow()
        ' Resets the window for CompareParmater: selects the Added tab, fills the report tree,
        ' shows the reference archive and fills the combo box and Itemdictionary in the same
        ' order. Then it selects the first report and the first archive.
        Try
            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.SetTitle("Loading...")
            objProcessingDlg.SetReportDescription("Loading comparison details")
            ' Both are cleared together because Dictionary.Add would throw on keys left over from
            ' an earlier load.
            Itemdictionary.Clear()
            ComparedArchiveComboBox.Items.Clear()
            ' The tab is set before any results exist. Selecting it can raise the tab handler,
            ' which then finds no tables and shows NoItemPanel.
            CategoryTabControl.SelectedTab = AddedTabPage
            DomainTreeHelpers.LoadTreeviewItemsResultWindowCompareresults(CompareParmater.Absolutereports, "Report list", ReportsTree)
            ReferenceArchiveTextBox.Text = DomainTreeHelpers.GetArchiveFormatDetails(CompareParmater.ReferenceArchive)
            ' Text shows the formatted name, while Tag keeps the raw folder path that comparison
            ' and export code read back.
            ReferenceArchiveTextBox.Tag = CompareParmater.ReferenceArchive

            For Each item As String In CompareParmater.CompareArchive
                Dim itemstring As String = String.Empty
                itemstring = DomainTreeHelpers.GetArchiveFormatDetails(item)
                ComparedArchiveComboBox.Items.Add(itemstring)
                ' A duplicate display string makes Add throw. The outer handler then logs it,
                ' leaving the later archives and the "Compare all" entry out of the combo box.
                Itemdictionary.Add(itemstring, item)
            Next

            Dim Count As Integer = CompareParmater.CompareArchive.Count
            ' The condition is the same as Count > 1, so "Compare all" appears only with two or
            ' more archives. With three archives it becomes the fourth entry, index 3.
            If Count >= 1 And Count <> 1 Then
                ComparedArchiveComboBox.Items.Add("Compare all")
                Itemdictionary.Add("Compare all", "Compare all")
            End If
            ReportsTree.SelectedNode = ReportsTree.Nodes(0).Nodes(0).Nodes(0)
            If ComparedArchiveComboBox.Items.Count > 0 Then
                ' Changing the selection raises SelectedValueChanged, which starts a comparison
                ' through Comparedarchives_Refreshcomparison.
                ComparedArchiveComboBox.SelectedItem = ComparedArchiveComboBox.Items(0)
            End If

        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadAnalyzerwindow")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the comparison
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadComboresults()
        ' Chooses single-archive or compare-all by the combo text. The report is AbsoluteNode when
        ' a report was clicked, or the tree's selected node otherwise.
        Try
            ResultGrid.DataSource = Nothing
            ' Every entry other than the literal "Compare all", including each formatted archive
            ' name, takes the single-archive branch.
            If Not ComparedArchiveComboBox.SelectedItem = "Compare all" Then
                If String.IsNullOrEmpty(AbsoluteNode) Then
                    ' GetItemfromdictionary turns the selected display text back into the archive
                    ' folder path.
                    IteratempleteEnumerateobjForcompareoneReport(ReportsTree.SelectedNode.Text, ReferenceArchiveTextBox.Tag, GetItemfromdictionary())
                Else
                    IteratempleteEnumerateobjForcompareoneReport(AbsoluteNode, ReferenceArchiveTextBox.Tag, GetItemfromdictionary())
                End If
            Else
                If String.IsNullOrEmpty(AbsoluteNode) Then
                    ' Compare-all results are written into the Comparedata field, which
                    ' SetDatasource reads for the "Compare all" entry.
                    IteratempleteEnumerateobjForcompareAll(ReportsTree.SelectedNode.Text, Comparedata)
                Else
                    IteratempleteEnumerateobjForcompareAll(AbsoluteNode, Comparedata)
                End If
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadComboresults")
        End Try
    End Sub

    ''' <summary>
    ''' Start comparison
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub StartComparison()
        ' Uses the text of the first child of the first root node as the report name, whatever is
        ' selected in the tree.
        IteratempleteEnumerateobjForcompareoneReport(ReportsTree.Nodes(0).Nodes(0).Text, ReferenceArchiveTextBox.Tag, GetItemfromdictionary())
    End Sub
    ''' <summary>
    ''' Compare all
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub StartCompareall()
        ' Same report choice as StartComparison, but compares against every archive in
        ' CompareParmater.
        IteratempleteEnumerateobjForcompareAll(ReportsTree.Nodes(0).Nodes(0).Text, Comparedata)
    End Sub


    ''' <summary>
    ''' converts the compared archive's names as a path
    ''' </summary>
    ''' <remarks></remarks>
    Private Function GetItemfromdictionary() As String
        ' Returns "" when nothing is selected (ToString on Nothing throws and is logged) or when
        ' the text is not a key. For the "Compare all" entry it returns the same text, which the
        ' HTML builders test for.
        Dim Archivepath As String = String.Empty
        Try
            Itemdictionary.TryGetValue(ComparedArchiveComboBox.SelectedItem.ToString(), Archivepath)
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "TranslateComparedArchive")
        End Try
        Return Archivepath
    End Function

    ''' <summary>
    ''' EventArgs does not override Equals, so only the shared EventArgs.Empty instance matches. In
    ''' that case a new dialog runs "LoadResults", which calls SetDatasource from Prepare. Calls
    ''' from this class pass a new EventArgs and bind at once.
    ''' </summary>
    Private Sub CategoryTabControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CategoryTabControl.SelectedIndexChanged
        If e.Equals(EventArgs.Empty) Then
            LoadthereporttData("LoadResults", False)
        Else
            SetDatasource()
        End If
    End Sub

    ''' <summary>
    ''' Get
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetCompareResult() As DataTable
        ' Returns the result table for the current tab by position, with 0 for Added, 1 for
        ' Deleted and 2 for Modified. An unknown tab text returns the new empty table. Errors such
        ' as a missing table are logged and the empty table is returned.
        Dim Resulttable As New DataTable
        Try
            Resulttable.Clear()
            If Not ComparedArchiveComboBox.SelectedItem = "Compare all" Then    'specific item is selected
                If CategoryTabControl.SelectedTab.Text = "Added records" Then
                    ' Single-archive tables carry their placeholder text in the first column, so
                    ' LoadEmptyRow (which checks column 0) is used here.
                    LoadEmptyRow(CompareSpecifiedtable.Tables(0))

                    Resulttable = CompareSpecifiedtable.Tables(0)
                ElseIf CategoryTabControl.SelectedTab.Text = "Deleted records" Then
                    LoadEmptyRow(CompareSpecifiedtable.Tables(1))

                    Resulttable = CompareSpecifiedtable.Tables(1)
                ElseIf CategoryTabControl.SelectedTab.Text = "Modified records" Then
                    LoadEmptyRow(CompareSpecifiedtable.Tables(2))

                    Resulttable = CompareSpecifiedtable.Tables(2)
                End If
            Else
                'comparing all
                MakeEmptyRowDataset(Comparedata)

                If CategoryTabControl.SelectedTab.Text = "Added records" Then
                    Resulttable = Comparedata.Tables(0)
                ElseIf CategoryTabControl.SelectedTab.Text = "Deleted records" Then
                    Resulttable = Comparedata.Tables(1)
                ElseIf CategoryTabControl.SelectedTab.Text = "Modified records" Then
                    Resulttable = Comparedata.Tables(2)
                End If
            End If

        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SetCompareResult")
        End Try
        Return Resulttable
    End Function

    ''' <summary>
    ''' Set datasources to the datagridview
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetDatasource()
        ' Binds the grid to the Added, Deleted or Modified table that matches the tab and the
        ' combo mode. When no table is bound, or it is empty, NoItemPanel is brought in front of
        ' the grid.
        Try
            Dim objColPick As DataGridViewColumn
            ' Unbinding first clears the old columns and cell styles, so highlights from an
            ' earlier table don't remain.
            ResultGrid.DataSource = Nothing
            ResultGrid.Refresh()
            objProcessingDlg.SetReportDescription("Loading compared results")
            objProcessingDlg.SetMaxProgressBarValue(1)
            If Not ComparedArchiveComboBox.SelectedItem = "Compare all" Then    'specific item is selected
                If CategoryTabControl.SelectedTab.Text = "Added records" Then
                    ' Tables are looked up by name. A missing table leaves the grid unbound, and
                    ' the row check at the end then shows NoItemPanel.
                    If CompareSpecifiedtable.Tables.Contains("Added") Then
                        LoadEmptyRow(CompareSpecifiedtable.Tables("Added"))
                        ResultGrid.DataSource = CompareSpecifiedtable.Tables("Added")
                    End If
                ElseIf CategoryTabControl.SelectedTab.Text = "Deleted records" Then
                    If CompareSpecifiedtable.Tables.Contains("Deleted") Then
                        LoadEmptyRow(CompareSpecifiedtable.Tables("Deleted"))
                        ResultGrid.DataSource = CompareSpecifiedtable.Tables("Deleted")
                    End If
                ElseIf CategoryTabControl.SelectedTab.Text = "Modified records" Then
                    If CompareSpecifiedtable.Tables.Contains("Modified") Then
                        LoadEmptyRow(CompareSpecifiedtable.Tables("Modified"))
                        ResultGrid.DataSource = CompareSpecifiedtable.Tables("Modified")
                    End If
                    ' Sorting is turned off because HighlightModifiedValues compares rows in pairs
                    ' (0 with 1, 2 with 3), and a user sort would break the pairing.
                    For Each objColPick In ResultGrid.Columns
                        objColPick.SortMode = DataGridViewColumnSortMode.NotSortable
                    Next
                    HighlightModifiedValues()
                End If
                objProcessingDlg.SetProgress(1, 1)
            Else    'compare all is selected
                ' Placeholder rows are removed from every compare-all table before binding, so an
                ' empty result shows NoItemPanel rather than a single text row.
                MakeEmptyRowDataset(Comparedata)
                If CategoryTabControl.SelectedTab.Text = "Added records" Then
                    ResultGrid.DataSource = Comparedata.Tables("Added")
                ElseIf CategoryTabControl.SelectedTab.Text = "Deleted records" Then
                    ResultGrid.DataSource = Comparedata.Tables("Deleted")
                ElseIf CategoryTabControl.SelectedTab.Text = "Modified records" Then
                    ResultGrid.DataSource = Comparedata.Tables("Modified")
                    HighlightModifiedValues()
                End If
                objProcessingDlg.SetProgress(1, 1)
            End If


            ' Zero rows, including the case where nothing was bound, brings NoItemPanel to the
            ' front and hides the grid.
            If ResultGrid.RowCount <= 0 Then
                NoItemPanel.BringToFront()
            Else
                NoItemPanel.SendToBack()
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SetDatasource")
        End Try
    End Sub



    ''' <summary>
    ''' Empties a table whose only row is the "No data is available" placeholder in its first
    ''' column. For example, one placeholder row becomes zero rows, while a table with two rows is
    ''' left as it is. The table object is changed in place, so every holder of it sees the removal.
    ''' </summary>
    Private Sub LoadEmptyRow(ByRef datatableinput As DataTable)
        Try
            If Not datatableinput Is Nothing Then
                If datatableinput.Rows.Count = 1 Then
                    If datatableinput.Rows(0)(0).ToString() = "No data is available" Then

                        datatableinput.Rows.RemoveAt(0)

                    End If
                End If
            End If

        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadEmptyRow")
        End Try
    End Sub

    ''' <summary>
    ''' Same rule as LoadEmptyRow, but the placeholder text is read from the second column, matching
    ''' the layout of the compare-all results.
    ''' </summary>
    Private Sub LoadEmptyRowCompareAll(ByRef datatableinput As DataTable)
        Try
            If Not datatableinput Is Nothing Then
                If datatableinput.Rows.Count = 1 Then
                    If datatableinput.Rows(0)(1).ToString() = "No data is available" Then

                        datatableinput.Rows.RemoveAt(0)

                    End If
                End If
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadEmptyRowCompareAll")
        End Try
    End Sub
    ''' <summary>
    ''' Applies the second-column placeholder rule to every table in the dataset. A Nothing dataset
    ''' is skipped.
    ''' </summary>
    Private Sub MakeEmptyRowDataset(ByRef Datasetinput As DataSet)
        Try
            If Not Datasetinput Is Nothing Then
                Dim objtable As DataTable
                For Each objtable In Datasetinput.Tables
                    LoadEmptyRowCompareAll(objtable)
                Next
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeEmptyRowDataset")
        End Try
    End Sub

    ''' <summary>
    ''' Selects the specified node from the treeview
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ReportsTreeView_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles ReportsTree.NodeMouseClick
        ' Clicks on the root or a category node disable export and print and raise CoverPanel over
        ' the results. Any other node counts as a report: its name is stored, the grid is unbound
        ' and a comparison runs in a new dialog.
        Dim strpath As String
        strpath = e.Node.Name
        ' A category node has the name "ArchiveNamesSubNodes" followed by its own text. For
        ' example, a node with text "C" and name "ArchiveNamesSubNodesC" is a category, while a
        ' leaf named "ArchiveNamesSubNodes1R1" is not.
        If Not e.Node.Name = "ArchiveNamesRootNode" And Not strpath = String.Concat("ArchiveNamesSubNodes" & e.Node.Text) Then
            ExportOptions(True)
            ' Set before LoadthereporttData because LoadComboresults reads AbsoluteNode while the
            ' dialog is running.
            AbsoluteNode = e.Node.Text
            CoverPanel.SendToBack()
            ResultGrid.DataSource = Nothing
            LoadthereporttData("LoadComboresults", False)
        Else

            CoverPanel.BringToFront()
            ExportOptions(False)

        End If
    End Sub

    ''' <summary>
    ''' Enable or disable the export options
    ''' </summary>
    ''' <param name="state"></param>
    ''' <remarks></remarks>
    Public Sub ExportOptions(ByVal state As Boolean)
        ExportButton.Enabled = state
        PrintButton.Enabled = state
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub frmComparison_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' PRIMARY KEY LIST
    ''' </summary>
    ''' <param name="Category"></param>
    ''' <remarks></remarks>
    Private Sub GetPrimayKeyList(ByVal Category As String, ByRef lstPrimaryKeys As List(Of String))
        ' Looks up the primary key columns of a report category. It opens an ADODB connection to
        ' Archive.src in the current path, runs a query with one parameter for the category, and
        ' reads Key1 to Key7 of the first matching row, keeping the non-empty ones. For example,
        ' Key1 "Path" and Key2 "Account" with the rest empty give ["Path", "Account"].
        Dim objconnection As Object = Nothing
        Dim objrecordset As Object = Nothing
        Dim objcommand As Object = Nothing
        Dim strQuery As String = String.Empty
        Dim K As Integer = Nothing

        Try
            ' The list is cleared first, so after a failed open or a missing row the caller
            ' receives an empty list rather than keys from an earlier category.
            lstPrimaryKeys.Clear()
            objconnection = CreateObject("ADODB.Connection")
            objrecordset = CreateObject("ADODB.Recordset")
            ' When OpenConnection returns False, no query runs and the list stays empty.
            If mGlob.OpenConnection(objconnection, NTFSManagerCommon.mGlob.CurrentPath("Archive.src", True)) Then
                strQuery = "Select * from [tblPrimaryKeyList] where [Report Name]=?"
                objcommand = CreateObject("ADODB.Command")
                objcommand.ActiveConnection = objconnection
                objcommand.CommandText = strQuery
                ' 202 = adVarWChar, 1 = adParamInput
                objcommand.Parameters.Append(objcommand.CreateParameter("ReportName", 202, 1, Math.Max(1, Len(Category)), If(Category, String.Empty)))
                objrecordset = objcommand.Execute()
                If Not objrecordset Is Nothing Then
                    ' Only the first matching row is read. An empty recordset leaves the list
                    ' empty.
                    If Not objrecordset.Eof Then
                        ' Get the field values from the record Set
                        For K = 1 To 7
                            If Not objrecordset("Key" & K).value = "" Then
                                lstPrimaryKeys.Add(objrecordset("Key" & K).value)
                            End If
                        Next
                    End If
                End If
            End If

        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetPrimayKeyList")
        Finally
            ' The Finally block runs on success and on failure, closing whichever ADO objects are
            ' still open and dropping the late-bound references.
            If Not objconnection Is Nothing Then
                ' 0 = adStateClosed
                If objconnection.State <> 0 Then objconnection.Close()
                objconnection = Nothing
            End If
            If Not objrecordset Is Nothing Then
                If objrecordset.State <> 0 Then objrecordset.Close()
                objrecordset = Nothing
            End If
            If Not objcommand Is Nothing Then
                objcommand = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Formats the compared path by entering comparison result only with its specific path
    ''' </summary>
    ''' <param name="ResultantDataset"></param>
    ''' <remarks></remarks>
    Public Sub FormatComparedPath(ByRef ResultantDataset As DataSet)
        ' Rewrites the first column of the first three tables into the formatted archive text. A
        ' dataset with fewer than three tables throws at the missing index after the earlier
        ' tables are done, and the error is logged.
        Try
            If Not ResultantDataset Is Nothing Then
                For i = 0 To 2
                    StorePathOnly(ResultantDataset.Tables(i))
                Next
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FormatComparedPath")
        End Try
    End Sub

    ''' <summary>
    ''' Store path only
    ''' </summary>
    ''' <param name="Currenttable"></param>
    ''' <remarks></remarks>
    Public Sub StorePathOnly(ByRef Currenttable As DataTable)
        Try
            If Not Currenttable Is Nothing Then
                If Currenttable.Rows.Count >= 1 Then
                    For Each row As DataRow In Currenttable.Rows

                        Dim Archivepathstring As String = String.Empty
                        Archivepathstring = row(0).ToString
                        DomainTreeHelpers.GetArchiveFormatDetails(Archivepathstring)
                        ' The first column holds an archive path. It is replaced in place by its
                        ' formatted form, so the original path is lost from the table.
                        row(0) = DomainTreeHelpers.GetArchiveFormatDetails(Archivepathstring)

                    Next
                End If
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "StorePathOnly")
        End Try
    End Sub

    ''' <summary>
    ''' Export preview
    ''' </summary>
    ''' <param name="dgComparedresult"></param>
    ''' <param name="outputstring"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PreviewinHTML(ByVal dgComparedresult As DataGridView, ByRef outputstring As String) As Boolean

        ' Builds the same HTML layout as ExportInHtml in memory and returns it through
        ' outputstring instead of writing a file. The layout is a header with the time, the
        ' reference and compared archives, then one table row per grid row.
        Dim builder As StringBuilder = New StringBuilder()
        Try
            builder.Append("<HTML>").Append("<HEAD><TITLE>" & "Testreport" & "</TITLE></HEAD>").Append("<BODY>").Append("<TABLE width=100%>")
            builder.Append("<tr>").Append("<td align=left><B>" & "NTFS Security Manager" & Space(1) & "v7.4" & "</B></td>").Append("<td align=right>" & DateTime.Now & "</td><br>").Append("</tr>")
            builder.Append("<Tr ><Td Colspan='3'><Hr/></Td></Tr>")
            builder.Append("<tr ><td  VAlign='Top'><b>" & "Report Name:" & "&nbsp</b>" & "Testreport" & "</td></tr>")
            ' The raw path is kept in the Tag. For example, "D:\A\Week1" is shown as
            ' "Week1(D:\A)".
            Dim Referencearchive As String = Path.GetFileName(ReferenceArchiveTextBox.Tag)
            Referencearchive = Referencearchive & "(" & Path.GetDirectoryName(ReferenceArchiveTextBox.Tag) & ")"

            Dim Comparedarchive As String = String.Empty

            ' Each GetItemfromdictionary call reads the current combo selection again. "Compare
            ' all" lists every archive in CompareParmater instead.
            If Not GetItemfromdictionary() = "Compare all" Then
                Comparedarchive = Path.GetFileName(GetItemfromdictionary())
                Comparedarchive = Comparedarchive & "(" & Path.GetDirectoryName(GetItemfromdictionary()) & ")"
            Else
                Dim itemstr As String = String.Empty
                Dim itemstringpath As String = String.Empty
                Dim itemstrname As String = String.Empty
                For Each item In CompareParmater.CompareArchive
                    itemstringpath = item
                    itemstrname = Path.GetFileName(itemstringpath)
                    itemstrname = itemstrname & "(" & Path.GetDirectoryName(itemstringpath) & ")" & vbCr
                    itemstr = itemstr + itemstrname

                    itemstr = itemstr & vbCrLf
                Next
                Comparedarchive = itemstr
            End If

            builder.Append("<tr ><td  VAlign='Top'><b>" & "Reference archive" & "&nbsp</b>" & Referencearchive & "</td></tr>")
            builder.Append("<tr><td  VAlign='Top'><b>" & "Compared archive(s)" & "&nbsp</b>" & Comparedarchive & "</td></tr>")
            builder.Append("<Tr ><Td Colspan='3'><Hr/></Td></Tr>")
            builder.Append("<TABLE border=1 width=100%>")
            builder.Append("<tr>")

            For i = 0 To dgComparedresult.Columns.Count - 1
                builder.Append("<th align=left style=background-color:darkgray><b>" & dgComparedresult.Columns(i).HeaderCell.Value & "</b></th>")
            Next
            builder.Append("</tr>")
            ' An empty grid gives a single "No changes were found" row under the headers.
            If dgComparedresult.Rows.Count < 1 Then
                builder.Append("<tr height=1>").Append("<td>No changes were found</td>").Append("</tr>")
            ElseIf dgComparedresult.Rows.Count > 0 Then
                For j = 0 To dgComparedresult.Rows.Count - 1
                    builder.Append("<tr height=1>")
                    For k = 0 To dgComparedresult.Columns.Count - 1
                        ' A cell whose Value is Nothing throws here. The empty handler then leaves
                        ' outputstring as it was.
                        builder.Append("<td>" & dgComparedresult.Rows(j).Cells(k).Value.ToString & "</td>")
                    Next
                    builder.Append("</tr>")
                Next
            End If
            builder.Append("</TABLE>")
            builder.Append("</Table>")
            builder.Append("</BODY>")
            builder.Append("</HTML>")

            outputstring = builder.ToString()

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Preview
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PreviewCompareResult()

        ' Writes the current grid to an HTML file in a new timestamped export folder and loads it
        ' into a hidden WebBrowser on this form. The print preview opens from DocumentCompleted,
        ' which then disposes the browser.
        Dim outputstring As String = String.Empty
        Dim value As String = String.Empty

        Try
            ' In non-interactive mode ExportWindowPath returns only a folder, and ExportInHtml
            ' adds "<report>.Html" to it.
            value = ExportWindowPath(False)
            ' exportedpath receives the full file path. A rooted local path becomes a file URI for
            ' the browser.
            ExportInHtml(value, False, outputstring)
            Dim webbrs As New WebBrowser()
            AddHandler webbrs.DocumentCompleted, AddressOf webbrs_DocumentCompleted
            webbrs.Url = New Uri(outputstring)
            webbrs.Parent = Me
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "PrintPreviewSource")
        End Try
    End Sub


    ''' <summary>
    ''' Export window
    ''' </summary>
    ''' <param name="showwindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ExportWindowPath(ByVal showwindow As Boolean) As String
        ' Interactive mode shows CustomView filled in with the Export folder and the selected
        ' report name. On OK it returns folder, optional timestamp subfolder and file name.
        ' Non-interactive mode returns a new timestamped subfolder of the Export folder, with no
        ' file name.
        Dim result As DialogResult
        Dim Fullpath As String = String.Empty
        Dim objcustomview As New CustomView()
        Try

            If showwindow Then
                objcustomview.ExportPathTextBox.Text = NTFSManagerCommon.mGlob.CurrentPath("Export", True)
                objcustomview.ReportNameTextBox.Text = ReportsTree.SelectedNode.Text
                result = objcustomview.ShowDialog()
                If (result = DialogResult.OK) Then
                    If objcustomview.TimeStampCheckBox.CheckState = CheckState.Checked Then
                        Fullpath = objcustomview.ExportPathTextBox.Text
                        Fullpath = MakeTimeStampedSubfolder(Fullpath)
                    Else
                        Fullpath = objcustomview.ExportPathTextBox.Text
                    End If
                    ' For example, folder "E:\Out" with name "Rpt" and no timestamp gives "E:\Out\
                    ' Rpt.html", because of the literal space after the backslash.
                    Fullpath = Fullpath & "\" & " " & objcustomview.ReportNameTextBox.Text & ".html"
                Else
                    Fullpath = Nothing
                    ' Exit Function leaves the return value unassigned, so the caller gets
                    ' Nothing. Exportresultpanel_Click treats that as "" and skips the export.
                    Exit Function
                End If
            Else
                Fullpath = NTFSManagerCommon.mGlob.CurrentPath("Export", True)
                Fullpath = MakeTimeStampedSubfolder(Fullpath)
            End If
        Catch ex As Exception

        End Try
        ExportWindowPath = Fullpath
    End Function

    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="Userexportpath"></param>
    ''' <param name="isinteractiveexport"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ExportInHtml(ByVal Userexportpath As String, ByVal isinteractiveexport As Boolean, ByRef exportedpath As String) As Boolean
        ' Writes the bound grid as an HTML file through VB's numbered-file I/O. Non-interactive
        ' calls pass a folder and the file becomes "<folder>\<report>.Html"; interactive calls
        ' pass the full file path. exportedpath is set only when the write finishes.
        Dim pathstring As String = String.Empty
        ' FreeFile picks an unused file number. Both the normal path and the handler call
        ' FileClose on it so the number and the file handle are released.
        Dim i As Integer = FreeFile()
        Try
            If Not isinteractiveexport Then
                pathstring = Userexportpath & "\" & ReportsTree.SelectedNode.Text & ".Html"
            Else
                pathstring = Userexportpath
            End If
            ' OpenMode.Output creates the file or overwrites an existing one.
            FileOpen(i, pathstring, OpenMode.Output)
            PrintLine(i, "<HTML>")
            PrintLine(i, "<HEAD><TITLE>" & ReportsTree.SelectedNode.Text & "</TITLE></HEAD>")
            PrintLine(i, "<BODY>")
            PrintLine(i, "<TABLE width=100%>")
            PrintLine(i, "<tr>")
            PrintLine(i, "<td align=left><B>" & "NTFS Security Manager" & Space(1) & "v1.0" & "</B></td>")
            PrintLine(i, "<td align=right>" & CStr(DateTime.Now) & "</td><br>")
            PrintLine(i, "</tr>")
            PrintLine(i, "<Tr ><Td Colspan='3'><Hr/></Td></Tr>")
            PrintLine(i, "<tr ><td  VAlign='Top'><b>" & "Report Name:" & "&nbsp</b>" & ReportsTree.SelectedNode.Text & "</td></tr>")
            Dim Referencearchive As String = Path.GetFileName(ReferenceArchiveTextBox.Tag)
            Referencearchive = Referencearchive & "(" & Path.GetDirectoryName(ReferenceArchiveTextBox.Tag) & ")"
            Dim Comparedarchive As String = String.Empty
            If Not GetItemfromdictionary() = "Compare all" Then
                Comparedarchive = Path.GetFileName(GetItemfromdictionary())
                Comparedarchive = Comparedarchive & "(" & Path.GetDirectoryName(GetItemfromdictionary()) & ")"
            Else
                Dim itemstr As String = String.Empty
                Dim itemstringpath As String = String.Empty
                Dim itemstrname As String = String.Empty
                For Each item In CompareParmater.CompareArchive
                    itemstringpath = item
                    itemstrname = Path.GetFileName(itemstringpath)
                    itemstrname = itemstrname & "(" & Path.GetDirectoryName(itemstringpath) & ")" & vbCr
                    itemstr = itemstr + itemstrname

                    itemstr = itemstr & vbCrLf
                Next
                Comparedarchive = itemstr
            End If


            PrintLine(i, "<tr ><td  VAlign='Top'><b>Reference archive&nbsp</b>" & Referencearchive & "</td></tr>")
            ' In "Compare all" mode this cell lists every compared archive as name(parent folder),
            ' one after another.
            PrintLine(i, "<tr><td  VAlign='Top'><b>Compared archive(s)&nbsp</b>" & Comparedarchive & "</td></tr>")
            PrintLine(i, "<Tr ><Td Colspan='3'><Hr/></Td></Tr>")
            PrintLine(i, "<TABLE border=1 style=background-color:buttonface width=100%>")
            PrintLine(i, "<tr>")
            For j = 0 To ResultGrid.Columns.Count - 1
                PrintLine(i, "<th align=left style=background-color:darkgray><b>" & ResultGrid.Columns(j).HeaderCell.Value & "</b></th>")
            Next
            PrintLine(i, "</tr>")
            If ResultGrid.Rows.Count < 1 Then
                PrintLine(i, "<tr height=1>")
                PrintLine(i, "<td>No changes were found</td>")
                PrintLine(i, "</tr>")
            ElseIf ResultGrid.Rows.Count > 0 Then
                For j = 0 To ResultGrid.Rows.Count - 1
                    PrintLine(i, "<tr height=1>")
                    For k = 0 To ResultGrid.Columns.Count - 1
                        PrintLine(i, "<td>" & ResultGrid.Rows(j).Cells(k).Value.ToString & "</td>")
                    Next
                    PrintLine(i, "</tr>")
                Next
            End If
            PrintLine(i, "</TABLE>")
            PrintLine(i, "</Table>")
            PrintLine(i, "</BODY>")
            PrintLine(i, "</HTML>")
            FileClose(i)
            ' When the caller passes the literal "" for this ByRef argument, VB passes a temporary
            ' copy and the path written here is discarded.
            exportedpath = pathstring
            If isinteractiveexport Then
                MessageBox.Show("Report exported Successfully", "NTFS Security Manager", MessageBoxButtons.OK)
            End If
        Catch ex As Exception
            ' On failure the file is closed and neither exportedpath nor the message box is
            ' touched.
            FileClose(i)
        End Try
    End Function

    ''' <summary>
    ''' Timestamped subfolder
    ''' </summary>
    ''' <param name="inputpath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MakeTimeStampedSubfolder(ByVal inputpath As String) As String
        ' Builds "<inputpath>\Year-Month-Day Hour.Minute.Second" from the current time, without
        ' zero padding, and creates that folder. CreateDirectory does nothing if the folder
        ' exists, so two calls in the same second share a folder.
        Dim outpath As String = String.Empty
        Dim Timestamped As String = String.Empty
        ' The clock is read once, so every part of the name is from the same moment.
        Dim dtNow As Date = Now
        Try
            Timestamped = CStr(dtNow.Year) & "-" & CStr(dtNow.Month) & "-" & CStr(dtNow.Day) & Space(1) & CStr(dtNow.Hour) & "." _
            & CStr(dtNow.Minute) & "." & CStr(dtNow.Second)
            ' outpath is set before CreateDirectory, so a failed create still returns the path
            ' that would have been used.
            outpath = inputpath & "\" & Timestamped
            IO.Directory.CreateDirectory(outpath)
        Catch ex As Exception

        End Try
        MakeTimeStampedSubfolder = outpath
    End Function

    ''' <summary>
    ''' Handles the event for printing the content browser
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub webbrs_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs)
        ' Runs once the generated file has loaded. It shows the print preview and then disposes
        ' the browser that PreviewCompareResult created.
        Dim br As WebBrowser = DirectCast(sender, WebBrowser)
        Try
            br.ShowPrintPreviewDialog()
            br.Dispose()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub PrintToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrintButton.Click
        ' The preview form receives both the tab's result table (placeholder rows removed by
        ' SetCompareResult) and the live grid with the tab title.
        Dim objprintpreview As New frmComparePrintPreview()
        objprintpreview.Resulttable = SetCompareResult()
        objprintpreview.ExportInHtml_Preview(ResultGrid, CategoryTabControl.SelectedTab.Text, False)
    End Sub
    Private Sub Exportresultpanel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportButton.Click
        Dim value As String = String.Empty
        Try
            ' ExportWindowPath returns Nothing when the dialog is cancelled, and Nothing = "" is
            ' True for VB strings, so the export is skipped.
            value = ExportWindowPath(True)
            If Not value = "" Then
                ExportInHtml(value, True, "")
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Two passes over the grid. First, DBNull values in columns from 1 onward become "", so the
    ''' &lt;&gt; test compares strings. Then each row whose columns 1 and 2 differ has both cells
    ''' drawn red, bold and underlined. Returns True when the grid had rows, and False when it was
    ''' empty or an exception occurred.
    ''' </summary>
    Public Function HighlightDifference() As Boolean
        Dim result As Boolean = False
        Try
            'display differences in red
            If ResultGrid.Rows.Count > 0 Then
                For i As Long = 0 To ResultGrid.Rows.Count - 1
                    For j As Integer = 1 To ResultGrid.ColumnCount - 1
                        If IsDBNull(ResultGrid.Rows(CInt(i)).Cells(j).Value) Then
                            ResultGrid.Rows(CInt(i)).Cells(j).Value = ""
                        End If
                    Next
                Next
                For i As Long = 0 To ResultGrid.RowCount - 1
                    If ResultGrid.Rows(i).Cells(1).Value <> ResultGrid.Rows(i).Cells(2).Value Then
                        ResultGrid.Rows(i).Cells(1).Style.ForeColor = Color.Red
                        ResultGrid.Rows(i).Cells(2).Style.ForeColor = Color.Red
                        ResultGrid.Rows(i).Cells(1).Style.Font = New Font(ResultGrid.DefaultCellStyle.Font, FontStyle.Bold Or FontStyle.Underline)
                        ResultGrid.Rows(i).Cells(2).Style.Font = New Font(ResultGrid.DefaultCellStyle.Font, FontStyle.Bold Or FontStyle.Underline)
                    End If
                Next
                ResultGrid.Refresh()
                result = True
            End If
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function


    ''' <summary>
    ''' Summary: Iterates the column and row in a datagridview
    ''' Compare nth value with (n-1)th value
    ''' For modified values
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HighlightModifiedValues() As Boolean
        ' Treats the grid as row pairs, where row i is compared column by column with row i+1.
        ' Cells that differ are marked red, bold and underlined in both rows. Backgrounds then
        ' alternate, starting with LightGray on row 0. With five rows, pairs (0,1) and (2,3) are
        ' compared, row 4 has no partner, rows 0, 2 and 4 are gray and rows 1 and 3 are white.
        Dim result As Boolean = False
        Try
            ' Starts False, so the first row gets the LightGray branch.
            Dim oddRow As Boolean
            If ResultGrid.Rows.Count > 0 Then
                For i As Long = 0 To ResultGrid.Rows.Count - 1
                    For j As Integer = 1 To ResultGrid.ColumnCount - 1
                        ' Only columns from index 1 are cleared of DBNull. The pair comparison
                        ' below starts at column 0.
                        If IsDBNull(ResultGrid.Rows(CInt(i)).Cells(j).Value) Then
                            ResultGrid.Rows(CInt(i)).Cells(j).Value = ""
                        End If
                    Next
                Next

                ' Step 2 with an upper bound of Count-2 visits only the first row of each complete
                ' pair, so i+1 never goes past the last row.
                For i As Long = 0 To ResultGrid.Rows.Count - 2 Step 2
                    For j As Integer = 0 To ResultGrid.ColumnCount - 1
                        If ResultGrid.Rows(CInt(i)).Cells(j).Value <> ResultGrid.Rows(CInt(i + 1)).Cells(j).Value Then
                            ResultGrid.Rows(CInt(i)).Cells(j).Style.ForeColor = Color.Red
                            ResultGrid.Rows(CInt(i + 1)).Cells(j).Style.ForeColor = Color.Red
                            ResultGrid.Rows(CInt(i)).Cells(j).Style.Font = New Font(ResultGrid.DefaultCellStyle.Font, FontStyle.Bold Or FontStyle.Underline)
                            ResultGrid.Rows(CInt(i + 1)).Cells(j).Style.Font = New Font(ResultGrid.DefaultCellStyle.Font, FontStyle.Bold Or FontStyle.Underline)
                        End If
                    Next
                Next

                For k As Long = 0 To ResultGrid.Rows.Count - 1
                    If oddRow Then
                        ResultGrid.Rows(CInt(k)).DefaultCellStyle.BackColor = Color.White
                        oddRow = False
                    Else
                        ResultGrid.Rows(CInt(k)).DefaultCellStyle.BackColor = Color.LightGray
                        oddRow = True
                    End If
                Next

                ResultGrid.Refresh()
                result = True
            End If
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    Public Function ExportDetails() As Boolean
        Try
            ' Unlike the other steps, this one shows the progress bar area, because the batch
            ' export reports progress for each report.
            LoadthereporttData("Export", True)
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Export detailsbow
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ExportWithStatus()

        ' Creates one timestamped folder under CompareParmater.Exportpath and keeps it in
        ' ExportPath. It then compares every report against every compared archive and writes one
        ' HTML file per pair. For example, two reports and three archives give six files. Progress
        ' counts reports, starting at 0.
        Dim i As Integer = 0
        ExportPath = MakeTimeStampedSubfolder(CompareParmater.Exportpath)
        objProcessingDlg.SetMaxProgressBarValue(CompareParmater.Absolutereports.Count)

        For Each item As String In CompareParmater.Absolutereports
            objProcessingDlg.SetReportDescription("Exporting:" & Space(1) & item)
            ' One table per report is reused for all of its archives. CombineThreeDatas clears its
            ' rows on each call but keeps the columns.
            Dim table As New DataTable("Allresults")
            For Each value As String In CompareParmater.CompareArchive
                ' After cancellation the loops keep running but skip each comparison and only
                ' update the status text.
                If Not Cancelled Then
                    ExportComparisonDetails(item, CompareParmater.ReferenceArchive, value, table, i)
                Else
                    objProcessingDlg.SetReportDescription("Canceling export process...")
                End If
            Next
            i += 1
        Next
    End Sub

    ''' <summary>
    ''' Export comparison details
    ''' </summary>
    ''' <param name="SelectedReport"></param>
    ''' <param name="RefArchive"></param>
    ''' <param name="CompArchive"></param>
    ''' <remarks></remarks>
    Private Sub ExportComparisonDetails(ByVal SelectedReport As String, ByVal RefArchive As String, ByVal CompArchive As String, ByRef combinedresultable As DataTable, Optional ByVal counting As Integer = 0)
        ' Compares one report between the reference folder and one compared folder into a local
        ' dataset, then passes the result to CombineThreeDatas, which writes the file. Errors are
        ' logged and the batch moves on to the next pair.
        Dim objresult As Object = New Object()
        Dim lstPrimaryKeys As New List(Of String)
        Dim strRoot As String = String.Empty
        Dim Resultdataset As New DataSet
        Try
            Resultdataset.Clear()
            Resultdataset.Tables.Clear()

            DomainTreeHelpers.GetRootCategoryForStandardReports(SelectedReport, strRoot)
            GetPrimayKeyList(strRoot, lstPrimaryKeys)
            ArchiveComparer.CompareGivenInputs(SelectedReport, RefArchive & "\" & SelectedReport & ".csv", CompArchive & "\" & SelectedReport & ".csv", lstPrimaryKeys, NTFSManagerCommon.mGlob.CurrentPath("", False), Resultdataset, "Shares")

            CombineThreeDatas(SelectedReport, RefArchive, CompArchive, Resultdataset, combinedresultable)
            ' counting is the zero-based index of the report, so the bar stays at the same value
            ' for all archives of one report.
            objProcessingDlg.SetProgress(counting, CompareParmater.Absolutereports.Count)
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ExportComparisonDetails")
        End Try
    End Sub

    ''' <summary>
    ''' combino 3 datasets
    ''' </summary>
    ''' <param name="Resultdataset"></param>
    ''' <param name="combinedresultable"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CombineThreeDatas(ByVal SelectedReport As String, ByVal RefArchive As String, ByVal CompArchive As String, ByVal Resultdataset As DataSet, ByRef combinedresultable As DataTable) As Boolean
        ' Clear removes rows but keeps the columns, so columns added by LoadHeaders for earlier
        ' archives remain.
        combinedresultable.Clear()

        ' Column names come from the Added table. Rows.Add below puts its text in the first
        ' column, so this table needs at least one column; otherwise Rows.Add throws and
        ' ExportComparisonDetails logs the error.
        LoadHeaders(Resultdataset.Tables(0), combinedresultable)

        ' Placeholder rows are removed first, so a section appears only when it has real records.
        LoadEmptyRow(Resultdataset.Tables(0))

        If Resultdataset.Tables(0).Rows.Count >= 1 Then
            ' Each non-empty section becomes a title row, a blank row, then its records. For
            ' example, two added rows, no deleted rows and one modified row give seven rows.
            combinedresultable.Rows.Add("ADDED RECORDS")
            combinedresultable.Rows.Add("")
            combinedresultable.Merge(Resultdataset.Tables(0))
        End If

        LoadEmptyRow(Resultdataset.Tables(1))

        If Resultdataset.Tables(1).Rows.Count >= 1 Then
            combinedresultable.Rows.Add("DELETED RECORDS")
            combinedresultable.Rows.Add("")
            combinedresultable.Merge(Resultdataset.Tables(1))
        End If


        LoadEmptyRow(Resultdataset.Tables(2))

        If Resultdataset.Tables(2).Rows.Count >= 1 Then
            combinedresultable.Rows.Add("MODIFIED RECORDS")
            combinedresultable.Rows.Add("")
            combinedresultable.Merge(Resultdataset.Tables(2))
        End If

        ' When all three sections are empty, a single "No changes were found" row keeps the file
        ' from containing only headers.
        If combinedresultable.Rows.Count < 1 Then
            combinedresultable.Rows.Add("No changes were found")
        End If
        ' Writes the file for this report and archive into the batch folder held in ExportPath.
        ExportInHTML_Allrecords(SelectedReport, RefArchive, CompArchive, ExportPath, False, combinedresultable)


    End Function
    ''' <summary>
    ''' Creates empty table with headers
    ''' </summary>
    ''' <param name="tableinput"></param>
    ''' <param name="outputable"></param>
    ''' <remarks></remarks>
    Public Sub LoadHeaders(ByVal tableinput As DataTable, ByRef outputable As DataTable)
        Try


            ' Adds every source column name that is not already present. Columns.Add with only a
            ' name creates a string column, and existing columns are kept.
            For Each innercolumn As DataColumn In tableinput.Columns
                If Not outputable.Columns.Contains(innercolumn.ColumnName) Then
                    outputable.Columns.Add(innercolumn.ColumnName)
                End If
            Next
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadHeaders")

        End Try
    End Sub

    Private Sub Comparedarchives_Refreshcomparison(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComparedArchiveComboBox.SelectedValueChanged
        ' Every change of combo selection unbinds the grid and reruns the comparison for the
        ' current report in a new dialog.
        ResultGrid.DataSource = Nothing
        LoadthereporttData("LoadComboresults")
    End Sub


    Private Sub objProcessingDlg_onReportCollectionCanceled() Handles objProcessingDlg.onReportCollectionCanceled
        ' Read by ExportWithStatus before each archive comparison.
        Cancelled = True

    End Sub

    ''' <summary>
    ''' Function to export the comparison result
    ''' </summary>
    ''' <param name="SelectedReport"></param>
    ''' <param name="RefArchive"></param>
    ''' <param name="CompArchive"></param>
    ''' <param name="Userexportpath"></param>
    ''' <param name="isinteractiveexport"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ExportInHTML_Allrecords(ByVal SelectedReport As String, ByVal RefArchive As String, ByVal CompArchive As String, ByVal Userexportpath As String, ByVal isinteractiveexport As Boolean, ByVal resultable As DataTable) As Boolean
        Dim pathstring As String = String.Empty
        Dim i As Integer = FreeFile()
        Try
            ' With more than one compared archive, the archive's folder name is added so each
            ' archive gets its own file. For example, report "Rpt" and archive "D:\A\Week2" give
            ' "<ExportPath>\Rpt Week2.Html", and a single archive gives "<ExportPath>\Rpt.Html".
            pathstring = ExportPath & "\" & SelectedReport & If(CompareParmater.CompareArchive.Count > 1, " " & Path.GetFileName(CompArchive), "") & ".Html"
            FileOpen(i, pathstring, OpenMode.Output)
            PrintLine(i, "<HTML>")
            PrintLine(i, "<HEAD><TITLE>" & SelectedReport & "</TITLE></HEAD>")
            PrintLine(i, "<BODY>")
            PrintLine(i, "<TABLE width=100%>")
            PrintLine(i, "<tr>")
            PrintLine(i, "<td align=left><B>" & " Admin Report Kit for Windows Enterprise v7.3" & "</B></td>")
            PrintLine(i, "<td align=right>" & CStr(DateTime.Now) & "</td><br>")
            PrintLine(i, "</tr>")
            PrintLine(i, "<Tr ><Td Colspan='3'><Hr/></Td></Tr>")
            PrintLine(i, "<tr ><td  VAlign='Top'><b>" & "Report Name:" & "&nbsp</b>" & SelectedReport & "</td></tr>")
            Dim Referencearchive As String = DomainTreeHelpers.GetArchiveFormatDetails(RefArchive)
            Dim Comparedarchive As String = DomainTreeHelpers.GetArchiveFormatDetails(CompArchive)
            PrintLine(i, "<tr ><td  VAlign='Top'><b>Reference archive&nbsp</b>" & Referencearchive & "</td></tr>")
            PrintLine(i, "<tr><td  VAlign='Top'><b>Compared archive(s)&nbsp</b>" & Comparedarchive & "</td></tr>")
            PrintLine(i, "<Tr ><Td Colspan='3'><Hr/></Td></Tr>")
            PrintLine(i, "<TABLE border=1 Outset style=background-color:buttonface width=100%>")
            PrintLine(i, "<tr>")
            For j = 0 To resultable.Columns.Count - 1
                ' Headers come from the table's column names, because the combined table is never
                ' bound to a grid.
                PrintLine(i, "<th align=left style=background-color:darkgray><b>" & resultable.Columns(j).ColumnName & "</b></th>")
            Next
            PrintLine(i, "</tr>")
            If resultable.Rows.Count < 1 Then
                PrintLine(i, "<tr height=1>")
                PrintLine(i, "<td>No changes were found</td>")
                PrintLine(i, "</tr>")
            ElseIf resultable.Rows.Count > 0 Then
                For j = 0 To resultable.Rows.Count - 1
                    PrintLine(i, "<tr height=1>")
                    For k = 0 To resultable.Columns.Count - 1
                        ' Cells are read directly from the DataTable. DBNull.ToString gives an
                        ' empty string, so null cells print as empty.
                        PrintLine(i, "<td>" & resultable.Rows(j)(k).ToString & "</td>")
                    Next
                    PrintLine(i, "</tr>")
                Next
            End If
            PrintLine(i, "</TABLE>")
            PrintLine(i, "</Table>")
            PrintLine(i, "</BODY>")
            PrintLine(i, "</HTML>")
            FileClose(i)
            If isinteractiveexport Then
                MessageBox.Show("Report exported Successfully", "NTFS Security Manager", MessageBoxButtons.OK)
            End If
        Catch ex As Exception
            ' The error is logged and the file number is released. The batch continues with the
            ' next report and archive.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ExportInHTML_Allrecords")
            FileClose(i)
        End Try
    End Function

    Private Sub dgComparedresult_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles ResultGrid.CellPainting

    End Sub

    ''' <summary>
    ''' Merge datasets
    ''' </summary>
    ''' <param name="Comparedata"></param>
    ''' <param name="CompareSpecifiedtable"></param>
    ''' <remarks></remarks>
    Private Sub MergeSpecifiedTables(ByVal Comparedata As DataSet, ByRef CompareSpecifiedtable As DataSet)
        ' Merges tables 0, 2 and 3 of Comparedata into the tables at the same positions in
        ' CompareSpecifiedtable. A missing index throws, is logged, and leaves the earlier merges
        ' in place.
        Try
            CompareSpecifiedtable.Tables(0).Merge(Comparedata.Tables(0))

            CompareSpecifiedtable.Tables(2).Merge(Comparedata.Tables(2))

            CompareSpecifiedtable.Tables(3).Merge(Comparedata.Tables(3))
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MergeSpecifiedTables")
        End Try

    End Sub


End Class
End Namespace
