' Drives step navigation for the archive comparison wizard, which has two flows chosen by
' DomainTreeHelpers.SelectedCategory. The "By Date" flow goes from category choice through
' reference archive, compared archives and export settings to a summary. The "By reports" flow
' goes through report, server, reference time and compared time selection to export settings and a
' summary. TogglePanelForSteps moves forward and TogglePanelForStepsBackWard moves back; both
' change the shared _currentStep counter and then refresh the step label and subtitle through
' SetStepDetails. When a forward check fails, a Decrease method lowers _currentStep and re-enters
' TogglePanelForSteps, so the previous step's forward actions run again, and errors are logged
' through WriteToLog instead of being thrown.
Imports System.IO
Imports NTFSManagerCommon.mGlob

Namespace NTFSMANAGER
Partial Public Class frmArchiveComparisonwizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' OptionCheckBox and ToolStripShowCompReports start hidden: InitializeWizard sets both to
    ''' invisible.
    ''' </summary>
    Friend WithEvents OptionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ArchiveListView As System.Windows.Forms.ListView
    Friend WithEvents ArchiveColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents WizardToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ReportTreeView As System.Windows.Forms.TreeView
    Friend WithEvents NavigationToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ViewButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ActionButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ContentPanel As System.Windows.Forms.Panel
    Friend WithEvents NextButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents FirstSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SecondSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ServerGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents ToolStripShowCompReports As System.Windows.Forms.ToolStrip

#Region "Constants"
#End Region

