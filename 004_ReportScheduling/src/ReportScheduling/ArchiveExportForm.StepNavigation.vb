' Drives the step-by-step pages of a form that schedules a report export. Next and Back move
' _currentStep and call ShowCurrentStep, which hands the permissions category to GoToNextStep2 and
' every other category to GoToNextStep. GoToNextStep2 hides all step frames and shows the one for
' the current step. Step 2 fixes the total step count in _selectedReportIndex. On the last step
' Next becomes "&Finish", and the following call saves the schedule, task and report settings and
' then closes the form. GetUniqueTempTaskName searches for a temporary task name that no existing
' scheduled task uses.
Option Strict Off
Option Explicit On
Imports Pelvera.NTFSManager.Common
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Next (Load also calls it once to show step 1): the first click leaves the "OK" caption for
	''' the wizard captions, then _currentStep moves on by one (not past _selectedReportIndex once
	''' the report kind has set it) and the step is shown, through GoToNextStep2 for the permissions
	''' category (item data 2) and GoToNextStep for the others.
	''' </summary>
	Private Sub cmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNext.Click
		' The "OK" caption marks the first click, so the Back button and the wizard captions are
		' set up only once.
		If cmdNext.Text = "OK" Then
			cmdNext.Text = "&Next>"
			cmdBack.Visible = True
			cmdClose.Text = "C&lose"
		End If
		' Leaving the schedule step, the task name and schedule must pass ValidateTaskInput first (as in
		' PowerExportForm's Next handler); the step routines set _isScheduleStepActive only on that step.
		If _isScheduleStepActive AndAlso Not ValidateTaskInput(Trim(TxtTaskName.Text), gTaskSettings.Mode) Then Exit Sub
		' While _selectedReportIndex is 0 (step 2 not reached, or neither route flag set) the step
		' always advances. Once a total is set, the step stops at it, so clicking Finish on step 5
		' of 5 stays on step 5 and triggers the save path.
		If _selectedReportIndex = 0 Or _currentStep < _selectedReportIndex Then _currentStep = _currentStep + 1
		If _currentStep > 1 Then cmdBack.Enabled = True
		' Before step 2 sets the total, the label reads "of 0".
		lblInfo.Text = "Step " & _currentStep & " of " & _selectedReportIndex
		ShowCurrentStep()
	End Sub

	''' <summary>
	''' Back: one step down (never below step 1), the Next caption back, and that step shown again.
	''' </summary>
	Private Sub cmdBack_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBack.Click
		' Restoring the "&Next>" caption makes sure a return from the Finish step cannot save when
		' the earlier step is shown again.
		If _currentStep > 1 Then _currentStep = _currentStep - 1
		lblInfo.Text = "Step " & _currentStep & " of " & _selectedReportIndex
		cmdNext.Text = "&Next>"
		ShowCurrentStep()
	End Sub

	Private Sub ShowCurrentStep()
		' The SelectedIndex check keeps GetItemData from being called with -1 when no category is
		' chosen.
		If cboReportCategory.SelectedIndex >= 0 AndAlso VB6.Support.GetItemData(cboReportCategory, cboReportCategory.SelectedIndex) = ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
			GoToNextStep2()
		Else
			GoToNextStep()
		End If
	End Sub

	Private Sub GoToNextStep2()
		Dim isStandardTask As Boolean
		Dim saved As Boolean
		Dim reportId As Short
		Dim hostList As New List(Of String)
		Dim hostOption As Integer
		Dim profileName As String
		Dim unscannedHosts As List(Of String)

		' The Finish caption is the only signal that this call should save rather than show a
		' step. The wait cursor is reset in the step branch at the end.
		If cmdNext.Text = "&Finish" Then System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
		' Both flags are cleared on every call and set again only by the step that owns them, so
		' the schedule validation in cmdNext_Click applies only while the schedule frame is shown.
		_isScheduleStepActive = False
		_isFolderListLoaded = False
		' Window redraw is locked while frames are swapped. Both the Finish path and the step path
		' unlock with LockWindowUpdate(0).
		mGlob.LockWindowUpdate(Me.Handle.ToInt32())
		UpdateActionLabel2()
		UpdateDescriptionLabel2()
		' All step frames are hidden first, and each step below then makes exactly its own frame
		' visible.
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
			gTaskSettings.TaskName = Trim(TxtTaskName.Text)
			_scheduleInfo.m_strTaskName = Trim(TxtTaskName.Text)
			' HasCustomData is True whenever _currentPage is zero or more.
			gTaskSettings.HasCustomData = _currentPage >= 0
			_scheduleInfo.m_strTaskParameters = Trim(TxtTaskName.Text)
			My.Forms.MainForm.MessageLabel.Text = "Saving task details..."
			' Mode is wrapped in parentheses, so it is passed by value and SaveScheduleTask cannot
			' change gTaskSettings.Mode.
			saved = SaveScheduleTask((gTaskSettings.Mode))
			gTaskSettings.TaskError = Not saved
			' In Create mode, saved is recomputed from TaskError after the database save, so a
			' TaskError set during that call turns the result to False.
			If gTaskSettings.Mode = "Create" Then
				SaveTaskToDatabase(Trim(TxtTaskName.Text), _isStandardReport)
				saved = saved And Not gTaskSettings.TaskError
			End If
			' In Edit mode the current task name goes to DeleteStaleSchedules. In Create mode an
			' empty name is passed instead.
			If Not (gTaskSettings.Mode = "Create") Then
				DeleteStaleSchedules(cboReports, _isStandardReport, Trim(TxtTaskName.Text), (gTaskSettings.HasCustomData))
			Else
				DeleteStaleSchedules(cboReports, _isStandardReport, "", (gTaskSettings.HasCustomData))
			End If
			' _hasReports is set to True by step 2, so report settings are saved only if the
			' wizard got that far.
			If _hasReports Then
				SaveReportSettings(tvwReports.SelectedNode.Name, _isStandardReport, False, tvwReports.SelectedNode.Text, tvwReports.SelectedNode.Text)
			End If
			' The CBool(IIf(...)) simply turns the comparison into a Boolean.
			isStandardTask = CBool(IIf(gTaskSettings.TaskType = DomainTreeHelpers.TaskType2.TaskTypeStandard, True, False))
			If Not (tvwReports.SelectedNode Is Nothing) Then
				' The node name must be "Report" followed by a number that fits a Short, or CShort
				' fails.
				reportId = CShort(Replace(tvwReports.SelectedNode.Name, "Report", ""))
				' For example, "Report230" sets both flags and "Report215" sets only the shares
				' flag. IDs up to 200, and exactly 220, leave both flags as they were.
				If reportId > 220 Then
					gTaskSettings.HasReportRequiringUsersListSelection = True
					gTaskSettings.HasReportRequiringSharesListSelection = True
				ElseIf reportId > 200 And reportId < 220 Then
					gTaskSettings.HasReportRequiringUsersListSelection = False
					gTaskSettings.HasReportRequiringSharesListSelection = True
				End If
			End If
			' Runs on both success and failure, after the flags above are set, so the flags are
			' included in what is moved.
			DomainTreeHelpers.MoveDataForTaskEx("Source", gTaskSettings)
			My.Forms.MainForm.MessageLabel.Text = ""
			' A success message appears only when saving succeeded. Nothing is shown on failure.
			If saved Then
				If gTaskSettings.Mode = "Create" Then
					MsgBox("Task created successfully.", MsgBoxStyle.Information, "NTFS Security Manager")
				Else
					MsgBox(mGlob.Quotes(Trim(TxtTaskName.Text)) & " has been updated.", MsgBoxStyle.Information, "NTFS Security Manager")
				End If
			End If
			' Redraw is unlocked before Close, because the step branch's unlock at the end is not
			' reached on this path.
			mGlob.LockWindowUpdate(0)
			' _isFinishAllowed becomes True only here, just before Close. The last step sets it
			' back to False.
			_isFinishAllowed = True
			Close()
		Else
			' On the user/group route (7 steps) the steps are: report, user server list, accounts,
			' shares, export, schedule, summary. On the password route (5 steps) they are: report,
			' shares, export, schedule, summary.
			Select Case _currentStep
				Case 1
					' _allowBack makes the scheduled-report list load only the first time step 1
					' is shown.
					If Not _allowBack Then
						LoadScheduledReports("Report")
						_allowBack = True
						RefreshNextButton()
					End If
					cmdBack.Enabled = False
					fraReports.Visible = True
					fraReports.BringToFront()
				Case 2
					' The category combo is locked from step 2 onward, so ShowCurrentStep keeps
					' sending later steps to this routine.
					cboReportCategory.Enabled = False
					cboReportCategory.BackColor = SystemColors.Control
					_hasDomainReports = False
					_isCategoryChanged = False
					_hasReports = True
					' The report list and titles are reloaded only when _clickHandled is set. The
					' flag is cleared again at the end of this step.
					If _clickHandled Then
						LoadReportList()
						UpdatePermissionTitles()
						_exporter = DomainTreeHelpers.GetPermReportObjectTypeForID(tvwReports.SelectedNode.Name)
						If _exporter = NTFSManagerCommon.ObjectTypeEnum.ObjectTypeFolders Then
							lblHideIdenticalPerm.Text = "&Do not display folders that have the same permissions as the parent folder"
						ElseIf _exporter = NTFSManagerCommon.ObjectTypeEnum.ObjectTypeFiles Then
							lblHideIdenticalPerm.Text = "&Do not display files that have the same permissions as the parent folder"
						End If
					End If
					' The total is reset and then chosen again: 7 if _includeUserGroupColumn is
					' set, else 5 if _isPasswordSet is set, else 0.
					_selectedReportIndex = 0
					If _folderCollection Is Nothing Then _folderCollection = New Collection
					If _includeUserGroupColumn Then
						If _selectedReportIndex = 0 Then _selectedReportIndex = 7
					ElseIf _isPasswordSet Then
						If _selectedReportIndex = 0 Then _selectedReportIndex = 5
					End If
					lblInfo.Text = "Step " & CStr(_currentStep) & " of " & CStr(_selectedReportIndex)
					UpdateActionLabel2()
					UpdateDescriptionLabel2()
					' lblAction is placed 10 twips to the right of lblInfo. The left edge and
					' width are turned into twips, 10 is added, and the sum is turned back into
					' pixels.
					lblAction.Left = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lblInfo.Left) + VB6.PixelsToTwipsX(lblInfo.Width) + 10))
					If _includeUserGroupColumn Then
						fraServerSelForUserList.Visible = True
						' When editing, the saved host option picks the radio button: 0 selects
						' chosen accounts and reloads their hosts, 2 selects all accounts with the
						' saved scan profile. Any other value leaves both radio buttons as they
						' are.
						If gTaskSettings.Mode = "Edit" Then
							profileName = String.Empty
							LoadHostOptions(hostOption, tvwReports.SelectedNode.Name, "Reports-Enumeration-UserGroups", profileName)
							If hostOption = 0 Then
								OptSelectedAccounts.Checked = True
								LoadHostsIntoList(_txtAccountFilter, tvwReports.SelectedNode.Name, "Reports-Enumeration-UserGroups")
							ElseIf hostOption = 2 Then
								OptAllAccounts.Checked = True
								DomainTreeHelpers.LoadSelectedScanProfile(profileName, _cboAccountType)
							End If
						Else
							LoadHostsIntoList(_txtAccountFilter, tvwReports.SelectedNode.Name, "Reports-Enumeration-UserGroups")
						End If
					ElseIf _isPasswordSet Then
						System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
						' The enumerator database name depends on the back end: DbName for MDB,
						' SingleSQLDbName otherwise. Folders are reloaded only when
						' CheckReportStatus returns True.
						If CheckReportStatus(tvwReports.SelectedNode.Name, "Reports-Enumeration-Shares", CStr(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")))) Then
							LoadReportFolders(tvwReports.SelectedNode.Name)
						End If
						LoadSharedFolders(lvwFolders, tvwReports.SelectedNode.Name, CStr(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))), _folderCollection)
						' The second LoadSharedFolders overload runs only the first time, because
						' _isEditing then stays True.
						If Not _isEditing Then
							LoadSharedFolders(lvwFolders, tvwReports.SelectedNode.Name, _folderCollection)
							_isEditing = True
						End If
						UpdateControlStates()
						System.Windows.Forms.Cursor.Current = Cursors.Default
						fraServerSelForShareList.Visible = True
						_isFolderListLoaded = True
						txtFolderPath.Focus()
						' If no folders are listed, the folder-selection handler is run directly,
						' as if cmdDomainList3 had been clicked.
						If lvwFolders.Items.Count = 0 Then OnSelectReportClick(cmdDomainList3, New EventArgs())
					End If
					If _clickHandled Then _clickHandled = False
				Case 3
					If _includeUserGroupColumn Then
						System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
						' For chosen accounts, the hosts are collected first when the report
						' status check passes, and then the accounts are loaded.
						If OptSelectedAccounts.Checked Then
							If CheckReportStatus(tvwReports.SelectedNode.Name, "Reports-Enumeration-UserGroups", StartupHelpers.GObj_DataHandler.DbName("Enumerator")) Then
								CollectReportHosts(tvwReports.SelectedNode.Name, "Reports-Enumeration-UserGroups")
							End If
							LoadAccountsForReport(lvwAccountsList, tvwReports.SelectedNode.Name, StartupHelpers.GObj_DataHandler.DbName("Enumerator"))
						ElseIf OptAllAccounts.Checked Then
							' The placeholder entry skips the profile lookup, so hostList stays
							' empty for LoadAccountsFromCheckedTypes.
							If Not (_cboAccountType.SelectedItem.ToString() = "--Select a Profile--") Then
								DomainTreeHelpers.GetComputerListView(_cboAccountType.SelectedItem.ToString(), hostList)
								unscannedHosts = New List(Of String)
								CollectUnscannedHosts(hostList, "Reports-Enumeration-UserGroups", CStr(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))), unscannedHosts)
								' Hosts not yet scanned are enumerated before the accounts are
								' loaded. The selected-accounts list is cleared first.
								If unscannedHosts.Count > 0 Then
									lvwSelectedAccounts.Items.Clear()
									RunEnumerationCollect(unscannedHosts)
								End If
							End If
							LoadAccountsFromCheckedTypes(lvwAccountsList, hostList, StartupHelpers.GObj_DataHandler.DbName("Enumerator"))
						End If
						If lvwAccountsList.Items.Count > 0 Then lvwAccountsList.Items(0).Selected = True
						' The first item is selected again after the saved account selection is
						' loaded.
						LoadAccountsList(lvwSelectedAccounts, tvwReports.SelectedNode.Name, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
						If lvwAccountsList.Items.Count > 0 Then lvwAccountsList.Items(0).Selected = True
						System.Windows.Forms.Cursor.Current = Cursors.Default
						fraUserListSelection.Visible = True
					ElseIf _isPasswordSet Then
						LoadFromSettings(_availableItems)
						fraExportSettings.Visible = True
						ChkExport.Focus()
						_isExportStepActive = True
					End If
				Case 4
					If _includeUserGroupColumn Then
						System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
						If CheckReportStatus(tvwReports.SelectedNode.Name, "Reports-Enumeration-Shares", CStr(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")))) Then
							LoadReportFolders(tvwReports.SelectedNode.Name)
						End If
						LoadSharedFolders(lvwFolders, tvwReports.SelectedNode.Name, CStr(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))), _folderCollection)
						If Not _isEditing Then
							LoadSharedFolders(lvwFolders, tvwReports.SelectedNode.Name, _folderCollection)
							_isEditing = True
						End If
						UpdateControlStates()
						System.Windows.Forms.Cursor.Current = Cursors.Default
						fraServerSelForShareList.Visible = True
						_isFolderListLoaded = True
						If lvwFolders.Items.Count = 0 Then OnSelectReportClick(cmdDomainList3, New EventArgs())
					ElseIf _isPasswordSet Then
						' A schedule is built only when no existing schedule is chosen: defaults
						' in Create mode, otherwise the task is loaded by its trimmed name.
						If cboScheduleTask.SelectedIndex = -1 Then
							_scheduleInfo = New TaskSchedule()
							If gTaskSettings.Mode = "Create" Then
								LoadDefaultSchedule(_scheduleInfo)
							Else
								LoadTask(Trim(TxtTaskName.Text), _scheduleInfo)
							End If
							BuildScheduleSummary()
						End If
						fraScheduleSettings.Visible = True
						_isScheduleStepActive = True
						TxtTaskName.Focus()
					End If
				Case 5
					If _includeUserGroupColumn Then
						LoadFromSettings(_availableItems)
						fraExportSettings.Visible = True
						ChkExport.Focus()
						_isExportStepActive = True
					ElseIf _isPasswordSet Then
						' Folders and level options are written to TempScheduleInfo before
						' RefreshSummary runs, so the summary can show them.
						SaveSharedFolders(lvwFolders, tvwReports.SelectedNode.Name, Trim(TxtTaskName.Text), _folderCollection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
						DomainTreeHelpers.SaveFolderPermBuiltinReportLevelOptions(CStr(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))), tvwReports.SelectedNode.Name, chkHideIdenticalPermissions.CheckState = CheckState.Checked, "", False, False)
						RefreshSummary()
						fraSummary.Visible = True
						txtSchedule.Focus()
					End If
				Case 6
					If _includeUserGroupColumn Then
						If cboScheduleTask.SelectedIndex = -1 Then
							_scheduleInfo = New TaskSchedule()
							If gTaskSettings.Mode = "Create" Then
								LoadDefaultSchedule(_scheduleInfo)
							Else
								LoadTask(Trim(TxtTaskName.Text), _scheduleInfo)
							End If
							BuildScheduleSummary()
						End If
						fraScheduleSettings.Visible = True
						_isScheduleStepActive = True
						TxtTaskName.Focus()
					End If
				Case 7
					If _includeUserGroupColumn Then
						SaveSharedFolders(lvwFolders, tvwReports.SelectedNode.Name, Trim(TxtTaskName.Text), _folderCollection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
						DomainTreeHelpers.SaveFolderPermBuiltinReportLevelOptions(CStr(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))), tvwReports.SelectedNode.Name, chkHideIdenticalPermissions.CheckState = CheckState.Checked, "", False, False)
						' Only the user/group route also saves the selected accounts before
						' building the summary.
						SaveSelectedAccounts(Trim(TxtTaskName.Text), tvwReports.SelectedNode.Name, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
						RefreshSummary()
						fraSummary.Visible = True
						txtSchedule.Focus()
					End If
			End Select
			' Reaching the total changes the caption to Finish, which makes the next call take the
			' save path.
			If _currentStep = _selectedReportIndex Then
				cmdNext.Text = "&Finish"
				_isFinishAllowed = False
			End If
			System.Windows.Forms.Cursor.Current = Cursors.Default
			mGlob.LockWindowUpdate(0)
		End If
	End Sub

	''' <summary>
	''' Returns False with an empty name if the scheduler component cannot be created or a task
	''' lookup fails. Otherwise it probes "__@ARKVolatileTask0@__", then 1, 2 and so on, and
	''' returns the first name with no existing task.
	''' </summary>
	Private Function GetUniqueTempTaskName(ByRef taskName As String) As Boolean
		' Errors do not raise here. Err is checked explicitly after CreateObject and after the name
		' search.
		On Error Resume Next
		Dim keepSearching As Boolean
		Dim index As Short
		Dim scheduler As Object
		' The result starts as False with an empty name, so each early exit below returns that
		' state.
		GetUniqueTempTaskName = False
		taskName = ""
		Err.Clear()
		' The created object is used only to check that the scheduler component can be created.
		scheduler = CreateObject("NTFSSecAudScheduleMgr.JobScheduler", "")
		If Err.Number <> 0 Then
			MsgBox("Unable to load the schedule component. NTFSSecurityManager may not work properly.", MsgBoxStyle.Critical, "NTFS Security Manager")
			NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "PowerExport", "GetUniqueTempTaskName")
			Err.Clear()
			Exit Function
		End If
		index = 0
		keepSearching = True
		' Each pass tries the next index, for example "__@ARKVolatileTask2@__" when indexes 0 and
		' 1 are already taken.
		Do While keepSearching
			taskName = "__@ARKVolatileTask" & CStr(index) & "@__"
			If Not DomainTreeHelpers.IsTaskExists(taskName) Then
				Exit Do
			End If
			index = index + 1
		Loop
		' Under Resume Next, an error raised during the search is seen only here, after the loop.
		' The name is then cleared and False is returned.
		If Err.Number <> 0 Then
			NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "PowerExport", "GetUniqueTempTaskName")
			taskName = ""
			Err.Clear()
			Exit Function
		End If
		' True is returned only when both the component check and the search finished without an
		' error.
		GetUniqueTempTaskName = True
	End Function
End Class
End Namespace
