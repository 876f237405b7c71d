' Handles report-target selection, the month and password dialogs, the printer list and the
' wizard's start-up for the Power Export form. A click on one of the domain-list buttons builds an
' NTFSMANAGER.SearchInfo from the selected report node. It hands that object to ShareSelectionForm
' or EnterpriseForm as a modal dialog, then reloads the grid or share list for the node.
' InitializeWizard runs on Load: it checks the backend tables, hides every step frame but the
' report one and resets flags such as _currentStep. It then sets up controls by task mode and
' type, loads saved task settings and finally calls OnNextButtonClick. The underscore fields and
' mstrLastPrinter are state shared with the form's other partial code.
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic.Compatibility

Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

	''' <summary>
	''' Holds the name of the first installed printer once LoadPrinters has run; InitializeWizard
	''' clears it to an empty string before filling the list.
	''' </summary>
	Dim mstrLastPrinter As String
	''' <summary>
	''' Read only for a non-standard domain report at step 2, where True makes the search load
	''' domains only.
	''' </summary>
	Dim mbPowerArchiveFiles As Boolean


	''' <summary>
	''' The sender's TabIndex picks the mode: 7 is a domain report, 53 a server report, 65 a
	''' built-in report, and any other value uses tvwServerReports. For example, a button with
	''' TabIndex 65 sets mbBuiltinReports, uses tvwReports and asks for share enumeration.
	''' </summary>
	Private Sub HandleReportSelection(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDomainList3.Click, cmdDomainList0.Click, cmdDomainList1.Click
        ' eventSender is typed Object, so TabIndex is resolved late-bound and the sender must be a
        ' control exposing it.
        Dim iIndex As Short = eventSender.TabIndex
        Dim objSearchInfo As NTFSMANAGER.SearchInfo
		Dim selReports As Object
        Dim strSelReportName As String = ""
        Dim strSelReportID As String = ""

        objSearchInfo = New NTFSMANAGER.SearchInfo
        ' _isDomainReport is form-level, so it keeps the mode of the last clicked button after
        ' this handler returns.
        _isDomainReport = (iIndex = 7) 'True if Domain based reports

        Dim mbServerReports As Boolean = (iIndex = 53)
        Dim mbBuiltinReports As Boolean = (iIndex = 65)

		If _isDomainReport Then
			selReports = tvwDomainReports
		ElseIf mbServerReports Then
			selReports = tvwReports
		ElseIf mbBuiltinReports Then
			selReports = tvwReports
		Else
			selReports = tvwServerReports
		End If

		' With no selected node, the report name and ID stay empty strings and are still passed on
		' to the dialog.
		If Not selReports.SelectedNode Is Nothing Then
			' Packs node text and key with a "|" separator, so text "Shares" with key "12" gives
			' "Shares|12"; ReportID carries the key alone.
			strSelReportName = selReports.SelectedNode.Text & "|" & selReports.SelectedNode.Name
            strSelReportID = selReports.SelectedNode.Name
		End If

		'This form works in different ways based
		'on the selection of reports
		objSearchInfo.IsStandardReport = _isStandardReport

		'If domain based report is selected then disable
		'redundant options.
		If _isDomainReport Then
			objSearchInfo.ReportsTreeview = tvwDomainReports
			objSearchInfo.IsDomainReport = _isDomainReport
			objSearchInfo.ReportName = strSelReportName
			objSearchInfo.ReportID = strSelReportID
			' A non-standard domain report outside step 2, or with mbPowerArchiveFiles False,
			' leaves LoadOnlyDomain at the SearchInfo default.
			If _isStandardReport Then
				objSearchInfo.LoadOnlyDomain = False
			ElseIf _currentStep = 2 And mbPowerArchiveFiles Then
				objSearchInfo.LoadOnlyDomain = True
			End If
		Else
			objSearchInfo.IsDomainReport = _isDomainReport
			objSearchInfo.ReportName = strSelReportName
			objSearchInfo.ReportID = strSelReportID
			objSearchInfo.LoadOnlyDomain = False
			' Server reports allow one server, no domain choice and no apply-to option, and
			' enumerate users and groups for the current step.
			If mbServerReports Then
				objSearchInfo.AllowDomainSelection = False
				objSearchInfo.MaximumServerSelection = 1
				objSearchInfo.EnableApplyToOption = False
				objSearchInfo.EnumObjectType = "Reports-Enumeration-UserGroups"
				objSearchInfo.IsPermissionsReport = True
				objSearchInfo.Currentstep = _currentStep
				objSearchInfo.HostSelectionDescriptionType = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExportActionUserAndGroupSelection
				objSearchInfo.ReportsTreeview = selReports
			ElseIf mbBuiltinReports Then
				objSearchInfo.EnumObjectType = "Reports-Enumeration-Shares"
				objSearchInfo.EnableApplyToOption = False
				objSearchInfo.IsPermissionsReport = True
				objSearchInfo.HostSelectionDescriptionType = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
				objSearchInfo.ReportsTreeview = selReports
			Else
				' General server reports allow domain selection and pass -1 as the server limit,
				' unlike the limit of 1 used for server reports.
				objSearchInfo.ReportsTreeview = tvwServerReports
				objSearchInfo.AllowDomainSelection = True
				objSearchInfo.MaximumServerSelection = -1
			End If
		End If
        ' Built-in permission tasks use the share dialog and collect its checked shares only when
        ' it returns OK; every other task uses EnterpriseForm, whose result is not checked.
        If gTaskSettings.TaskType = DomainTreeHelpers.TaskType2.TaskTypeBuiltin And gTaskSettings.ScheduledReportCategory = ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
            My.Forms.ShareSelectionForm.gobjReportInfo = objSearchInfo
            Dim drs As System.Windows.Forms.DialogResult = Nothing
            drs = My.Forms.ShareSelectionForm.ShowDialog
            If drs = Windows.Forms.DialogResult.OK Then
                CollectSelectedShares(My.Forms.ShareSelectionForm.tvwEnterprise, False, True)
            End If
            ' Assigning Nothing to a My.Forms default instance disposes it, so the next access
            ' builds a fresh form without the previous selection state.
            My.Forms.ShareSelectionForm = Nothing
        Else
            My.Forms.EnterpriseForm.gobjReportInfo = objSearchInfo
            My.Forms.EnterpriseForm.ShowDialog()
            My.Forms.EnterpriseForm = Nothing
        End If

        objSearchInfo = Nothing

		If _isDomainReport Then
			If Not tvwDomainReports.SelectedNode Is Nothing Then
				' Feeds the selected node to the node-click handler through a synthetic event with
				' no mouse button, reusing its code to reload the domain grid after the dialog.
				DomainGridNodeClick(tvwDomainReports, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwDomainReports.SelectedNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
			End If
		Else
			If mbServerReports Then
				If Not OptFilterActive.Checked Then

				End If
			ElseIf mbBuiltinReports Then
				' Repaints before the share work that may take a while, then shows the wait cursor
				' until the list is loaded.
				Me.Refresh()
				System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                If Not tvwReports.SelectedNode Is Nothing Then
                ' The database name depends on the backend: MDB uses DbName and anything else
                ' SingleSQLDbName. Shares are enumerated for the host only when its status is
                ' missing, and the list is then read from stored data.
                If HasMissingHostStatus(tvwReports.SelectedNode.Name, "Reports-Enumeration-Shares", IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), GObj_DataHandler.GetTableResName("Enumerator")) Then
					CollectHostShares(tvwReports.SelectedNode.Name)
				End If
                LoadServerShares(lvwFolders, tvwReports.SelectedNode.Name, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), _addedShares, GObj_DataHandler.GetTableResName("Enumerator"))
                End If
                UpdateControlStates()
                ' Reset and Next are enabled only when the share list has at least one item.
                ResetButton.Enabled = lvwFolders.Items.Count > 0
                System.Windows.Forms.Cursor.Current = Cursors.Default
				cmdNext.Enabled = lvwFolders.Items.Count > 0
			Else
				If Not tvwServerReports.SelectedNode Is Nothing Then
					ServerGridNodeClick(tvwServerReports, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwServerReports.SelectedNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
				End If
			End If
		End If


	End Sub

	Private Sub OpenMonthsDialog(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMonths.Click
		' Hands _scheduleSettings to the month dialog; after it closes, the schedule text is
		' rebuilt from those settings.
		My.Forms.MonthSelectionForm.m_TaskMonthsSel = _scheduleSettings
		My.Forms.MonthSelectionForm.ShowDialog()
        UpdateScheduleText()
	End Sub

	Private Sub OpenPasswordDialog(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSetpassword.Click
		My.Forms.frmPassword.m_TaskPWD = _scheduleSettings
        With My.Forms.frmPassword
            ' Converts pixel positions to twips, sums them and converts back, placing the dialog
            ' near lblScheduledTask within the schedule frame; the 15 and 30 are twip offsets.
            .Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.Top) + (VB6.PixelsToTwipsY(Me.ClientRectangle.Height) - VB6.PixelsToTwipsY(fraScheduleSettings.Height)) + (VB6.PixelsToTwipsY(lblScheduledTask.Top) - VB6.PixelsToTwipsY(lblScheduledTask.Height)) + 15)
            .Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Left) + VB6.PixelsToTwipsX(fraScheduleSettings.Left) + VB6.PixelsToTwipsX(lblScheduledTask.Left) + 30)
            .ShowDialog()
        End With
        ' Disposes the default instance so the next password dialog starts fresh.
        My.Forms.frmPassword = Nothing
		Me.Refresh()
	End Sub


	Private Sub OnScheduleFieldChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DtpOnce.ValueChanged
		UpdateScheduleText()
    End Sub
    ''' <summary>
    ''' Has no Handles clause, so it runs only for controls attached to it with AddHandler.
    ''' </summary>
    Private Sub OnScheduleFieldEdited(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        UpdateScheduleText()
    End Sub
    Private Sub LoadPrinters()
        ' Any error skips to the next statement, so a failing printer enumeration can leave the
        ' list partly filled or empty without raising.
        On Error Resume Next
        Dim strPrinter As Object
        cboPrinters.Items.Clear()

        For Each strPrinter In PrinterSettings.InstalledPrinters
            cboPrinters.Items.Add(strPrinter)
        Next strPrinter

        'to check whether any printers exist or not
        If cboPrinters.Items.Count Then
            ' Count is used as a Boolean: any nonzero count selects the first printer.
            cboPrinters.SelectedIndex = 0
        Else
            ' With no printers, the print checkbox, printer combo and label are disabled and
            ' greyed.
            ChkPrint.Enabled = False
            ChkPrint.BackColor = System.Drawing.SystemColors.Control
            cboPrinters.Enabled = False
            cboPrinters.BackColor = System.Drawing.SystemColors.Control
            lblPrinter.Enabled = False
        End If

        ' mstrLastPrinter is taken from the installed printer list directly, not from the combo's
        ' selection.
        If PrinterSettings.InstalledPrinters.Count >= 1 Then
            mstrLastPrinter = PrinterSettings.InstalledPrinters.Item(0)
        End If
    End Sub


	''' <summary>
	''' Activated fires on every activation; the flag, reset in InitializeWizard, limits the repaint
	''' to the first one after load.
	''' </summary>
	Private Sub RefreshOnceIfNeeded(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
		If _hasRefreshed Then
			Exit Sub
		End If
		_hasRefreshed = True
		Me.Refresh()
    End Sub
    Private Sub InitializeWizard(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim strNote As String = String.Empty
        Dim blnHideIdentical As Boolean
        Dim blnIncludeMembership As Boolean
        Dim blnIncludeSid As Boolean

        blnIncludeMembership = False
        blnIncludeSid = False
        _isFolderSelected = True
        ' Each load starts with empty collections; _addedShares is later passed to
        ' LoadServerShares.
        _pendingFolders = New Microsoft.VisualBasic.Collection
        _addedShares = New Microsoft.VisualBasic.Collection
        cmdAddFolder.Enabled = False

        ' Both tables read later (TempScheduleInfo and Enumerator) are checked for the active
        ' backend; other backend values check nothing.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            GObj_DataHandler.CheckDb("TempScheduleInfo")
            GObj_DataHandler.CheckDb("Enumerator")
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            GObj_DataHandler.CheckSQLDBTables("TempScheduleInfo")
            GObj_DataHandler.CheckSQLDBTables("Enumerator")
        End If

        ' Only the report-selection frame starts visible.
        fraReports.Visible = True
        fraDomainReport.Visible = False
        fraServerReport.Visible = False
        fraCriteria.Visible = False
        fraExportSettings.Visible = False
        fraScheduleSettings.Visible = False
        fraSummary.Visible = False
        fraServerSelForUserList.Visible = False
        fraUserListSelection.Visible = False
        fraServerSelForShareList.Visible = False

        _isSaving = False
        _hasUnsavedChanges = False
        _isLoaded = False

        mstrLastPrinter = ""
        LoadPrinters()
        ' The printer label and combo follow ChkPrint's state, and the combo's back color is
        ' Window when enabled and Control otherwise, passed through OLE color conversion.
        lblPrinter.Enabled = ChkPrint.CheckState = System.Windows.Forms.CheckState.Checked
        cboPrinters.Enabled = ChkPrint.CheckState = System.Windows.Forms.CheckState.Checked
        cboPrinters.BackColor = System.Drawing.ColorTranslator.FromOle(VB.IIf(cboPrinters.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))

        EmailControls(SelectAllCheckBox.CheckState = System.Windows.Forms.CheckState.Checked)
        SetInitialEmailSettings()

        LoadSavedProfiles(SortOrderComboBox)
        LoadSavedAccountProfiles(ExportFormatComboBox)
        LoadSavedAccountProfiles(DomainComboBox)
        _customDataIndex = -1

        Text = "Power Export"
        ' Evaluation builds show a footer note about the record limit.
        If Not NTFSManagerCommon.mGlob.GB_FullVersion Then
            strNote = NTFSManagerCommon.mGlob.GStr_EvalExpMesg & "This evaluation version export / previews / email only the first 10 records."
            FooterLabel.Visible = True
            FooterLabel.Text = "Note: " & strNote
        Else
            FooterLabel.Visible = False
        End If

        Call SetupGridColumns(grdDomains, True, "")
        Call SetupGridColumns(grdServers, False, "")

        tvwDomainReports.ImageList = My.Forms.MainForm.img16by16
        tvwServerReports.ImageList = My.Forms.MainForm.img16by16

        tvwCriteriaSettings.ImageList = My.Forms.MainForm.img16by16

		_hasRefreshed = False
		_isDirty = False
		_exportStepActive = False
		_isExporting = False
		' Step counters reset here, so the label below reads "Step 0 of" the highest step.
		_currentStep = 0

        lblInfo.Text = "Step " & CStr(_currentStep) & " of " & CStr(_highestStep)
        ' Places lblAction 10 twips to the right of lblInfo.
        lblAction.Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lblInfo.Left) + VB6.PixelsToTwipsX(lblInfo.Width) + 10)

        UpdateActionLabel2()
        UpdateDescriptionLabel()

        cmdBack.Text = "<&Back"
        cmdClose.Text = "Cancel"
        cmdNext.Text = "OK"

        cmdNext.Enabled = False
        cmdBack.Visible = False
        cmdBack.Enabled = False

        ' Any mode other than "Create" locks the task name and report category.
        If Not gTaskSettings.Mode = "Create" Then
            TxtTaskName.ReadOnly = True
            TxtTaskName.Text = gTaskSettings.TaskName
            cboReportCategory.Enabled = False
            cboReportCategory.BackColor = SystemColors.Control
        End If

        If gTaskSettings.TaskType = TaskType2.TaskTypeStandard Then
            optReportType0.Checked = True
        Else
            optReportType1.Checked = True
        End If

		_folderStepActive = False
		' Both branches hide the category combo and stretch tvwReports down to 1350 twips above
		' FraBottomsep; only built-in tasks load categories and account views.
		If gTaskSettings.TaskType = TaskType2.TaskTypeBuiltin Then
			tvwReports.HideSelection = True
			cboReportCategory.Visible = False
			tvwReports.Top = cboReportCategory.Top
			tvwReports.Height = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(FraBottomsep.Top) - VB6.PixelsToTwipsY(tvwReports.Top) - 1350)
            LoadReportCategories(gTaskSettings.ScheduledReportCategory)

            chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked
            If Not gTaskSettings.Mode = "Create" Then
                If gTaskSettings.ScheduledReportCategory = ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
                    cboReportCategory.Enabled = False
                    cboReportCategory.BackColor = SystemColors.Control
                    tvwReports.Enabled = False
                    ' In edit mode, saved options are read from TempScheduleInfo into the three
                    ' Booleans, which start False, and then copied into the checkboxes.
                    GetFolderPermBuiltinReportLevelOptions(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("TempScheduleInfo"), GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")), Nothing, blnHideIdentical, GObj_DataHandler.GetTableResName("TempScheduleInfo"), blnIncludeMembership, blnIncludeSid, gTaskSettings.TaskName)
                    chkHideIdenticalPermissions.CheckState = IIf(blnHideIdentical, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                    chkIncludeMembership.CheckState = IIf(blnIncludeMembership, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                    chkIncludeSid.CheckState = IIf(blnIncludeSid, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                End If
            End If

            _includeUserGroupColumn = False
            _folderSelectionMade = False

            _includeSelectedReport = False

            chkGlobalGroup.CheckState = System.Windows.Forms.CheckState.Checked
            chkLocalGroup.CheckState = System.Windows.Forms.CheckState.Checked
            chkUser.CheckState = System.Windows.Forms.CheckState.Checked

            ' The include-disabled checkbox takes its initial state from the ReuseEnumeration
            ' setting.
            IncludeDisabledCheckBox.Checked = My.Settings.ReuseEnumeration
            InitializeAccountListViews()
            ConfigureFolderListView(lvwFolders)
            FillTreeWithDomainsEX(DetailTreeView, False, False, "computers", False)
        Else
            tvwReports.HideSelection = True
            cboReportCategory.Visible = False
            tvwReports.Top = cboReportCategory.Top
            tvwReports.Height = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(FraBottomsep.Top) - VB6.PixelsToTwipsY(tvwReports.Top) - 1350)
        End If


        ' Builds the title from type and mode, e.g. "Power Export - Built-in Reports (Nightly)"
        ' when editing a task named Nightly.
        Text = "Power Export - " & IIf(gTaskSettings.TaskType = TaskType2.TaskTypeStandard, "Standard Reports", "Built-in Reports")
        If Not gTaskSettings.Mode = "Create" Then
            Text = Text & " (" & gTaskSettings.TaskName & ")"
        End If

        ' Loads saved settings by the trimmed task name; in edit mode that is the name copied from
        ' gTaskSettings above.
        Call LoadTaskSettings(Trim(TxtTaskName.Text))
		_isNavigating = False

        ReportTypeComboBox.SelectedIndex = 0
        ' Runs the Next handler directly, with cmdNext as sender, once settings are loaded and
        ' _isNavigating is cleared.
        OnNextButtonClick(cmdNext, New System.EventArgs())
		' Clears any message left on the main form's status label.
		My.Forms.MainForm.MessageLabel.Text = ""

	End Sub

End Class
End Namespace
