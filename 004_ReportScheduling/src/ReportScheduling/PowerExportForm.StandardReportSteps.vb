' Drives the steps of the report-scheduling wizard and saves the finished task. NavigateWizard
' reads _currentStep but never changes it. It hides every frame and then shows the one for that
' step, rebuilding the domain and server report trees only when the report category has changed.
' The number of steps depends on whether both domain and server reports are checked. On Finish it
' saves the schedule, the tblScheduleMain row, the selected tree nodes and the Schedules.XML
' entry, then closes the form. The radio-button, close and monthly-option handlers reset or adjust
' the shared wizard fields that these steps read.
#Region "Imports Directives"
Imports Microsoft.Win32
Imports System.IO
Imports Pelvera.Windows.Application
Imports System.Collections.ObjectModel
Imports Pelvera.NTFSManager.Common.NTFSManagerCommon
Imports Pelvera.NTFSManager.Common

#End Region

Namespace ReportScheduling

Partial Friend Class PowerExportForm
	Inherits System.Windows.Forms.Form

#Region "Private Subs"

	''' <summary>
	''' The caption of cmdNext picks the path: "&amp;Finish" saves and closes, and any other caption
	''' shows the frame for _currentStep. Window redraw is locked at the start and released on both
	''' paths, so each frame swap is drawn once.
	''' </summary>
	Private Sub NavigateWizard()

		Dim blnSaved As Boolean
		Dim objCurTree As TreeView
		Dim nIndex As Short

		If cmdNext.Text = "&Finish" Then
			Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		End If
		' _isDirty is cleared on every navigation and set again only when a schedule frame is
		' shown.
		_isDirty = False

		LockWindowUpdate(Me.Handle.ToInt32())

		UpdateActionLabel2()
		UpdateDescriptionLabel()
		' Every frame is hidden first, so only the frame chosen below is left visible.
		fraReportType.Visible = False
		fraReports.Visible = False
		fraDomainReport.Visible = False
		fraServerReport.Visible = False
		fraExportSettings.Visible = False
		fraCriteria.Visible = False
		fraScheduleSettings.Visible = False
		fraSummary.Visible = False

		''For adding new scheduling
		fraServerSelForUserList.Visible = False
		fraUserListSelection.Visible = False
		fraServerSelForShareList.Visible = False

		If cmdNext.Text = "&Finish" Then
			fraSummary.Visible = True

			gTaskSettings.IsDirty = True
			gTaskSettings.TaskName = Trim(TxtTaskName.Text)
			_scheduleSettings.m_strTaskName = Trim(TxtTaskName.Text)
			gTaskSettings.TaskType = CType(IIf(_isStandardReport = True, DomainTreeHelpers.TaskType2.TaskTypeStandard, DomainTreeHelpers.TaskType2.TaskTypeBuiltin), DomainTreeHelpers.TaskType2)
			_scheduleSettings.m_strTaskParameters = Trim(TxtTaskName.Text)
			My.Forms.MainForm.MessageLabel.Text = "Saving task details..."

			blnSaved = SaveTaskSchedule(gTaskSettings.Mode)
			gTaskSettings.TaskError = Not blnSaved

			If gTaskSettings.Mode = "Create" Then
				SaveTaskToDatabase(Trim(TxtTaskName.Text), _isStandardReport)
				' TaskError was seeded from the schedule save, and SaveTaskToDatabase can only set
				' it to True. So blnSaved stays True only if both the schedule save and the
				' Create-mode insert succeed.
				blnSaved = blnSaved And Not gTaskSettings.TaskError
			End If

			If gTaskSettings.Mode <> "Create" Then
				DeleteStaleScheduleRows(cboReports, _isStandardReport, Trim(TxtTaskName.Text), gTaskSettings.HasCustomData)
			Else
				DeleteStaleScheduleRows(cboReports, _isStandardReport, "", gTaskSettings.HasCustomData)
			End If

			' Only the trees whose category was found checked in step 2 are saved, using the flags
			' computed there.
			If _domainReportsSelected = True Then
				SaveTreeNodes(tvwDomainReports, _isStandardReport, False)
			End If

			If _includeServerReports = True Then
				SaveTreeNodes(tvwServerReports, _isStandardReport, False)
			End If

			Dim bIsStandardCEReport As Boolean = IIf(gTaskSettings.TaskType = DomainTreeHelpers.TaskType2.TaskTypeStandard, True, False)

			' Both selection flags are reset before gTaskSettings is handed to MoveDataForTaskEx.
			gTaskSettings.HasReportRequiringSharesListSelection = False
			gTaskSettings.HasReportRequiringUsersListSelection = False

			MoveDataForTaskEx("Source", gTaskSettings)

			''End Showing Message
			My.Forms.MainForm.MessageLabel.Text = ""

			''Now Process the task
			If blnSaved Then

				' sTaskMode stays empty for any other back end, and it is used only for the
				' Schedules.XML entry.
				Dim sTaskMode As String = String.Empty
				If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
					sTaskMode = "MDB"
				ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
					sTaskMode = "SQL"
				End If

				If gTaskSettings.Mode = "Create" Then
					MsgBox("Task created successfully.", MsgBoxStyle.Information, "NTFS Security Manager")
				Else
					MsgBox(Quotes(Trim(TxtTaskName.Text)) & " has been updated.", MsgBoxStyle.Information, "NTFS Security Manager")
				End If

				''Create Task Schedules File and make entries
				CheckandCreateTaskSettings(mGlob.CurrentPath("Schedules.XML", True), Trim(TxtTaskName.Text), sTaskMode)
			End If

			' The lock is released here because this path closes the form and never reaches the
			' release at the end of the method.
			LockWindowUpdate(0)
			_isNavigating = True
			Me.Close()
		Else
			''Branching
			Select Case _currentStep
				Case 1 ''ReportTypes
					' Step 1 builds its tree once. OnReportTypeChanged clears
					' _firstStepInitialized when the report type changes, which forces a rebuild
					' on the next visit.
					If _firstStepInitialized = False Then
						PopulateReportTree()
						LoadScheduledReportChecks("unchecked")
						UpdateNextButtonState()
						_firstStepInitialized = True
					End If

					cmdBack.Enabled = False
					fraReports.Visible = True
					fraReports.BringToFront()
				Case 2 ''Reports
					If _categoryChanged = True Then
						PopulateReportCombo()

						' The "Domains" and "Servers Reports" keys must match the roots added by
						' PopulateReportTree. A check counts if it is found within depth 3.
						_domainReportsSelected = HasCheckedWithinDepth(tvwReports.Nodes("Domains").FirstNode, 3)
						_includeServerReports = HasCheckedWithinDepth(tvwReports.Nodes("Servers Reports"), 3)

						''Set Step Max
						_highestStep = IIf(_domainReportsSelected = True And _includeServerReports = True, 6, 5)

						' With both categories checked, _highestStep is 6: reports, domain tree,
						' server tree, export, schedule, summary. With one category it is 5: the
						' single tree takes step 2, and export, schedule and summary move to steps
						' 3 to 5.
						lblInfo.Text = "Step " & CStr(_currentStep) & " of " & CStr(_highestStep)

						UpdateActionLabel2()
						UpdateDescriptionLabel()

						If _domainReportsSelected = True Then
							PopulateDomainReports(True)
						End If

						If _includeServerReports = True Then
							LoadServerReportTree(True)
						End If

					End If
					' When domain reports are checked, their tree takes this step and the server
					' tree waits for step 3; otherwise the server tree takes this step.
					If _domainReportsSelected = True Then
						fraDomainReport.Visible = True
						tvwDomainReports.Focus()
						objCurTree = tvwDomainReports
						nIndex = 0
					Else
						fraServerReport.Visible = True
						tvwServerReports.Focus()
						objCurTree = tvwServerReports
						nIndex = 1
					End If

					'' Load the default grid if nothing is selected
					If HasNodeWithReports(objCurTree, _isStandardReport) = False Then
						' If no node of the current tree has reports yet, the grid is filled with
						' rows for the selected node.
						If _domainReportsSelected = True Then
							LoadDomainScanRows(grdDomains, objCurTree.SelectedNode.Name, _isStandardReport)
						Else
							LoadServerRows(grdServers, objCurTree.SelectedNode.Name, _isStandardReport)
						End If
					End If

					' Clearing the flag keeps later visits to step 2 from repeating the rebuild.
					If _categoryChanged = True Then
						_categoryChanged = False
					End If

				Case 3

					If _domainReportsSelected = True And _includeServerReports = True Then
						fraServerReport.Visible = True
						tvwServerReports.Focus()
						objCurTree = tvwServerReports
						nIndex = 1
						' AddServerReportNodes sets _isExporting when it adds a checked report. It
						' is consumed once here, so the server grid loads only on the first visit
						' after a rebuild.
						If _isExporting = True Then

							'' Load the default grid if nothing is selected
							If HasNodeWithReports(objCurTree, _isStandardReport) = False Then
								LoadServerRows(grdServers, objCurTree.SelectedNode.Name, _isStandardReport)
							End If

							_isExporting = False
						End If
					Else

						' In the single-tree path, step 3 is the export settings.
						LoadExportSettings(_reportSettings)

						fraExportSettings.Visible = True

						ChkExport.Focus()
						_exportStepActive = True
					End If


				Case 4
					If _domainReportsSelected = True And _includeServerReports = True Then

						LoadExportSettings(_reportSettings)

						fraExportSettings.Visible = True

						ChkExport.Focus()
						_exportStepActive = True
					Else
						' A fresh TaskSchedule is built only when no schedule is picked. Create
						' mode fills it through LoadSchedule, and edit mode loads the stored
						' settings of the task named in TxtTaskName.
						If cboScheduleTask.SelectedIndex = -1 Then
							_scheduleSettings = New TaskSchedule

							If gTaskSettings.Mode = "Create" Then
								LoadSchedule(_scheduleSettings)
							Else
								LoadTaskSettings(Trim(TxtTaskName.Text), _scheduleSettings)
							End If
							UpdateScheduleText()
						End If

						fraScheduleSettings.Visible = True

						TxtTaskName.Focus()

						_isDirty = True
					End If
				Case 5
					If _domainReportsSelected = True And _includeServerReports = True Then
						' As in the single-tree path in step 4, the settings object is replaced
						' only when no schedule is picked in cboScheduleTask.
						If cboScheduleTask.SelectedIndex = -1 Then
							_scheduleSettings = New TaskSchedule
							If gTaskSettings.Mode = "Create" Then
								LoadSchedule(_scheduleSettings)
							Else
								LoadTaskSettings(Trim(TxtTaskName.Text), _scheduleSettings)
							End If
							UpdateScheduleText()
						End If

						fraScheduleSettings.Visible = True

						TxtTaskName.Focus()

						_isDirty = True

					Else
						RefreshSummary()
						fraSummary.Visible = True

						txtSchedule.Focus()
					End If
				Case 6
					' This is the summary step of the two-tree path.
					RefreshSummary()
					fraSummary.Visible = True

					txtSchedule.Focus()
			End Select

			' Reaching the last step turns Next into Finish, so the following call takes the
			' save-and-close branch.
			If _currentStep = _highestStep Then
				cmdNext.Text = "&Finish"
				_isNavigating = False
			End If
			Cursor.Current = System.Windows.Forms.Cursors.Default

			LockWindowUpdate(0)
		End If
	End Sub

	''' <summary>
	''' Inserts one row of task name and task type into tblScheduleMain. Failure is reported only
	''' through gTaskSettings.TaskError, which NavigateWizard reads right after this call.
	''' </summary>
	Private Sub SaveTaskToDatabase(ByRef sTaskName As String, ByRef blnProgType As Boolean)

		On Error GoTo Herr
		Dim cnSchedule As Object = Nothing
		Dim sSQL As String
		Dim bflg As Boolean = False
		Dim sTablePrefix As String = String.Empty

		If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
			cnSchedule = CreateObject("ADODB.Connection")
			bflg = OpenConnection(cnSchedule, GObj_DataHandler.DbName("Schedule"))
		ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
			bflg = OpenDBConnectionEx(cnSchedule, GObj_DataHandler.SingleSQLDbName("Schedule"))
			' Only SQL Server uses a table-name prefix; for MDB sTablePrefix stays empty.
			sTablePrefix = GObj_DataHandler.GetTableResName("Schedule")
		End If

		Dim strTaskType As String
		strTaskType = IIf(blnProgType, "Standard", "Built-in")

		If bflg Then
			' Values are bound as ADO parameters: 202 is adVarWChar, 1 is adParamInput and command
			' type 1 is adCmdText. The size is at least 1, so "Daily" gets 5 and an empty name
			' still gets 1.
			sSQL = "Insert Into [" & sTablePrefix & "tblScheduleMain] Values (?, ?)"
			Dim cmd As Object = CreateObject("ADODB.Command")
			cmd.ActiveConnection = cnSchedule
			cmd.CommandText = sSQL
			cmd.CommandType = 1
			cmd.Parameters.Append(cmd.CreateParameter("TaskName", 202, 1, Math.Max(Len(sTaskName), 1), sTaskName))
			cmd.Parameters.Append(cmd.CreateParameter("TaskType", 202, 1, Math.Max(Len(strTaskType), 1), strTaskType))
			Call cmd.Execute(, , mGlob.adExecuteNoRecords)

			If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
				CloseConnection(cnSchedule)
			Else
				CloseDBConnectionEx(cnSchedule)
			End If
		Else
			' A connection that fails to open marks the task as failed without raising an error.
			gTaskSettings.TaskError = True
		End If
' Both the normal path and Resume Hex from the handler arrive here, so the close also runs after
' an error.
Hex:
		If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
			CloseConnection(cnSchedule)
		Else
			CloseDBConnectionEx(cnSchedule)
		End If


		Exit Sub
' Any error sets TaskError and is logged, then execution resumes at Hex so the connection gets
' closed.
Herr:
		gTaskSettings.TaskError = True
		WriteToLog(Err.Number, Err.Description, "frmPowerExport", "SaveTaskInDB")
		Resume Hex
	End Sub

	''' <summary>
	''' Rebuilds the given tree with a "Domains" root and a "Servers Reports" root. Each root holds
	''' copies of the top-level nodes of tvwDomainReports or tvwServerReports and is added only if
	''' its category flag is set.
	''' </summary>
	Private Sub PopulateReportTree(ByRef tvwReports As Object)
		''Remove extra sections
		tvwReports.Nodes.Clear()

		Dim i As Short
		Dim nParentNode As TreeNode

		If _domainReportsSelected = True Then
			nParentNode = tvwReports.Nodes.Add("Domains", "Domain Reports", "computers", "computers")
			For i = 0 To tvwDomainReports.Nodes.Count - 1
				nParentNode.Nodes.Add(tvwDomainReports.Nodes(i).Name, tvwDomainReports.Nodes(i).Text, "report", "report")
			Next
			nParentNode.Expand()
		End If

		If _includeServerReports = True Then
			nParentNode = tvwReports.Nodes.Add("Servers Reports", "Server Reports", "computer", "computer")
			For i = 0 To tvwServerReports.Nodes.Count - 1
				nParentNode.Nodes.Add(tvwServerReports.Nodes(i).Name, tvwServerReports.Nodes(i).Text, "report", "report")
			Next
			nParentNode.Expand()
		End If

		EnableTreeviewTooltips(tvwReports)

		' When the first root has children, its first child is selected. SelectCriteriaNode then
		' gets a synthetic click event built from the selected node of tvwCriteriaSettings.
		If tvwReports.Nodes.Count > 0 Then
			If tvwReports.Nodes(0).Nodes.Count > 0 Then
				tvwReports.SelectedNode = tvwReports.Nodes(0).FirstNode
				Call SelectCriteriaNode(tvwCriteriaSettings, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwCriteriaSettings.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
			End If
		End If
	End Sub

	''' <summary>
	''' Gives every grid column the same width, since division binds before subtraction. With Width
	''' 3000 and Cols 4: 3000 / 4 - 1 = 749, less 15 * 4 - 1 = 59, gives 690.
	''' </summary>
	Private Sub ResizeGridColumns(ByRef objTree As Object)

		Dim i As Short

		For i = 0 To objTree.Cols - 1
			objTree.set_ColWidth(i, (objTree.Width / objTree.Cols - 1) - ((15 * objTree.Cols) - 1))
		Next

	End Sub


	''' <summary>
	''' Walks nSelectedNode and its following siblings, adding each checked node with its Name as
	''' key and a display name mapped by GetDisplayTabNameFromInternalTabName. Custom trees take the
	''' source text from Name, others from Text. Because nSelectedNode is ByRef, a variable passed
	''' in ends as Nothing.
	''' </summary>
	Private Sub AddCheckedReportNodes(ByRef objTargetTree As Object, ByRef nSelectedNode As System.Windows.Forms.TreeNode, ByRef blnIsCustom As Boolean)
		Dim strDispExpName As String
		Dim strNeutralExpName As String
		Dim SubNode As TreeNode
		While Not nSelectedNode Is Nothing

			If blnIsCustom Then
				strDispExpName = nSelectedNode.Name
				strNeutralExpName = nSelectedNode.Name
			Else
				strDispExpName = nSelectedNode.Text
				strNeutralExpName = nSelectedNode.Name
			End If

			If nSelectedNode.Checked = True Then
				SubNode = Nothing
				strDispExpName = GetDisplayTabNameFromInternalTabName(strDispExpName)
				SubNode = objTargetTree.Nodes.add(strNeutralExpName, strDispExpName, "report", "report")
			End If
			nSelectedNode = nSelectedNode.NextNode
		End While

	End Sub

	''' <summary>
	''' Takes the number after "Report" in the selected key, which must convert to Short.
	''' "Report230" is above 220 and sets _includeUserGroupColumn. "Report215" falls in 201 to 219
	''' and sets _folderSelectionMade. 220, or 200 and below, sets neither.
	''' </summary>
	Private Sub UpdatePermissionsTitles()

		txtPermissionsReportTitle0.Text = ""
		txtPermissionsReportTitle1.Text = ""
		txtPermissionsReportTitle2.Text = ""

		Dim intReportIndex As Short
		Dim strReportTitle As String
		Dim strSelectedReportIndex As String
		Dim nSelectedNode As TreeNode


		' Reset here so both flags stay False when no report node is selected.
		_includeUserGroupColumn = False
		_folderSelectionMade = False

		nSelectedNode = tvwReports.SelectedNode
		If Not nSelectedNode Is Nothing Then

			strReportTitle = nSelectedNode.Text
			strSelectedReportIndex = nSelectedNode.Name

			intReportIndex = Replace(strSelectedReportIndex, "Report", "")

			_includeUserGroupColumn = False
			_folderSelectionMade = False

			If intReportIndex > 220 And intReportIndex Then
				_includeUserGroupColumn = True
			ElseIf intReportIndex > 200 And intReportIndex < 220 Then
				_folderSelectionMade = True
			End If

			txtPermissionsReportTitle0.Text = nSelectedNode.Text
			txtPermissionsReportTitle1.Text = nSelectedNode.Text
			txtPermissionsReportTitle2.Text = nSelectedNode.Text
		End If

	End Sub


	''' <summary>
	''' Refills tvwServerReports from checked nodes of tvwReports. For custom trees it walks the
	''' children of the "Servers Reports" root and adds their checked children. Otherwise it walks
	''' the roots from the first one, unless _lastSelectedReport is "Domains", in which case the
	''' tree is left empty.
	''' </summary>
	Private Sub LoadServerReportTree(ByRef blnIsCustom As Boolean)

		Dim nParentNode As System.Windows.Forms.TreeNode = Nothing

		tvwServerReports.Nodes.Clear()

		If blnIsCustom Then
			nParentNode = tvwReports.Nodes("Servers Reports").FirstNode
		Else
			If _lastSelectedReport <> "Domains" Then
				nParentNode = tvwReports.Nodes.Item(0)
			End If
		End If


		Do Until nParentNode Is Nothing
			AddServerReportNodes(tvwServerReports, nParentNode.FirstNode, blnIsCustom)
			nParentNode = nParentNode.NextNode
		Loop


	End Sub

	''' <summary>
	''' Copies checked siblings the same way as AddCheckedReportNodes, but also sets _isExporting
	''' when a node is added, for step 3 of NavigateWizard.
	''' </summary>
	Private Sub AddServerReportNodes(ByRef objTargetTree As Object, ByRef nSelectedNode As System.Windows.Forms.TreeNode, ByRef blnIsCustom As Boolean)
		Dim strDispExpName As String
		Dim strNeutralExpName As String
		Dim SubNode As TreeNode
		While Not nSelectedNode Is Nothing

			If blnIsCustom Then
				strDispExpName = nSelectedNode.Name
				strNeutralExpName = nSelectedNode.Name
			Else
				strDispExpName = nSelectedNode.Text
				strNeutralExpName = nSelectedNode.Name
			End If

			If nSelectedNode.Checked = True Then
				strDispExpName = GetDisplayTabNameFromInternalTabName(strDispExpName)
				SubNode = objTargetTree.Nodes.Add(strNeutralExpName, strDispExpName, "report", "report")
				_isExporting = True
			End If
			nSelectedNode = nSelectedNode.NextNode
		End While

		' This runs on every call. Once the tree has any node, each later call from
		' LoadServerReportTree reselects the first node and reruns ServerGridNodeClick, which is
		' always given tvwServerReports.
		EnableTreeviewTooltips(objTargetTree)

		If objTargetTree.Nodes.Count > 0 Then
			objTargetTree.SelectedNode = objTargetTree.Nodes(0)
			Call ServerGridNodeClick(tvwServerReports, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwServerReports.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
		End If

	End Sub

#End Region

#Region "Private Events"

	''' <summary>
	''' Both report-type options share this handler. CheckedChanged also fires for the option being
	''' cleared, so only the newly checked one is acted on. The sender is told apart by TabIndex,
	''' and 82 makes _isStandardReport True.
	''' </summary>
	Private Sub OnReportTypeChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optReportType1.CheckedChanged, optReportType0.CheckedChanged
		Dim sType As Short

		If eventSender.Checked Then

			sType = eventSender.TabIndex
			If sType = 82 Then
				' optReportType0.Tag holds the caption of the last chosen type for both options.
				' Only a real change clears both report trees and _firstStepInitialized, so step 1
				' rebuilds.
				If optReportType0.Tag <> optReportType0.Text Then
					optReportType0.Tag = optReportType0.Text
					_isStandardReport = sType = 82
					tvwDomainReports.Nodes.Clear()
					tvwServerReports.Nodes.Clear()
					_firstStepInitialized = False
				End If
			ElseIf sType = 84 Then
				If optReportType0.Tag <> optReportType1.Text Then
					optReportType0.Tag = optReportType1.Text
					_isStandardReport = sType = 82
					tvwDomainReports.Nodes.Clear()
					tvwServerReports.Nodes.Clear()
					_firstStepInitialized = False
				End If
			End If

			cmdNext.Enabled = True
			' This step count is provisional: step 2 recomputes _highestStep as 5 or 6 whenever
			' the category changes.
			_highestStep = IIf(sType = 82, 6, 7)
		End If
	End Sub

	Private Sub ResetStateOnClose(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		' On Error Resume Next lets every later reset run even if one of them fails.
		On Error Resume Next
		_scheduleSettings = Nothing
		_currentNode = Nothing
		_reportSettings = Nothing
		_additionalMailSettings = Nothing
		strfromaddress = String.Empty
		strmailbody = String.Empty
		strmailserver = String.Empty
		strmailsubject = String.Empty

		' ClearCollection takes these fields ByRef, so both end as Nothing.
		ClearCollection(_addedShares)
		ClearCollection(_pendingFolders)
	End Sub

	''' <summary>
	''' Empties a 1-based VB Collection by removing item 1 until Count is 0, then drops the caller's
	''' reference through ByRef. Nothing returns at once.
	''' </summary>
	Private Sub ClearCollection(ByRef dictCol As Collection)
		If dictCol Is Nothing Then Exit Sub
		Do While dictCol.Count > 0
			dictCol.Remove(1)
		Loop
		dictCol = Nothing
		Exit Sub

	End Sub

	''' <summary>
	''' Acts only while _isFolderSelected is True and only when OptDay becomes checked, not
	''' unchecked. The day and week combos are then disabled and grayed, and UDMonthDay is enabled.
	''' </summary>
	Private Sub OnMonthlyOptionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptDay.CheckedChanged
		If _isFolderSelected = True Then
			If eventSender.Checked Then

				Call UpdateScheduleText()

				cboday.Enabled = False
				cboday.BackColor = System.Drawing.SystemColors.Control

				WeekComboBox.Enabled = False
				WeekComboBox.BackColor = System.Drawing.SystemColors.Control
				UDMonthDay.Enabled = True

			End If
		End If
	End Sub


#End Region

End Class
End Namespace