#Region "Propotypes"
    ''' <summary>
    ''' Only reads and writes _isCancelled, with no other effect.
    ''' </summary>
    Public Property ShowInvalidreportgroup() As Boolean
        Get
            Return _isCancelled
        End Get
        Set(ByVal value As Boolean)
            _isCancelled = value
        End Set
    End Property

    ''' <summary>
    ''' Only reads and writes _isExporting, with no other effect.
    ''' </summary>
    Public Property IsUserInput() As Boolean
        Get
            Return _isExporting
        End Get
        Set(ByVal value As Boolean)
            _isExporting = value
        End Set
    End Property

    ''' <summary>
    ''' Only reads and writes _statusText, with no other effect.
    ''' </summary>
    Public Property ItemToLoad() As String
        Get
            Return _statusText
        End Get
        Set(ByVal value As String)
            _statusText = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _serverName. GetReferenceArchiveReports sets it to the ImageKey (the folder path)
    ''' of the checked reference archive.
    ''' </summary>
    Public Property TempReferenceArchive() As String
        Get
            Return _serverName
        End Get
        Set(ByVal value As String)
            _serverName = value
        End Set
    End Property

#End Region

#Region "Functions"

    ''' <summary>
    ''' Maps "STEP1" to "STEP5" to a subtitle. Any other name, such as "STEP6" or "STEP7" in the By
    ''' reports flow, gets an empty string. For example, SetStepDetails with step 3 asks for "STEP3"
    ''' and gets the compared-archive prompt.
    ''' </summary>
    Private Function GetStepDescription(ByVal strStepName As String) As String
        Dim strStepSubTitle As String = String.Empty
        Try
            If strStepName = "STEP1" Then
                strStepSubTitle = "Select a category for comparison either by archive date or based on archive reports"
            ElseIf strStepName = "STEP2" Then
                strStepSubTitle = "Select a reference archive"
            ElseIf strStepName = "STEP3" Then
                strStepSubTitle = "Select compared archive(s) for compariosn"
            ElseIf strStepName = "STEP4" Then
                strStepSubTitle = "Select the details for exporting or viewing the results"
            ElseIf strStepName = "STEP5" Then
                strStepSubTitle = "Reports the summary about the selected archives for comparison"
            End If
        Catch ex As Exception
            ' Err is filled from the caught exception, so the log receives its number and text.
            ' The method still returns whatever subtitle was set, which is empty by default.
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetStepDescription")
        End Try
        GetStepDescription = strStepSubTitle
    End Function


    ''' <summary>
    ''' Puts the wizard on its first page: By Date category, category panel in front, only Next
    ''' enabled, and the archive and report trees filled.
    ''' </summary>
    Private Sub InitializeWizard()
        Try
            DomainTreeHelpers.SelectedCategory = "By Date"
            pnlCategorySelection.BringToFront()
            pnlRefSelByArchives.SendToBack()
            cmdBack.Enabled = False
            cmdNext.Enabled = True
            cmdFinish.Enabled = False
            ' The label is drawn from the current value of _currentStep, counted against the By
            ' Date total because the category was set just above.
            SetStepDetails(_currentStep, True)
            SetCompareEnabled(False)
            txtExportpath.Text = CurrentPath("Export", False)
            ' Selects the first report entry only when the combo has entries; setting
            ' SelectedIndex 0 on an empty list would throw.
            If CboRepSelByreports.Items.Count > 0 Then CboRepSelByreports.SelectedIndex = 0
            OptionCheckBox.Visible = False
            ToolStripShowCompReports.Visible = False
            InitializeArchiveNamesTree(trvArchiveNameCompSelByArchives)
            InitializeArchiveNamesTree(trvRefNameSelByArchives)
            InitializeForReports(trvRepSelByreports)
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IntializeWizard")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the "Step N of M" label and the subtitle. M is _lastStep in the By Date flow and
    ''' _stepCount otherwise, because the two flows have different lengths.
    ''' </summary>
    Private Sub SetStepDetails(ByVal intCurrentStep As Integer, ByVal blnReset As Boolean)
        Try
            If DomainTreeHelpers.SelectedCategory = "By Date" Then
                ' Space(1) yields a single space, so step 2 reads "Step 2 of " followed by
                ' _lastStep.
                lblstep.Text = "Step" + Space(1) + CStr(intCurrentStep) + Space(1) + "of" + Space(1) + CStr(_lastStep)
            Else
                lblstep.Text = "Step" + Space(1) + CStr(intCurrentStep) + Space(1) + "of" + Space(1) + CStr(_stepCount)
            End If
            lblStepDescription.Text = GetStepDescription("STEP" + CStr(intCurrentStep))
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SetStepDetails")
        End Try
    End Sub

    ''' <summary>
    ''' Handles a forward move for the given category. Each branch runs the current step's checks,
    ''' loads the next panel, and moves _currentStep up; a failed check moves it down again through
    ''' a Decrease method.
    ''' </summary>
    Private Sub TogglePanelForSteps(ByVal strcategory As String)
        Try
            If strcategory = "By Date" Then  'by date category
                ' In both flows, step 1 needs no validation: the next panel is loaded and the
                ' counter moves up unconditionally.
                If _currentStep = 1 Then
                    GetReferenceselectionForwardByarchives()
                    IncreaseStepByDate()
                    SetStepDetails(_currentStep, True)
                ElseIf _currentStep = 2 Then
                    Dim objcheckresult As Boolean
                    ' The reference archive's report list is read only after this check passes.
                    objcheckresult = ValidateReferenceStepForArchives()
                    If objcheckresult = True Then
                        ' Fills _selectedArchives with the report names (CSV file names) found in
                        ' the checked reference archive folder. False means the folder is missing,
                        ' has no CSV files, or nothing is checked.
                        Dim blnresult As Boolean = GetReferenceArchiveReports(_selectedArchives)
                        If blnresult = True Then
                            GetComparedSelectionForwardByarchives()
                            IncreaseStepByDate()
                        Else
                            MessageBox.Show("The selected archive has no reports for comparison.", "Archive Comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            ' Decrease re-enters TogglePanelForSteps at step 1, whose forward
                            ' actions reload the reference selection and raise the counter back to
                            ' 2. The user therefore stays on this step.
                            DecreaseStepByDate()
                        End If
                    Else
                        DecreaseStepByDate()
                    End If
                    SetStepDetails(_currentStep, True)
                ElseIf _currentStep = 3 Then
                    Dim objResultfound As Boolean
                    ' The compared-archive checks run only when IsReferenceSelected returns False
                    ' for ArchiveListView.
                    objResultfound = IsReferenceSelected(ArchiveListView)
                    If objResultfound = False Then
                        Dim Yesnoresult As Boolean
                        Yesnoresult = ValidateComparedStepForArchives()
                        If Yesnoresult = True Then
                            ' Both lists are emptied before SeperateValidReports refills them, so
                            ' results from an earlier attempt never leak into this one.
                            _reportNames.Clear()
                            _selectedTimes.Clear()
                            Dim PureArchiveSelectionlist As New List(Of String)
                            Dim ImpureArchiveSelectionlist As New List(Of String)
                            ' _selectedReports receives the checked compared archives.
                            ' IsAllArchivesAreValid then tests each of them as a directory path.
                            GetComparedArchives(_selectedReports)
                            Dim bln1 As Boolean = IsAllArchivesAreValid(_selectedReports, PureArchiveSelectionlist, ImpureArchiveSelectionlist)
                            If bln1 = True Then
                                Dim objvaliddialog As New ValidationDialog   'VALID DIALOG SELECTION FOR THE END USER;
                                ' Splits the reference archive's report names: those present in
                                ' every compared archive go to _reportNames, and the rest go to
                                ' _selectedTimes.
                                SeperateValidReports()  'SEPERATE THE VALID REEPORT FROM THE SELECTED ARCHIVES GET THE COMMON OBJECTS FEOM ALL SELECTED ARCHIVES
                                ' With no report common to all compared archives there is nothing
                                ' to compare, so the step is repeated.
                                If _reportNames.Count = 0 Then
                                    MessageBox.Show("The selected compared archives doesnot have any of the reports in common for comparison." & vbCrLf & "Please select a valid compared archive(s) for comparison.", "Archive Comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    DecreaseStepByDate()
                                Else
                                    ' Reports missing from some compared archive are listed in the
                                    ' dialog. Only OK moves on to export settings; any other
                                    ' result repeats the step. When every report is common, the
                                    ' dialog is skipped.
                                    If Not _selectedTimes.Count = 0 Then
                                        For Each Item As String In _selectedTimes
                                            objvaliddialog.ReportList.Items.Add(Item)
                                        Next
                                        objvaliddialog.ShowDialog()
                                        If objvaliddialog.DialogResult = Windows.Forms.DialogResult.OK Then
                                            GetExporSettingsForwardByarchives()
                                            IncreaseStepByDate()
                                        Else
                                            DecreaseStepByDate()
                                        End If
                                    Else
                                        GetExporSettingsForwardByarchives()
                                        IncreaseStepByDate()
                                    End If
                                End If
                                ' Disposed on every path inside this branch, whether or not it was
                                ' shown.
                                objvaliddialog.Dispose()
                            Else
                                ' Missing folders are highlighted in the list before the step is
                                ' repeated, so the user can see which ones to uncheck.
                                Call MarkInvalidPath(ImpureArchiveSelectionlist, ArchiveListView)
                                MessageBox.Show("The archive(s) marked as yellow are not valid path.Please uncheck the items to proceed comparison.", "Archive comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                DecreaseStepByDate()
                            End If
                        Else
                            DecreaseStepByDate()
                        End If
                    Else
                        DecreaseStepByDate()
                    End If
                    SetStepDetails(_currentStep, True)
                ElseIf _currentStep = 4 Then
                    _referenceArchive = String.Empty
                    _comparedArchives.Clear()
                    ' Reads the first checked reference item. An empty checked collection throws
                    ' here, and the Catch logs it without moving the step.
                    _referenceArchive = lstRefArchiveNameSelectionByArchives.CheckedItems(0).ImageKey
                    GetComparedArchives(_comparedArchives)
                    WriteSummaryPanel()
                    GetSummaryPanelForwardByarchives()
                    IncreaseStepByDate()
                    SetStepDetails(_currentStep, True)
                End If
            ElseIf strcategory = "By reports" Then 'by reports
                If _currentStep = 1 Then
                    GetReportselectionForwardByreports()
                    ' Next stays disabled on the report step until a node in the report tree is
                    ' selected.
                    cmdNext.Enabled = IsAnyNodeSelected(trvRepSelByreports)
                    IncreaseStepByReports()
                    SetStepDetails(_currentStep, True)
                ElseIf _currentStep = 2 Then
                    ' Loads the chosen reports, with _refServerTimes, into the tree before the
                    ' server selection panel is built.
                    LoadSelectedreportsinTreeview(trvRepSelByreports, _refServerTimes)
                    GetServerSelection_Forward_Byreports()
                    IncreaseStepByReports()
                    SetStepDetails(_currentStep, True)
                ElseIf _currentStep = 3 Then
                    Dim blncheck As Boolean = IsServerSelected_ForAllReports()
                    If blncheck = True Then
                        ' Here the counter is raised before the next panel loads, the reverse of
                        ' the By Date order; the loaders may read _currentStep.
                        IncreaseStepByReports()
                        GetReferenceServer_TimePeriods_byreports()
                        LoadReports_For_RefTimePeriodSelection()
                    Else
                        MessageBox.Show("Please select server(s) for each report", "Archive comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        DecreaseStepByreports()
                    End If
                    SetStepDetails(_currentStep, True)
                ElseIf _currentStep = 4 Then
                    Dim blncheck As Boolean = IsTimeSelectedForAllReference()
                    If blncheck = True Then
                        IncreaseStepByReports()
                        GetComparedServer_TimePeriods_byreports()
                        LoadReportsForComparedTimePeriodSelection()
                    Else
                        MessageBox.Show("Please select time period for each reference server", "Archive comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        DecreaseStepByreports()
                    End If
                    SetStepDetails(_currentStep, True)
                ElseIf _currentStep = 5 Then
                    Dim blncheck As Boolean = IsTimeSelectedForAllCompared()
                    If blncheck = True Then
                        IncreaseStepByReports()
                        GetExporSettings_Forward_Byreports()
                    Else
                        MessageBox.Show("Please select time period for each compared server(s)", "Archive comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        DecreaseStepByreports()
                    End If
                    SetStepDetails(_currentStep, True)
                ElseIf _currentStep = 6 Then
                    ' Step 6 goes to step 7, the summary. GetStepDescription has no text for steps
                    ' 6 and 7, so the subtitle is blank there.
                    IncreaseStepByReports()
                    GetSummaryPanel_Forward_Byreports()
                    SetStepDetails(_currentStep, True)
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "TogglePanelForSteps")
        End Try
    End Sub

    ''' <summary>
    ''' Only increments the counter, with no upper bound; the caller calls SetStepDetails
    ''' afterwards.
    ''' </summary>
    Public Sub IncreaseStepByDate()
        _currentStep = _currentStep + 1
    End Sub
    Public Sub IncreaseStepByReports()
        _currentStep = _currentStep + 1
    End Sub

    ''' <summary>
    ''' Steps back one and immediately re-runs the forward handler for that step. This is how a
    ''' failed check redisplays a step, and it recurses if the earlier step's checks fail too.
    ''' </summary>
    Public Sub DecreaseStepByDate()
        _currentStep = _currentStep - 1
        TogglePanelForSteps("By Date")
    End Sub
    Public Sub DecreaseStepByreports()
        _currentStep = _currentStep - 1
        TogglePanelForSteps("By reports")
    End Sub

    ''' <summary>
    ''' For each report name in _selectedArchives, checks it against every compared archive in
    ''' _selectedReports. For example, with reports A and B and compared archives X and Y, A found
    ''' in both goes to _reportNames, while B missing from Y goes to _selectedTimes.
    ''' </summary>
    Public Sub SeperateValidReports()
        Try
            For Each ScanReport As String In _selectedArchives
                ' The flag starts False for each report, so an empty _selectedReports sends every
                ' report to _selectedTimes.
                Dim bln As Boolean = False   'reset the flag ;
                Dim lsivalidreport As New ListViewItem
                For Each Archives As String In _selectedReports
                    If HasComparedArchive(Archives, ScanReport) = True Then
                        bln = True
                    Else
                        bln = False
                        ' The first archive lacking the report decides the result, so the rest are
                        ' skipped.
                        Exit For
                    End If
                Next
                If bln = True Then
                    ' Contains checks keep both lists free of duplicates.
                    If _reportNames.Contains(ScanReport) = False Then _reportNames.Add(ScanReport)
                Else
                    If _selectedTimes.Contains(ScanReport) = False Then _selectedTimes.Add(ScanReport)
                End If
            Next
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SeperateValidReports")
        End Try
    End Sub

    ''' <summary>
    ''' Splits Selectedlist into existing directories (PureArchiveList) and missing ones
    ''' (ImpureArchiveList). Both lists are cleared first and de-duplicated. Returns True only when
    ''' nothing is missing, so an empty Selectedlist gives True, and an exception gives False.
    ''' </summary>
    Public Function IsAllArchivesAreValid(ByVal Selectedlist As List(Of String), ByRef PureArchiveList As List(Of String), ByRef ImpureArchiveList As List(Of String)) As Boolean
        Dim blnchek As Boolean = False
        Try
            PureArchiveList.Clear()
            ImpureArchiveList.Clear()
            For Each Archive As String In Selectedlist
                If Directory.Exists(Archive) Then
                    If PureArchiveList.Contains(Archive) = False Then PureArchiveList.Add(Archive)
                Else
                    If ImpureArchiveList.Contains(Archive) = False Then ImpureArchiveList.Add(Archive)
                End If
            Next
            If ImpureArchiveList.Count = 0 Then
                blnchek = True
            Else
                blnchek = False
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsAllArchivesAreValid")
        End Try
        Return blnchek
    End Function

    ''' <summary>
    ''' Handles a backward move. In most branches, the panel for the previous step is brought to the
    ''' front, _currentStep drops by one, and Next is enabled with Finish disabled. Back is disabled
    ''' only when the category page (step 1) is reached.
    ''' </summary>
    Private Sub TogglePanelForStepsBackWard(ByVal strcategory As String)
        Try
            If strcategory = "By Date" Then
                If _currentStep = 1 Then
                    pnlCategorySelection.BringToFront()
                    cmdBack.Enabled = False
                    cmdNext.Enabled = True
                    cmdFinish.Enabled = False
                    _currentStep = _currentStep + 1
                    SetStepDetails(_currentStep, False)
                ElseIf _currentStep = 2 Then
                    pnlCategorySelection.BringToFront()
                    cmdBack.Enabled = False
                    cmdNext.Enabled = True
                    cmdFinish.Enabled = False
                    _currentStep = _currentStep - 1
                    SetStepDetails(_currentStep, False)
                ElseIf _currentStep = 3 Then
                    pnlRefSelByArchives.BringToFront()
                    cmdBack.Enabled = True
                    cmdNext.Enabled = True
                    cmdFinish.Enabled = False
                    _currentStep = _currentStep - 1
                    SetStepDetails(_currentStep, False)
                ElseIf _currentStep = 4 Then
                    pnlCompSelByArchives.BringToFront()
                    _currentStep = _currentStep - 1
                    SetStepDetails(_currentStep, False)
                    cmdBack.Enabled = True
                    cmdNext.Enabled = True
                    cmdFinish.Enabled = False
                ElseIf _currentStep = 5 Then
                    PnlExportSettings.BringToFront()
                    _currentStep = _currentStep - 1
                    SetStepDetails(_currentStep, False)
                    cmdBack.Enabled = True
                    cmdNext.Enabled = True
                    cmdFinish.Enabled = False
                End If
            ElseIf strcategory = "By reports" Then
                If _currentStep = 1 Then
                    pnlCategorySelection.BringToFront()
                    cmdBack.Enabled = False
                    cmdNext.Enabled = True
                    cmdFinish.Enabled = False
                    _currentStep = _currentStep + 1
                    SetStepDetails(_currentStep, False)
                ElseIf _currentStep = 2 Then
                    pnlCategorySelection.BringToFront()
                    cmdBack.Enabled = False
                    cmdNext.Enabled = True
                    cmdFinish.Enabled = False
                    _currentStep = _currentStep - 1
                    SetStepDetails(_currentStep, False)
                ElseIf _currentStep = 3 Then
                    PnlRepSelByReports.BringToFront()
                    cmdBack.Enabled = True
                    cmdNext.Enabled = True
                    cmdFinish.Enabled = False
                    _currentStep = _currentStep - 1
                    SetStepDetails(_currentStep, False)
                ElseIf _currentStep = 4 Then
                    PnlServerSelByreports.BringToFront()
                    _currentStep = _currentStep - 1
                    SetStepDetails(_currentStep, False)
                    cmdBack.Enabled = True
                    cmdNext.Enabled = True
                    cmdFinish.Enabled = False
                ElseIf _currentStep = 5 Then
                    pnlRefServerTimeSelByreports.BringToFront()
                    _currentStep = _currentStep - 1
                    SetStepDetails(_currentStep, False)
                    cmdBack.Enabled = True
                    cmdNext.Enabled = True
                    cmdFinish.Enabled = False
                ElseIf _currentStep = 6 Then
                    _currentStep = _currentStep - 1
                    SetStepDetails(_currentStep, False)
                    pnlCompTimeSelection.BringToFront()
                    PnlExportSettings.SendToBack()
                    cmdBack.Enabled = True
                    cmdNext.Enabled = True
                    cmdFinish.Enabled = False
                ElseIf _currentStep = 7 Then
                    ' From the summary at step 7, export settings come back to the front and the
                    ' compared time panel is pushed behind.
                    _currentStep = _currentStep - 1
                    SetStepDetails(_currentStep, False)
                    PnlExportSettings.BringToFront()
                    pnlCompTimeSelection.SendToBack()
                    cmdBack.Enabled = True
                    cmdNext.Enabled = True
                    cmdFinish.Enabled = False
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "TogglePanelForStepsBackWard")
        End Try
    End Sub

    ''' <summary>
    ''' Fills ArchiveReportCollection from the checked reference archive. The item's ImageKey is
    ''' used as a folder path, and each "*.csv" file there adds its name without extension once. For
    ''' example, files "a.csv" and "b.csv" give "a" and "b". Returns True when at least one name was
    ''' added.
    ''' </summary>
    Private Function GetReferenceArchiveReports(ByRef ArchiveReportCollection As List(Of String)) As Boolean
        Dim blnresult As Boolean = False
        Dim selecteditem As String = String.Empty
        Try
            ArchiveReportCollection.Clear()
            ' Only the first checked item is used, so the list is expected to allow a single
            ' reference.
            selecteditem = lstRefArchiveNameSelectionByArchives.CheckedItems(0).ImageKey
            TempReferenceArchive = lstRefArchiveNameSelectionByArchives.CheckedItems(0).ImageKey
            ' A missing folder adds nothing, which leads to a False result rather than an error.
            If Directory.Exists(selecteditem) Then
                Dim strCSVs() As String = Directory.GetFiles(selecteditem, "*.csv")
                Dim strCSV As String
                Dim intCounter As Integer
                Dim reportstring As String
                For intCounter = 0 To strCSVs.Length - 1
                    strCSV = strCSVs(intCounter)
                    reportstring = String.Empty
                    reportstring = Path.GetFileNameWithoutExtension(strCSV)
                    If ArchiveReportCollection.Contains(reportstring) = False Then
                        ArchiveReportCollection.Add(reportstring)
                    End If
                Next
            End If
            ' Also False when an exception stopped the loop before any name was added.
            If ArchiveReportCollection.Count > 0 Then
                blnresult = True
            Else
                blnresult = False
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetReferencearchivereports")
        End Try
        Return blnresult
    End Function
    ''' <summary>
    ''' Colours yellow every checked item in Displayedarea whose ImageKey equals one of the given
    ''' paths. Unchecked items are left as they are, even when their path matches.
    ''' </summary>
    Public Function MarkInvalidPath(ByVal lstitem As List(Of String), ByVal Displayedarea As ListView) As Boolean
        Try
            Dim SelectedItems As ListView.CheckedListViewItemCollection = Displayedarea.CheckedItems
            For Each Item As String In lstitem
                For Each compitem As ListViewItem In SelectedItems
                    If compitem.ImageKey = Item Then
                        compitem.BackColor = Color.Yellow
                    End If
                Next
            Next
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MarkInvalidPath")
        End Try
    End Function
#End Region
End Class
End Namespace
