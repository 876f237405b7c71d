' Drives the Next button of a multi-step wizard that builds a scheduled report task.
' OnNextButtonClick checks whatever the current step shows, raises _currentStep and then routes by
' report kind: standard reports go to NavigateWizard, domain user resource reports to
' NavigateToStep, and Permissions reports to ShowPermissionsStep, which hands on to
' NavigateToServerStep. Each navigator hides the wizard panels, shows the one for the new step and
' changes the Next caption to Finish on the last step. NavigateToStep's Finish branch saves the
' task, its schedule and its report choices, then closes the form. Form fields such as
' _currentStep, _highestStep and the report-kind flags carry the wizard state between clicks. The
' flags _folderStepActive, _exportStepActive and _isDirty tell the next click which checks to run.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.PowerPacks
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6


Namespace ReportScheduling
Partial Friend Class PowerExportForm
	Inherits System.Windows.Forms.Form
	
#Region "Windows Form Designer generated code "
#End Region 

#Region "Constants"
#End Region
	
#Region "Variables"
    ''' <summary>
    ''' True when HasCheckedWithinDepth finds a check within depth 3 from the first child of the
    ''' Domains node; it is computed on step 2 after a category change. With _includeServerReports
    ''' it sets the step count: 7 when both flags are set, 6 when only one is. It also decides
    ''' whether the domain tree is saved on Finish.
    ''' </summary>
    Private _domainReportsSelected As Boolean
	
