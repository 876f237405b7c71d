' Event handlers and helpers for a report export wizard form. A category choice reloads the report
' tree and the step labels. Checkboxes enable or disable the export, print and folder controls.
' The format radio buttons set _selectedScanType, which SaveExportSettings copies into an
' ExportSettings2 object and LoadExportSettings restores by checking the matching radio button.
' Schedule controls recompute the schedule text, and the criteria dialog's edits to _currentNode
' are written as records to a temporary schedule database. Shared fields such as _currentStep,
' _highestStep, _isSaving, _isNavigating and _customDataIndex link these handlers to the rest of
' the partial class.
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSManagerCommon
Imports NTFSManagerAnalyser
Imports NTFSMANAGER
Imports ReportScheduling.StartupHelpers
Imports ReportScheduling.DomainTreeHelpers

Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents so that Handles clauses in this partial class can bind to the dialog
    ''' controller's events.
    ''' </summary>
    Private WithEvents mobjProcessingDialog As ProgressDialogController

    ''' <summary>
    ''' Holds the name of the last built-in report the user chose; the domain-user category branch
    ''' uses it to reselect that node by name after the tree is rebuilt.
    ''' </summary>
    Public Property SelectedBuiltinReportName() As String
        Get
            Return _lastSelectedReport
        End Get
        Set(ByVal Value As String)
            _lastSelectedReport = Value
        End Set
    End Property

    ''' <summary>
    ''' Resetting ColumnCount to 0 first removes any existing columns, so each call builds exactly
    ''' six fresh columns, whatever the grid held before.
    ''' </summary>
    Private Sub ConfigureSummaryColumns()

        With grdSummary
            .ColumnCount = 0
            ' Lets cell text wrap onto several lines instead of being cut off at the column width.
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            .ColumnCount = 6
            .Columns(0).HeaderText = "Report Name"
            .Columns(1).HeaderText = "Servers/Domains"
            .Columns(2).HeaderText = "Export As"
            .Columns(3).HeaderText = "Export Folder" & vbCrLf & "(Export Path\Task Name)"
            .Columns(4).HeaderText = "Printer"
            .Columns(5).HeaderText = "E-mail"
        End With
    End Sub

    ''' <summary>
    ''' Changing the day selection only recomputes the schedule description.
    ''' </summary>
    Private Sub OnSummaryRefreshRequested(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboday.SelectedIndexChanged
        UpdateScheduleText()
    End Sub

    ''' <summary>
    ''' Changing the week selection only recomputes the schedule description.
    ''' </summary>
    Private Sub OnWizardRefreshRequested(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboWeek.SelectedIndexChanged
        UpdateScheduleText()
    End Sub

    Private Sub OnReportCategoryChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboReportCategory.SelectedIndexChanged
        Dim shtCategory As Short
        lblAction.Text = ""
        lblDescription.Text = ""
        lblInfo.Text = ""
        ' The category is the item data stored with the selected combo entry, not its position, so
        ' reordering the combo items does not change which branch runs.
        shtCategory = VB6.GetItemData(cboReportCategory, cboReportCategory.SelectedIndex)
        ' The domain-user branch uses the second action-label helper, while the permissions branch
        ' uses the second description helper; the two branches pair the helpers the other way
        ' round.
        If shtCategory = ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then
            lblInfo.Text = "Step " & CStr(_currentStep) & " of " & CStr(_highestStep)
            UpdateActionLabel2()
            UpdateDescriptionLabel()
            Call LoadReportTree(shtCategory, True, "unchecked")
            ' Reselection assumes a node whose Name equals the stored report name exists in the
            ' freshly loaded tree, because element 0 of the Find result is taken directly.
            If Not ISEmpty(SelectedBuiltinReportName) Then
                tvwReports.SelectedNode = tvwReports.Nodes.Find(SelectedBuiltinReportName, True)(0)
            End If
            ' With HideSelection on, the highlight disappears when the tree loses focus; the
            ' permissions branch sets it off so the chosen report stays highlighted.
            tvwReports.HideSelection = True
        ElseIf shtCategory = ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
            lblInfo.Text = "Step " & CStr(_currentStep) & " of " & CStr(_highestStep)
            UpdateActionLabel()
            UpdateDescriptionLabel2()
            Call LoadReportTree(shtCategory, False, "Report")
            tvwReports.HideSelection = False
        Else
            lblAction.Text = Nothing
            lblDescription.Text = "Note: The reports have been categorized based on the steps that the wizard follows for certain reports. Reports for which the steps are similar have been grouped together."
            lblInfo.Text = CategoryPrompt
            cmdNext.Enabled = False
            ' LockWindowUpdate stops the tree from repainting while it is cleared and refilled;
            ' passing 0 afterwards releases the lock so the control draws again.
            LockWindowUpdate(tvwReports.Handle.ToInt32)
            tvwReports.Nodes.Clear()
            tvwReports.Nodes.Add("No report category selected")
            LockWindowUpdate(0)
        End If
        ' Back is disabled after every category change, and Next is then re-evaluated by
        ' UpdateNextButtonState whichever branch ran.
        cmdBack.Enabled = False
        UpdateNextButtonState()
    End Sub

    Private Sub OnExportOptionToggled(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ChkExport.CheckStateChanged
        ' Hides any tooltip currently shown over the e-mail address box before the layout changes.
        If ToolTip1.Active Then
            ToolTip1.Hide(NotesTextBox)
        End If
        Dim STextFrameColor As Color
        Dim bEnable As Boolean
        bEnable = (ChkExport.CheckState = System.Windows.Forms.CheckState.Checked)
        lblExportPath.Enabled = bEnable
        lblExportType.Enabled = bEnable
        CmdBrowse.Enabled = bEnable
        txtExportPath.Enabled = bEnable
        ' IIf picks between the OLE values of the Window and Control system colours, so a disabled
        ' path box takes the grey control background.
        txtExportPath.BackColor = ColorTranslator.FromOle(IIf(bEnable, ColorTranslator.ToOle(System.Drawing.SystemColors.Window), ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))
        ' All six format radio buttons follow the export checkbox, so no format can be changed
        ' while export is off.
        OptExportType0.Enabled = bEnable
        OptExportType1.Enabled = bEnable
        OptExportType2.Enabled = bEnable
        OptExportType3.Enabled = bEnable
        OptExportType4.Enabled = bEnable
        OptExportType5.Enabled = bEnable

    End Sub

    Private Sub OnPrintOptionToggled(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ChkPrint.CheckStateChanged
        Dim STextFrameColor As Color
        Dim bEnable As Boolean

        ' While _isSaving is set, this single change event is consumed and the flag is cleared.
        ' The printer controls keep their current enabled state, and the next toggle is handled
        ' normally.
        If _isSaving Then
            _isSaving = False
            Exit Sub
        End If

        If ToolTip1.Active Then
            ToolTip1.Hide(NotesTextBox)
        End If

        bEnable = (ChkPrint.CheckState = System.Windows.Forms.CheckState.Checked)
        lblPrinter.Enabled = bEnable
        cboPrinters.Enabled = bEnable
        ' Uses the same Window/Control colour swap as the export path box.
        cboPrinters.BackColor = ColorTranslator.FromOle(IIf(bEnable, ColorTranslator.ToOle(System.Drawing.SystemColors.Window), ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))

    End Sub

    Private Sub OnSelectAllFoldersToggled(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkSelectAllFolders.CheckStateChanged
        ' Only a fully checked state checks every folder; Unchecked and Indeterminate both uncheck
        ' every folder.
        ModifyListItemCheckState(lvwFolders, chkSelectAllFolders.CheckState = System.Windows.Forms.CheckState.Checked)
    End Sub

    Private Sub OnBrowseExportPath(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdBrowse.Click

        ' If ActivateDlg raises an error, strSelectedPath stays Nothing. In VB, Nothing = "" is
        ' True, so the existing path text is left unchanged.
        On Error Resume Next

        ' The form's window handle is passed as a 32-bit integer to the folder dialog.
        Dim lPointer As Integer = Me.Handle.ToInt32
        Dim strSelectedPath As String

        strSelectedPath = ActivateDlg(lPointer)

        If Not strSelectedPath = "" Then
            txtExportPath.Text = strSelectedPath
        End If
    End Sub

    Private Sub CheckAllFolders()
        ModifyListItemCheckState(lvwFolders, True)
    End Sub

    Private Sub OnAddAccountsClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdShowAccounts.Click
        Dim strDCList As New List(Of String)
        Dim strSelectedServerlist As List(Of String)
        ' At least one of the user, global group or local group boxes must be checked before
        ' anything is loaded.
        If chkUser.CheckState = System.Windows.Forms.CheckState.Unchecked And chkGlobalGroup.CheckState = System.Windows.Forms.CheckState.Unchecked And chkLocalGroup.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            MsgBox("Select an account type", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Sub
        End If
        If OptFilterActive.Checked = True Then
            ' The active filter needs a selected report node, because its Name is the key passed
            ' to both loaders.
            Call LoadHostNames(tvwReports.SelectedNode.Name, "Reports-Enumeration-UserGroups")
            ' The enumerator database name depends on the backend: DbName for MDB, SingleSQLDbName
            ' otherwise. The same expression is repeated in the other branch.
            Call LoadHostsByGroup(lvwAccountsList, tvwReports.SelectedNode.Name, CType(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), String))
        ElseIf OptFilterAll.Checked = True Then
            ' While the profile combo still shows its placeholder entry, no accounts are loaded.
            If SortOrderComboBox.SelectedItem.ToString() <> "--Select a Profile--" Then
                GetComputerListView(SortOrderComboBox.SelectedItem.ToString, strDCList)
                strSelectedServerlist = New List(Of String)
                ' The host list from GetComputerListView is given to CollectUnreportedHosts, which
                ' fills strSelectedServerlist.
                Call CollectUnreportedHosts(strDCList, "Reports-Enumeration-UserGroups", CType(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), String), strSelectedServerlist, GObj_DataHandler.GetTableResName("Enumerator"))
                ' The selected accounts are cleared and the enumerator runs only when at least one
                ' host was collected. This happens before BuildAccountTypeFilter builds the list
                ' from the same database.
                If strSelectedServerlist.Count > 0 Then
                    lvwSelectedAccounts.Items.Clear()
                    Call InitializeEnumerator(strSelectedServerlist)
                End If
                Call BuildAccountTypeFilter(lvwAccountsList, strDCList, CType(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), String))

            End If
        End If
        ' Selects the first account so that a later add action has a current item.
        If lvwAccountsList.Items.Count > 0 Then
            lvwAccountsList.Items(0).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Decides whether closing needs confirmation. When _isNavigating is set, no prompt is shown.
    ''' Any step from 2 to _highestStep prompts; for example, step 3 of 5 prompts. Step 1 prompts
    ''' unless the task is in Create mode and tvwDomainReports is empty. Other step values close
    ''' silently.
    ''' </summary>
    Private Overloads Sub OnFormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim boolCancel As Boolean
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim lResult As MsgBoxResult
        Dim strMessage As String
        Dim CloseReason As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        ' Errors are skipped, so eventArgs.Cancel is still written at the end even if the message
        ' box call fails.
        On Error Resume Next

        boolCancel = False
        lResult = MsgBoxResult.Yes
        If Not _isNavigating Then
            strMessage = "Are you sure you want to close the Power Export Wizard?"
            If _currentStep >= 2 And _currentStep <= _highestStep Then
                boolCancel = True
            ElseIf _currentStep = 1 Then
                boolCancel = True
                If gTaskSettings.Mode = "Create" Then
                    If tvwDomainReports.Nodes.Count = 0 Then
                        boolCancel = False
                    End If
                End If
            End If


            If boolCancel Then
                lResult = MsgBox(strMessage, MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "NTFS Security Manager")
                ' Yes marks the task settings clean; No cancels the close.
                If lResult = MsgBoxResult.Yes Then
                    gTaskSettings.IsDirty = False
                Else
                    Cancel = True
                End If
            End If
        End If
        eventArgs.Cancel = Cancel

    End Sub

    ''' <summary>
    ''' Clicking the label toggles the checkbox; an Indeterminate state becomes Checked.
    ''' </summary>
    Private Sub OnHideIdenticalPermissionsToggled(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblHideIdenticalPerm.Click
        If chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked Then
            chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Unchecked
        Else
            chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked
        End If
    End Sub

    Private Sub lvwAccountsList_ColumnClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lvwAccountsList.ColumnClick
        'Handles Column Header Click in ListView control
        Dim clnHeader As ColumnHeader
        clnHeader = lvwAccountsList.Columns.Item(eventArgs.Column)
        ' Each click reverses the current order and installs a comparer for the clicked column,
        ' and assigning ListViewItemSorter re-sorts the list. If Sorting is None, neither branch
        ' runs and the click has no effect.
        If lvwAccountsList.Sorting = SortOrder.Ascending Then
            lvwAccountsList.Sorting = SortOrder.Descending
            lvwAccountsList.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, SortOrder.Descending)
        ElseIf lvwAccountsList.Sorting = SortOrder.Descending Then
            lvwAccountsList.Sorting = SortOrder.Ascending
            lvwAccountsList.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, SortOrder.Ascending)
        End If
    End Sub

    Private Sub OnAddAccountToListClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvwAccountsList.DoubleClick
        ' Double-clicking an account runs the same handler as the add button, with that button
        ' passed as the sender.
        OnAccountSelectionChanged(cmdAddAccntToList, New System.EventArgs())
    End Sub

    Private Sub OnFoldersColumnClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lvwFolders.ColumnClick
        'Handles Column Header Click in ListView control
        Dim clnHeader As ColumnHeader
        clnHeader = lvwFolders.Columns.Item(eventArgs.Column)
        ' Uses the same ascending/descending toggle as the accounts list; with Sorting None the
        ' click is ignored.
        If lvwFolders.Sorting = SortOrder.Ascending Then
            lvwFolders.Sorting = SortOrder.Descending
            lvwFolders.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, SortOrder.Descending)
        ElseIf lvwFolders.Sorting = SortOrder.Descending Then
            lvwFolders.Sorting = SortOrder.Ascending
            lvwFolders.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, SortOrder.Ascending)
        End If
    End Sub

    Private Sub OnSelectedAccountsColumnClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lvwSelectedAccounts.ColumnClick
        'Handles Column Header Click in ListView control
        Dim clnHeader As ColumnHeader
        clnHeader = lvwSelectedAccounts.Columns.Item(eventArgs.Column)
        ' Uses the same sort toggle as the other two lists.
        If lvwSelectedAccounts.Sorting = SortOrder.Ascending Then
            lvwSelectedAccounts.Sorting = SortOrder.Descending
            lvwSelectedAccounts.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, SortOrder.Descending)
        ElseIf lvwSelectedAccounts.Sorting = SortOrder.Descending Then
            lvwSelectedAccounts.Sorting = SortOrder.Ascending
            lvwSelectedAccounts.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, SortOrder.Ascending)
        End If
    End Sub

    Private Sub OnExportFormatChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptExportType1.CheckedChanged, OptExportType0.CheckedChanged, OptExportType2.CheckedChanged, OptExportType3.CheckedChanged, OptExportType5.CheckedChanged, OptExportType4.CheckedChanged
        Dim Index As Short
        ' The sender is accessed late-bound as Object. The event for the radio button being
        ' unchecked is ignored, so each format change sets _selectedScanType once.
        If eventSender.Checked Then
            Index = eventSender.TabIndex

            ' The format comes from the sender's TabIndex minus 20, not from the control's name.
            ' For example, TabIndex 22 gives 2, which is "PDF". Tab indices outside 20–25 leave
            ' the value unchanged.
            Select Case CShort(Index - 20)
                Case 0
                    _selectedScanType = "HTML"
                Case 1
                    _selectedScanType = "CSV"
                Case 2
                    _selectedScanType = "PDF"
                Case 3
                    _selectedScanType = "MDB"
                Case 4
                    _selectedScanType = "XLS"
                Case 5
                    _selectedScanType = "TIFF"
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Copies the form into the settings object. The e-mail recipient and display name both come
    ''' from the same text box, the e-mail flag comes from SelectAllCheckBox, and the zip flag comes
    ''' from ShowDetailsCheckBox.
    ''' </summary>
    Private Sub SaveExportSettings(ByRef gTaskSettings As ExportSettings2)
        gTaskSettings.ExportReport = (ChkExport.CheckState = System.Windows.Forms.CheckState.Checked)
        gTaskSettings.PrintReport = (ChkPrint.CheckState = System.Windows.Forms.CheckState.Checked)
        gTaskSettings.ExportPath = txtExportPath.Text.Trim()
        gTaskSettings.ExportFormat = _selectedScanType
        ' GetItemString reads the text of the selected printer entry.
        gTaskSettings.PrinterName = VB6.GetItemString(cboPrinters, cboPrinters.SelectedIndex)
        gTaskSettings.EmailReport = (SelectAllCheckBox.CheckState = System.Windows.Forms.CheckState.Checked)
        gTaskSettings.SentAddress = NotesTextBox.Text.Trim()
        gTaskSettings.DisplayName = NotesTextBox.Text.Trim()
        ' EmailFormat requires a selected item in ReportTypeComboBox, because ToString is called
        ' on it directly.
        gTaskSettings.EmailFormat = ReportTypeComboBox.SelectedItem.ToString
        ' The SMTP server and sender address are not read from any control here; those two fields
        ' are handed to GetPreviousSettings.
        GetPreviousSettings(gTaskSettings.SMTPServer, gTaskSettings.FromAddress)
        gTaskSettings.MailBody = strmailbody
        gTaskSettings.MailSubject = strmailsubject
        If ShowDetailsCheckBox.Checked Then
            gTaskSettings.ISZIP = True
        Else
            gTaskSettings.ISZIP = False
        End If

    End Sub

    ''' <summary>
    ''' Restores the form from a settings object. The e-mail details and the additional mail dialog
    ''' fields are filled only when e-mail is enabled.
    ''' </summary>
    Private Sub LoadExportSettings(ByRef gTaskSettings As ExportSettings2)
        ChkExport.CheckState = CType(IIf(gTaskSettings.ExportReport, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked), System.Windows.Forms.CheckState)
        ChkPrint.CheckState = CType(IIf(gTaskSettings.PrintReport, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked), System.Windows.Forms.CheckState)
        SelectAllCheckBox.CheckState = CType(IIf(gTaskSettings.EmailReport, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked), System.Windows.Forms.CheckState)
        If SelectAllCheckBox.CheckState = System.Windows.Forms.CheckState.Checked Then
            NotesTextBox.Text = gTaskSettings.DisplayName
            ReportTypeComboBox.SelectedItem = gTaskSettings.EmailFormat
            ShowDetailsCheckBox.CheckState = CType(IIf(gTaskSettings.ISZIP, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked), System.Windows.Forms.CheckState)
            _additionalMailSettings.SmtpServerTextBox.Text = gTaskSettings.SMTPServer
            _additionalMailSettings.FromTextBox.Text = gTaskSettings.FromAddress
            _additionalMailSettings.SubjectTextBox.Text = gTaskSettings.MailSubject
            ' The mail dialog's To field copies the trimmed recipient text that was just set.
            _additionalMailSettings.ToTextBox.Text = NotesTextBox.Text.Trim
            _additionalMailSettings.MailBodyBox.Text = gTaskSettings.MailBody
        End If
        txtExportPath.Text = gTaskSettings.ExportPath

        ' Checking a radio button raises OnExportFormatChecked, which sets _selectedScanType. A
        ' format not listed leaves every radio button as it was.
        Select Case gTaskSettings.ExportFormat
            Case "HTML"
                OptExportType0.Checked = True
            Case "MDB"
                OptExportType1.Checked = True
            Case "CSV"
                OptExportType2.Checked = True
            Case "PDF"
                OptExportType3.Checked = True
            Case "XLS"
                OptExportType4.Checked = True
            Case "TIFF"
                OptExportType5.Checked = True
        End Select

    End Sub

    Private Sub OnScheduleTaskChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboScheduleTask.SelectedIndexChanged
        'Display the frame according to the selection
        FrmScheduleInfo0.Visible = (cboScheduleTask.SelectedIndex = 0)
        ' Schedule indices 0–3 show frames 0–3, and index 6 shows frame 4. Indices 4 and 5 show no
        ' frame at all.
        FrmScheduleInfo1.Visible = (cboScheduleTask.SelectedIndex = 1)
        FrmScheduleInfo2.Visible = (cboScheduleTask.SelectedIndex = 2)
        FrmScheduleInfo3.Visible = (cboScheduleTask.SelectedIndex = 3)
        FrmScheduleInfo4.Visible = (cboScheduleTask.SelectedIndex = 6)

        ' Start time and Advanced are enabled for indices 0–3 and disabled for 4–6. Any other
        ' index leaves them in their current state.
        Select Case cboScheduleTask.SelectedIndex
            Case 0, 1, 2, 3
                dtpStartTime.Enabled = True
                cmdAdvanced.Enabled = True
            Case 4, 5, 6
                dtpStartTime.Enabled = False
                cmdAdvanced.Enabled = False
        End Select

        UpdateScheduleText()

    End Sub

    Private Sub OnScheduleOptionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkday1.CheckStateChanged, chkday2.CheckStateChanged, chkday3.CheckStateChanged, chkday4.CheckStateChanged, chkday5.CheckStateChanged, chkday6.CheckStateChanged, chkday0.CheckStateChanged
        ' Day checkbox changes update the schedule text only after _isFolderSelected has been set.
        If _isFolderSelected Then
            UpdateScheduleText()
        End If
    End Sub

    Private Sub OnAdvancedScheduleClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdvanced.Click
        ' The advanced dialog receives _scheduleSettings. Assigning Nothing to the My.Forms entry
        ' afterwards disposes the default instance, so the next use creates a fresh form.
        My.Forms.AdvancedScheduleForm.m_AdvTaskInfo = _scheduleSettings
        My.Forms.AdvancedScheduleForm.ShowDialog()
        My.Forms.AdvancedScheduleForm = Nothing
        UpdateScheduleText()
    End Sub

    'Set extra criteria settings

    Private Sub OnCriteriaSettingsClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCriteriaSettings.Click
        Dim IsRemoveNode, IsComparerOpened As Boolean
        Dim intAnswer As Short
        Dim cnADO As Object = Nothing
        Dim objRep As Object
        Dim strCriteria1() As String
        Dim strCriteria2() As String
        Dim strCustomGroupsList(), strResultingCriteria As String
        Dim strReportID As String
        Dim strtempTableName As String = String.Empty
        IsComparerOpened = False
        ' When the selected criteria node has children, it is a group rather than a report, and
        ' the button does nothing.
        If tvwCriteriaSettings.SelectedNode IsNot Nothing Then
            If tvwCriteriaSettings.SelectedNode.GetNodeCount(False) > 0 Then
                Return
            End If
        End If

        ' The report number is the name without "Report", converted implicitly to Short. For
        ' example, "Report205" gives 205, which is over 200, so the criteria dialog is refused.
        intAnswer = Replace(_currentNode.ReportName, "Report", "")

        If intAnswer > 200 Then
            MsgBox("Criteria settings do not apply to this report", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Sub
        End If

        ' The dialog edits _currentNode directly, and its IsDirty flag afterwards decides whether
        ' anything is written back.
        My.Forms.CriteriaSettingsForm.gReportSettings = _currentNode

        My.Forms.CriteriaSettingsForm.ShowDialog()
        My.Forms.CriteriaSettingsForm = Nothing

        If Not _currentNode.IsDirty Then
            Exit Sub
        End If

        ' MDB opens an ADODB connection and leaves the table name empty. SQL opens through
        ' OpenDBConnectionEx and also resolves the table name. No records are written unless the
        ' connection opened.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            cnADO = CreateObject("ADODB.Connection")
            IsComparerOpened = OpenConnection(cnADO, GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            IsComparerOpened = OpenDBConnectionEx(cnADO, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strtempTableName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        If IsComparerOpened Then
            strReportID = _currentNode.ReportName
            objRep = New Reports
            objRep.GObj_DataHandler = GObj_DataHandler
            ' Sets the data handler's current tab to this report before the Reports object is
            ' queried.
            GObj_DataHandler.GStr_Tab = "Reports-" & strReportID
            ' IsCriteria2Required chooses between writing only the pipe-separated first criteria
            ' list and writing both lists.
            IsRemoveNode = objRep.IsCriteria2Required(strReportID)
            strCriteria1 = Split(_currentNode.Criteria1, "|")
            If Not IsRemoveNode Then
                strResultingCriteria = CType(objRep.GetCriteriaDescription(strReportID, strCriteria1, , False), String)
                Call WriteCriteriaRecords(cnADO, strReportID, strCriteria1, False, strResultingCriteria, strtempTableName)
            Else
                strCriteria2 = Split(_currentNode.Criteria2, "|")
                strResultingCriteria = CType(objRep.GetCriteriaDescription(strReportID, strCriteria1, strCriteria2, False), String)
                ' With two lists, numbers below 100 write both criteria lists. Numbers 101–299
                ' also add the comma-separated custom groups; for example, Report150 writes the
                ' groups. Exactly 100 writes nothing.
                intAnswer = CShort(Replace(strReportID, "Report", ""))
                If intAnswer < 100 Then
                    Call WriteCriteriaRecords(cnADO, strReportID, strCriteria1, False, strResultingCriteria, strtempTableName, strCriteria2)
                ElseIf (intAnswer > 100 And intAnswer < 300) Then
                    strCustomGroupsList = Split(_currentNode.CustomGroupsList, ",")
                    Call WriteCriteriaRecords(cnADO, strReportID, strCriteria1, False, strResultingCriteria, strtempTableName, strCriteria2, strCustomGroupsList)
                End If
            End If
            Erase strCriteria1
            Erase strCriteria2
            Erase strCustomGroupsList

            ' The connection is closed by the routine matching the backend that opened it.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(cnADO)
            Else
                CloseDBConnectionEx(cnADO)
            End If
            objRep = Nothing
            ' Re-runs the criteria node click handler with synthetic mouse arguments so the
            ' selected node's display reflects the new criteria.
            SelectCriteriaNode(tvwCriteriaSettings, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwCriteriaSettings.SelectedNode, MouseButtons.None, 0, 0, 0))
        End If
    End Sub

    Private Sub PopulateReportCombo()
        Dim objNode As TreeNode
        ' Resets _customDataIndex to -1, meaning no custom-data report is in the combo, before the
        ' tree is walked again.
        _customDataIndex = -1
        cboReports.Items.Clear()

        For Each objNode In tvwReports.Nodes
            CollectReportNodes(objNode)
        Next

    End Sub

    ''' <summary>
    ''' Walks the tree depth-first and resets every node's colours. Each checked leaf is added to
    ''' the combo by name. In non-standard mode, a leaf numbered 101–299 stores its combo index; for
    ''' example, Report150 added at index 2 sets _customDataIndex to 2. A later matching leaf
    ''' overwrites it, so the last one wins.
    ''' </summary>
    Private Sub CollectReportNodes(ByRef objParentNode As TreeNode)
        Dim objChildNode As TreeNode
        objParentNode.BackColor = SystemColors.Window
        objParentNode.ForeColor = SystemColors.WindowText
        If objParentNode.GetNodeCount(False) = 0 And objParentNode.Checked Then
            Dim reportnum As Short
            Dim iindex1 As Integer = cboReports.Items.Add(objParentNode.Name)
            If Not _isStandardReport Then
                reportnum = CShort(Replace(objParentNode.Name, "Report", ""))
                If reportnum > 100 And reportnum < 300 Then
                    _customDataIndex = CShort(iindex1)
                End If
            End If
        End If
        For Each objChildNode In objParentNode.Nodes
            CollectReportNodes(objChildNode)
        Next
    End Sub

End Class
End Namespace