#End Region
	
	''' <summary>
	''' A failed check shows a message or tip and exits before _currentStep is raised. The checks
	''' run in this order: report trees on steps 2 and 3, accounts on step 3, shared folders,
	''' delivery and e-mail, then task name, run-as account and password once the schedule panel has
	''' set _isDirty. Only after all of them pass is the step raised and the new panel drawn.
	''' </summary>
	Private Sub OnNextButtonClick(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNext.Click
		
        '*********************************************************************
        'Procedure Name         : OnNextButtonClick
        'Description            : Event procedure that handles the Click event of the cmdNext Command button
        'Parameters             : None
        'Arguments              : None
        'Precondition           : None
        'Postcondition          : None
        'Called from            : User Action
        '*********************************************************************

        Dim TV As System.Windows.Forms.TreeView = Nothing
        ' Completes the prompt text as "Domains" or "Servers".
        Dim sPrefix As String = ""
        Dim strInvalidEmailIDs As String
        Dim eScrId As ReportCategory
        Dim bPathSelected As Boolean

        If cmdNext.Text = "OK" Then
            cmdNext.Text = "&Next>"
            cmdBack.Visible = True
            cmdClose.Text = "C&lose"
        End If

        ' Leaving step 2 of a domain or server report: the domain tree is checked when domain
        ' reports were chosen, otherwise the server tree.
        If _currentStep = 2 Then
            If _domainReportsSelected Then
                TV = tvwDomainReports
                sPrefix = "Domain"
            ElseIf _includeServerReports Then
                TV = tvwServerReports
                sPrefix = "Server"
            ElseIf _includeSelectedReport = True Then

            End If

            ' TV is set only in the first two branches above, so this guard keeps a Permissions
            ' report away from TV.SelectedNode.
            If _domainReportsSelected Or _includeServerReports Then
                ' When HasNodeWithReports fails, the grid is reloaded for the tree's selected node
                ' and the click stops with a prompt.
                If Not HasNodeWithReports(TV, _isStandardReport) Then
                    If _domainReportsSelected Then
                        Call LoadDomainScanRows(grdDomains, TV.SelectedNode.Name, _isStandardReport)
                    ElseIf _includeServerReports Then
                        Call LoadServerRows(grdServers, TV.SelectedNode.Name, _isStandardReport)
                    ElseIf _includeSelectedReport = True Then

                    End If
                    MsgBox("Select " & sPrefix & "s for each report.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    Exit Sub
                End If
            End If
        End If

        If _currentStep = 3 Then
            ' A Permissions report with a User/Group column takes its accounts on step 3.
            If _includeSelectedReport = True Then
                If _includeUserGroupColumn Then
                    If lvwSelectedAccounts.Items.Count = 0 Then
                        MsgBox("Select at least one user/group account.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                        Exit Sub
                    End If
                End If
            End If
            If _domainReportsSelected And _includeServerReports Then 'ensure that atleast one server is selected for shared reports when both
                If Not HasNodeWithReports(tvwServerReports, _isStandardReport) Then
                    Call LoadServerRows(grdServers, tvwServerReports.SelectedNode.Name, _isStandardReport)
                    MsgBox("Select Servers for each report", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    Exit Sub
                End If
            End If
        End If


        ' On the shared-folder panel, pressing Next while the path box has focus and holds text
        ' adds that folder and stays on the step. Only when that does not apply must a folder in
        ' the list be selected.
        If _folderStepActive Then

            bPathSelected = True
            If Not Me.ActiveControl Is Nothing Then
                If LCase(Me.ActiveControl.Name) = "txtfolderpath" Then
                    ' Under Option Strict Off, Len of the trimmed text converts to Boolean, so any
                    ' nonzero length counts as True. A path of only blanks falls through to the
                    ' list check.
                    If Len(Trim(txtFolderPath.Text)) Then
                        Call OnAddFolderClick(cmdAddFolder, New System.EventArgs())
                        bPathSelected = False
                        Exit Sub
                    End If
                End If
            End If
            If bPathSelected = True Then
                If Not IsAnySharedFolderSelectedInListview(lvwFolders) Then
                    MsgBox("Select at least one shared folder.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    Exit Sub
                End If
            End If

        End If

        ' ValidateDeliveryOptions alone decides whether to stay. The e-mail block below applies
        ' only on steps 3 to 6 and only while SelectAllCheckBox is checked.
        If _exportStepActive = True Then
            If ValidateDeliveryOptions(_includeSelectedReport, _includeUserGroupColumn, _domainReportsSelected, _includeServerReports, _isStandardReport) = False Then
                Exit Sub
            End If
            If _currentStep >= 3 And _currentStep <= 6 Then
                If SelectAllCheckBox.CheckState = System.Windows.Forms.CheckState.Checked Then
                    ' NotesTextBox takes the To address. When it is empty the click stops with a
                    ' tip; otherwise ValidateFromAddressRich must accept it.
                    If NotesTextBox.Text = "" Then
                        Call ShowTip(ToolTip1, "Enter a value for To address.", NotesTextBox, "E-mail Feature", ToolTipIcon.Info)
                        Call ShowTip(ToolTip1, "Enter a value for To address.", NotesTextBox, "E-mail Feature", ToolTipIcon.Info)
                        Exit Sub
                    Else
                        strInvalidEmailIDs = String.Empty
                        If ValidateFromAddressRich(NotesTextBox, strInvalidEmailIDs) = False Then
                            Exit Sub
                        End If
                    End If

                    ' For a new task the server and sender boxes are filled in. If both boxes and
                    ' both stored strings are empty, the values come from GetPreviousSettings.
                    ' Otherwise, if either box is empty, both boxes take the stored strmailserver
                    ' and strfromaddress.
                    If gTaskSettings.Mode = "Create" Then
                        If _additionalMailSettings.SmtpServerTextBox.Text = "" And _additionalMailSettings.FromTextBox.Text = "" And strmailserver = "" And strfromaddress = "" Then
                            Call GetPreviousSettings(_additionalMailSettings.SmtpServerTextBox.Text, _additionalMailSettings.FromTextBox.Text)
                        ElseIf _additionalMailSettings.SmtpServerTextBox.Text = "" Or _additionalMailSettings.FromTextBox.Text = "" Then
                            _additionalMailSettings.SmtpServerTextBox.Text = strmailserver
                            _additionalMailSettings.FromTextBox.Text = strfromaddress
                        End If
                    End If

                    ' If a server or sender is still missing, the mail settings dialog opens with
                    ' the To box copied in. OK keeps body, subject, sender and server in the
                    ' shared strings, which the check above reads on later clicks.
                    If _additionalMailSettings.SmtpServerTextBox.Text = "" Or _additionalMailSettings.FromTextBox.Text = "" Then
                        _additionalMailSettings.ToTextBox.Text = NotesTextBox.Text.Trim
                        Dim resp As System.Windows.Forms.DialogResult
                        resp = _additionalMailSettings.ShowDialog()
                        If resp = System.Windows.Forms.DialogResult.OK Then
                            strmailbody = _additionalMailSettings.MailBodyBox.Text
                            strmailsubject = _additionalMailSettings.SubjectTextBox.Text
                            strfromaddress = _additionalMailSettings.FromTextBox.Text
                            strmailserver = _additionalMailSettings.SmtpServerTextBox.Text
                        ElseIf resp = System.Windows.Forms.DialogResult.Cancel Then
                            _currentStep = _currentStep - 1
                        End If
                    End If
                End If
            End If

            ' Runs on every Next from the delivery panel that passes the checks above, so the
            ' choices are kept even if the print question below is answered No.
            Call SaveExportSettings(_reportSettings)

            If _currentStep >= 3 And _currentStep <= 6 Then
                ' _isLoaded is set before the question, so the print warning appears at most once
                ' while it stays True. Answering No leaves the wizard on the delivery step.
                If _isLoaded = False Then
                    _isLoaded = True
                    If ChkPrint.CheckState = System.Windows.Forms.CheckState.Checked Then
                        If MsgBox("Selecting the Print option will send all pages of the reports directly to the printer using default print settings." & vbCrLf & vbCrLf & "Continue?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "NTFS Security Manager") = MsgBoxResult.No Then
                            Exit Sub
                        End If
                    End If
                End If
            End If

        End If

        ' _isDirty is set when a schedule panel is shown and cleared by each navigator, so these
        ' task checks run only when leaving the schedule step.
        If _isDirty = True Then
            If ValidateTask(Trim(TxtTaskName.Text), gTaskSettings.Mode) = False Then
                Exit Sub
            End If

            If IsValidRunAsName(txtRunas.Text) = False Then
                Exit Sub
            End If

            ' A password of "." or empty means none is set yet. With a run-as account the password
            ' dialog opens, and the click stops if the value is still "." afterwards. Without an
            ' account the password is stored as empty.
            If _scheduleSettings.m_strPassword = "." Or _scheduleSettings.m_strPassword = "" Then
                If txtRunas.Text <> "" Then
                    Call OpenPasswordDialog(cmdSetpassword, New System.EventArgs())
                    If _scheduleSettings.m_strPassword = "." Then
                        Exit Sub
                    End If
                Else
                    _scheduleSettings.m_strPassword = ""
                End If
            End If
        End If

        ' The step never goes past _highestStep. On the last step the Finish caption makes the
        ' navigator save instead of drawing a panel.
        If _currentStep < _highestStep Then
            _currentStep = _currentStep + 1
        End If

        lblInfo.Text = "Step " & _currentStep & " of " & _highestStep

        If _currentStep > 1 Then
            cmdBack.Enabled = True
        End If

        ' Standard reports use NavigateWizard; otherwise the selected category decides. Domain
        ' user resource reports get a checkbox tree and NavigateToStep, while Permissions reports
        ' get a single-selection tree with icons and ShowPermissionsStep.
        If _isStandardReport = True Then
            tvwReports.ImageList = Nothing
            tvwReports.CheckBoxes = True
            NavigateWizard()
        Else
            eScrId = GetSelectedCategory()

            If eScrId = ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then
                tvwReports.ImageList = Nothing
                tvwReports.CheckBoxes = True
                NavigateToStep()
            ElseIf eScrId = ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
                tvwReports.ImageList = ImgListTvw
                tvwReports.CheckBoxes = False
                ShowPermissionsStep()
            Else
                ' With neither category selected, the prompt is shown and the combo is set back to
                ' the task's scheduled category: item 1 for domain user resource reports, item 2
                ' for any other.
                lblInfo.Text = CategoryPrompt
                If gTaskSettings.ScheduledReportCategory = ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then
                    cboReportCategory.SelectedItem = cboReportCategory.Items(1)
                Else
                    cboReportCategory.SelectedItem = cboReportCategory.Items(2)
                End If
            End If
        End If

    End Sub
	
#Region "Private Functions and Procedures"
	
	''' <summary>
	''' The step number is already raised, so the Select works on _currentStep - 1; for example,
	''' step 2 is Case 1. With one tree the steps are report list, report tree, criteria, delivery,
	''' schedule and summary (6). With both trees the server tree is inserted as step 3, giving 7.
	''' Finish is recognised by the Next caption that is set when the last step is shown.
	''' </summary>
	Private Sub NavigateToStep()
        '*********************************************************************
        'Procedure Name         : NavigateToStep
        'Description            : Shows the panel of the current wizard step. On Finish saves
        '                         the task and its schedule and closes the form.
        'Parameters             : None
        'Arguments              : None
        'Precondition           : None
        'Postcondition          : None
        'Called from            : OnNextButtonClick
        '*********************************************************************

        Dim objNode As System.Windows.Forms.TreeNode = Nothing
        Dim TV As System.Windows.Forms.TreeView = Nothing
        Dim noOfComboItems As System.Int16
        Dim bTaskSaved As Boolean
		
		' The wait cursor is set only on Finish. Only the step branch sets it back to default; the
		' Finish path closes the form instead.
		If cmdNext.Text = "&Finish" Then
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		End If
		
        ' Cleared on every pass, so OnNextButtonClick's task checks run only after a schedule
        ' panel sets the flag again.
        _isDirty = False

        ' Stops redrawing while panels are swapped. Both branches below release it with
        ' LockWindowUpdate(0).
        LockWindowUpdate(Me.Handle.ToInt32)

        Call UpdateActionLabel2()
        Call UpdateDescriptionLabel()

        'disable all frames
        fraReportType.Visible = False
        fraReports.Visible = False
        fraDomainReport.Visible = False
        fraServerReport.Visible = False
        fraExportSettings.Visible = False
        fraCriteria.Visible = False
        fraServerSelForUserList.Visible = False
        fraUserListSelection.Visible = False
        fraServerSelForShareList.Visible = False
        fraScheduleSettings.Visible = False
        fraSummary.Visible = False

        If cmdNext.Text = "&Finish" Then
            fraSummary.Visible = True
            gTaskSettings.IsDirty = True
            ' The trimmed task name is used as the task name, the schedule's name and the
            ' schedule's parameters.
            gTaskSettings.TaskName = Trim(TxtTaskName.Text)
            _scheduleSettings.m_strTaskName = Trim(TxtTaskName.Text)
            ' A negative _customDataIndex means the task has no custom data.
            gTaskSettings.HasCustomData = _customDataIndex >= 0
            _scheduleSettings.m_strTaskParameters = Trim(TxtTaskName.Text)
            My.Forms.MainForm.MessageLabel.Text = "Saving task details..."
            ' The schedule save result, and for a new task its database row, decide TaskError and
            ' the success message. The database and tree saves below run either way.
            bTaskSaved = SaveTaskSchedule((gTaskSettings.Mode))
            gTaskSettings.TaskError = Not bTaskSaved
            If gTaskSettings.Mode = "Create" Then
                Call SaveTaskToDatabase(Trim(TxtTaskName.Text), _isStandardReport)
                bTaskSaved = bTaskSaved And Not gTaskSettings.TaskError
            End If
            ' DeleteStaleScheduleRows takes cboReports and the task name; a new task passes an
            ' empty name.
            If gTaskSettings.Mode <> "Create" Then
                Call DeleteStaleScheduleRows(cboReports, _isStandardReport, Trim(TxtTaskName.Text), (gTaskSettings.HasCustomData))
            Else
                Call DeleteStaleScheduleRows(cboReports, _isStandardReport, "", (gTaskSettings.HasCustomData))
            End If
            ' Only the trees for the report kinds chosen on step 2 are saved.
            If _domainReportsSelected = True Then
                Call SaveTreeNodes(tvwDomainReports, _isStandardReport, False)
            End If
            If _includeServerReports = True Then
                Call SaveTreeNodes(tvwServerReports, _isStandardReport, False)
            End If
            ' A Permissions task keeps its one report, with the shared folders (and accounts) it takes.
            If _includeSelectedReport = True Then
                Call SaveReportSchedule(tvwReports.SelectedNode.Name, _isStandardReport, False, tvwReports.SelectedNode.Text, tvwReports.SelectedNode.Text)
            End If
            Dim bIsNewTaskScheduled As Boolean
            bIsNewTaskScheduled = IIf(gTaskSettings.TaskType = DomainTreeHelpers.TaskType2.TaskTypeStandard, True, False)
            ' Shared folder selection is flagged for a report with a User/Group column or when
            ' folders were chosen; user list selection is flagged only with the column.
            gTaskSettings.HasReportRequiringSharesListSelection = _includeUserGroupColumn Or _folderSelectionMade
            gTaskSettings.HasReportRequiringUsersListSelection = _includeUserGroupColumn

            Call MoveDataForTaskEx("Source", gTaskSettings)
            My.Forms.MainForm.MessageLabel.Text = ""

            ' Only after a successful save is the task written to Schedules.XML under the current
            ' path, tagged "MDB" or "SQL" from the backend option, or empty for any other option.
            ' Create and edit both write it; only the message differs.
            If bTaskSaved = True Then
                Dim mgrTypeOfTask As String
                mgrTypeOfTask = String.Empty
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mgrTypeOfTask = "MDB"
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    mgrTypeOfTask = "SQL"
                End If
                If gTaskSettings.Mode = "Create" Then
                    Call CheckandCreateTaskSettings(NTFSManagerCommon.mGlob.CurrentPath("Schedules.XML", True), Trim(TxtTaskName.Text), mgrTypeOfTask)
                    MsgBox("Task created successfully.", MsgBoxStyle.Information, "NTFS Security Manager")
                Else
                    Call CheckandCreateTaskSettings(NTFSManagerCommon.mGlob.CurrentPath("Schedules.XML", True), Trim(TxtTaskName.Text), mgrTypeOfTask)
                    MsgBox(Quotes(Trim(TxtTaskName.Text)) & " has been updated.", MsgBoxStyle.Information, "NTFS Security Manager")
                End If
            End If

            LockWindowUpdate(0)
            _isNavigating = True
            Me.Close()
        Else
            Select Case _currentStep - 1
                Case 0
                    ' Step 1, the report list: its check states load once per form, guarded by
                    ' _firstStepInitialized, and Back is disabled.
                    If _firstStepInitialized = False Then
                        Call LoadScheduledReportChecks("unchecked")
                        _firstStepInitialized = True
                        Call UpdateNextButtonState()
                    End If
                    cmdBack.Enabled = False

                    fraReports.Visible = True
                    fraReports.BringToFront()

                Case 1
                    ' Step 2: from here on the category combo is locked.
                    cboReportCategory.Enabled = False
                    cboReportCategory.BackColor = System.Drawing.SystemColors.Control
                    _includeSelectedReport = False
                    ' The report-kind flags are recomputed and the trees rebuilt only after a
                    ' category change; otherwise the earlier values stand.
                    If _categoryChanged = True Then
                        Call PopulateReportCombo()

                        If _lastSelectedReport = "Domains" Then
                            _domainReportsSelected = HasCheckedWithinDepth(tvwReports.Nodes("Domains").FirstNode, 3)
                        Else
                            _domainReportsSelected = False
                        End If

                        _includeServerReports = False
                        ' When the last selection was Domains, objNode stays Nothing, so the loop
                        ' is skipped and server reports stay False. Otherwise the top-level nodes
                        ' are walked from the first until one has a check within depth 3.
                        If _lastSelectedReport <> "Domains" Then
                            objNode = tvwReports.Nodes(0)
                        End If

                        Do While Not objNode Is Nothing And _includeServerReports = False
                            _includeServerReports = HasCheckedWithinDepth(objNode, 3)
                            objNode = objNode.NextNode
                        Loop

                        If _domainReportsSelected = True Then
                            Call PopulateDomainReports(False)
                            Call SaveReportCriteria(tvwDomainReports)
                        End If

                        If _includeServerReports = True Then
                            Call LoadServerReportTree(False)
                            Call SaveReportCriteria(tvwServerReports)
                        End If

                    End If

                    ' The step count is 7 when both trees are used, 6 for one and 0 when neither.
                    _highestStep = 0
                    If _domainReportsSelected And _includeServerReports Then
                        _highestStep = 7
                    ElseIf _domainReportsSelected Or _includeServerReports Then
                        _highestStep = 6
                    End If
                    lblInfo.Text = "Step " & _currentStep & " of " & _highestStep
                    Call UpdateActionLabel2()
                    Call UpdateDescriptionLabel()
                    ' lblAction is placed 10 twips right of lblInfo's right edge. At the usual 15
                    ' twips per pixel, that gap is under one pixel.
                    lblAction.Left = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lblInfo.Left) + VB6.PixelsToTwipsX(lblInfo.Width) + 10))

                    ' The domain tree is shown first when domain reports are chosen, otherwise the
                    ' server tree.
                    If _domainReportsSelected = True Then
                        fraDomainReport.Visible = True
                        tvwDomainReports.Focus()
                        TV = tvwDomainReports
                        noOfComboItems = 0
                    ElseIf _includeServerReports = True Then
                        fraServerReport.Visible = True
                        tvwServerReports.Focus()
                        TV = tvwServerReports
                        noOfComboItems = 1
                    End If

                    If _categoryChanged = True Then
                        If _domainReportsSelected Or _includeServerReports Then
                            ' After a category change, the grid is filled for the tree's selected
                            ' node when HasNodeWithReports fails, as on Next from step 2.
                            If Not HasNodeWithReports(TV, _isStandardReport) Then
                                If _domainReportsSelected = True Then
                                    Call LoadDomainScanRows(grdDomains, TV.SelectedNode.Name, _isStandardReport)
                                ElseIf _includeServerReports = True Then
                                    Call LoadServerRows(grdServers, TV.SelectedNode.Name, _isStandardReport)
                                End If
                            End If
                        End If
                    End If

                    If _categoryChanged = True Then
                        _categoryChanged = False
                    End If

                ' Step 3: the criteria tree is rebuilt on every visit. With both trees this is the
                ' server tree step. When _isExporting is set, it reloads the server rows once if
                ' the tree fails HasNodeWithReports, then the flag is cleared.
                Case 2
                    Call PopulateReportTree(tvwCriteriaSettings)
                    If _domainReportsSelected = True And _includeServerReports = True Then
                        fraServerReport.Visible = True
                        tvwServerReports.Focus()
                        TV = tvwServerReports
                        noOfComboItems = 1
                        If _isExporting = True Then
                            If HasNodeWithReports(TV, _isStandardReport) = False Then
                                Call LoadServerRows(grdServers, tvwServerReports.SelectedNode.Name, _isStandardReport)
                            End If
                            _isExporting = False
                        End If

                    ElseIf _domainReportsSelected = True Or _includeServerReports = True Then
                        fraCriteria.Visible = True
                        tvwCriteriaSettings.Focus()
                    End If

                ' Step 4 shows criteria when both trees are used. With one tree it shows the
                ' delivery panel and sets _exportStepActive so the next click validates delivery.
                Case 3
                    If _domainReportsSelected = True And _includeServerReports = True Then
                        fraCriteria.Visible = True
                        tvwCriteriaSettings.Focus()
                    Else
                        If _domainReportsSelected = True Or _includeServerReports = True Then
                            Call LoadExportSettings(_reportSettings)
                            fraExportSettings.Visible = True
                            _exportStepActive = True
                            ChkExport.Focus()
                        ElseIf _includeSelectedReport = True Then
                            If _includeUserGroupColumn = True Then
                                fraServerSelForShareList.Visible = True
                            ElseIf _folderSelectionMade = True Then
                                fraExportSettings.Visible = True
                            End If
                        End If
                    End If
                ' Step 5 shows delivery with both trees and the schedule with one.
                Case 4
                    If _domainReportsSelected = True And _includeServerReports = True Then
                        Call LoadExportSettings(_reportSettings)
                        fraExportSettings.Visible = True
                        _exportStepActive = True

                        ChkExport.Focus()
                    ElseIf _domainReportsSelected = True Or _includeServerReports = True Then
                        ' A schedule is reloaded only when nothing is selected in cboScheduleTask:
                        ' defaults for a new task, or the stored settings by task name when
                        ' editing. Setting _isDirty makes the next click check the task name,
                        ' run-as account and password.
                        If cboScheduleTask.SelectedIndex = -1 Then
                            _scheduleSettings = New TaskSchedule
                            If gTaskSettings.Mode = "Create" Then
                                Call LoadSchedule(_scheduleSettings)
                            Else
                                Call LoadTaskSettings(Trim(TxtTaskName.Text), _scheduleSettings)
                            End If
                            Call UpdateScheduleText()
                        End If
                        fraScheduleSettings.Visible = True
                        _isDirty = True
                        TxtTaskName.Focus()
                    End If
                ' Step 6 shows the schedule with both trees, and the summary, the last step, with
                ' one.
                Case 5
                    If _domainReportsSelected = True And _includeServerReports = True Then
                        If cboScheduleTask.SelectedIndex = -1 Then
                            _scheduleSettings = New TaskSchedule
                            If gTaskSettings.Mode = "Create" Then
                                Call LoadSchedule(_scheduleSettings)
                            Else
                                Call LoadTaskSettings(Trim(TxtTaskName.Text), _scheduleSettings)
                            End If
                            Call UpdateScheduleText()
                        End If

                        fraScheduleSettings.Visible = True
                        _isDirty = True
                        TxtTaskName.Focus()
                    ElseIf _domainReportsSelected = True Or _includeServerReports = True Then
                        Call RefreshSummary()
                        fraSummary.Visible = True
                        txtSchedule.Focus()
                    ElseIf _includeSelectedReport = True Then
                        If _includeUserGroupColumn = True Then
                            fraExportSettings.Visible = True
                            ChkExport.Focus()
                            _exportStepActive = True
                        ElseIf _folderSelectionMade = True Then
                            Call RefreshSummary()
                            fraSummary.Visible = True
                            txtSchedule.Focus()
                        End If
                    End If

                ' Step 7 is the summary when both trees are used.
                Case 6
                    If _domainReportsSelected = True Or _includeServerReports Then
                        Call RefreshSummary()
                        fraSummary.Visible = True
                        txtSchedule.Focus()
                    ElseIf _includeSelectedReport = True Then
                        If _includeUserGroupColumn = True Then
                            If cboScheduleTask.SelectedIndex = -1 Then
                                _scheduleSettings = New TaskSchedule
                                If gTaskSettings.Mode = "Create" Then
                                    Call LoadSchedule(_scheduleSettings)
                                Else
                                    Call LoadTaskSettings(Trim(TxtTaskName.Text), _scheduleSettings)
                                End If
                                Call UpdateScheduleText()
                            End If
                            fraScheduleSettings.Visible = True
                            _isDirty = True
                            TxtTaskName.Focus()
                        End If
                    End If
                Case 7
                    If _includeSelectedReport = True Then
                        If _includeUserGroupColumn = True Then
                            Call RefreshSummary()
                            fraSummary.Visible = True
                            txtSchedule.Focus()
                        End If
                    End If
            End Select

            ' On the last step the caption becomes Finish, so the next pass through this method
            ' saves instead of drawing a panel.
            If _currentStep = _highestStep Then
                cmdNext.Text = "&Finish"
                _isNavigating = False
            End If

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            LockWindowUpdate(0)

        End If



    End Sub
	
	
	
	''' <summary>
	''' Next in a Permissions report. Leaving the report list (step 2) reads the selected report:
	''' one with a User/Group column (IDs above 220) takes 7 steps (report, server, accounts, shared
	''' folders, delivery, schedule, summary), one on shared folders 5 (report, shared folders,
	''' delivery, schedule, summary). Entering the accounts step lists the accounts of the server or
	''' scan profile chosen on the server step.
	''' </summary>
	Private Sub ShowPermissionsStep()
		' _includeSelectedReport is read by OnNextButtonClick's account check on step 3 and by the
		' Finish branch of NavigateToStep, which saves this one report.
		If _currentStep = 2 And cmdNext.Text <> "&Finish" Then
			Call UpdatePermissionsTitles()
			_includeSelectedReport = True
			_highestStep = IIf(_includeUserGroupColumn, 7, 5)
			lblInfo.Text = "Step " & _currentStep & " of " & _highestStep
		ElseIf _currentStep = 3 And _includeUserGroupColumn Then
			Call OnAddAccountsClicked(cmdShowAccounts, New System.EventArgs())
		End If
		' Every path ends here. NavigateToServerStep passes step 1 and Finish on to
		' NavigateToStep.
		NavigateToServerStep()
	End Sub

	''' <summary>
	''' Shows the panel of _currentStep in a Permissions report, on Next and on Back (from the
	''' accounts back to the server step, and so on). The report list and Finish are NavigateToStep's.
	''' </summary>
	Private Sub NavigateToServerStep()
		' Step 1 and Finish use NavigateToStep's panels and save logic.
		If _currentStep = 1 Or cmdNext.Text = "&Finish" Then
			NavigateToStep()
			Exit Sub
		End If
		LockWindowUpdate(Me.Handle.ToInt32)
		fraReports.Visible = False
		fraServerSelForUserList.Visible = False
		fraUserListSelection.Visible = False
		fraServerSelForShareList.Visible = False
		fraExportSettings.Visible = False
		fraScheduleSettings.Visible = False
		fraSummary.Visible = False
		' Cleared so the task checks do not run on the next click unless the schedule case below
		' sets the flag again.
		_isDirty = False
		' Without a User/Group column the shared folders are step 2, else step 4.
		Select Case _currentStep - IIf(_includeUserGroupColumn, 2, 0)
			Case 0
				lblAction.Text = ServerSelectionSuffix
				lblDescription.Text = ServerSelectionHint
				fraServerSelForUserList.Visible = True
			Case 1
				lblAction.Text = UserGroupSelectionSuffix
				lblDescription.Text = AccountInstructions
				fraUserListSelection.Visible = True
			Case 2
				lblAction.Text = SharedFolderSelectionSuffix
				lblDescription.Text = FolderInstructions
				' The folders kept for the report (an edited task's) are listed on the first visit.
				If Not _isEditing Then
					Call LoadSharedFolders(lvwFolders, tvwReports.SelectedNode.Name, _addedShares)
					_isEditing = True
				End If
				fraServerSelForShareList.Visible = True
			Case 3
				lblAction.Text = DeliveryOptionsSuffix
				lblDescription.Text = DeliveryInstructions
				Call LoadExportSettings(_reportSettings)
				fraExportSettings.Visible = True
			Case 4
				lblAction.Text = ScheduleSettingsSuffix
				lblDescription.Text = ScheduleInstructions
				' The schedule is rebuilt only when no entry is picked in cboScheduleTask.
				' _isDirty makes the next click validate the task name, run-as account and
				' password.
				If cboScheduleTask.SelectedIndex = -1 Then
					_scheduleSettings = New TaskSchedule
					If gTaskSettings.Mode = "Create" Then
						Call LoadSchedule(_scheduleSettings)
					Else
						Call LoadTaskSettings(Trim(TxtTaskName.Text), _scheduleSettings)
					End If
					Call UpdateScheduleText()
				End If
				fraScheduleSettings.Visible = True
				_isDirty = True
			Case 5
				lblAction.Text = SummarySuffix
				lblDescription.Text = FinishHint
				' The folders and their options go to the temporary store, which Finish moves to the task.
				Call SaveSharedFolders(lvwFolders, tvwReports.SelectedNode.Name, Trim(TxtTaskName.Text), _addedShares, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("TempScheduleInfo"), GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")), GObj_DataHandler.GetTableResName("TempScheduleInfo"))
				Call SaveFolderPermBuiltinReportLevelOptions(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("TempScheduleInfo"), GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")), tvwReports.SelectedNode.Name, chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked, GObj_DataHandler.GetTableResName("TempScheduleInfo"), chkIncludeMembership.Checked, chkIncludeSid.Checked)
				Call RefreshSummary()
				fraSummary.Visible = True
		End Select
		' The step flags follow the visible panel, so OnNextButtonClick runs the folder and
		' delivery checks only while those panels are showing.
		_folderStepActive = fraServerSelForShareList.Visible
		_exportStepActive = fraExportSettings.Visible
		' With the Finish caption, the next click reaches NavigateToStep's save branch.
		If _currentStep = _highestStep Then cmdNext.Text = "&Finish"
		LockWindowUpdate(0)
	End Sub

#End Region
	
End Class
End Namespace
