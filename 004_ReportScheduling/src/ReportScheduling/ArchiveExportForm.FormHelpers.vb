' Event handlers and helpers for an export-and-scheduling form. They let the user sort its list
' views by column, track the chosen export format in _exportFormat, and copy the print, export and
' email choices to and from an ExportSettings2 record. Changes to the schedule controls are passed
' to BuildScheduleSummary so the summary is rebuilt. Modal dialogs for report selection, criteria,
' advanced timing, months and password are opened through the My.Forms default instances, each
' handed a shared object such as _scheduleInfo, _currentCriteria or a new SearchInfo. Once a
' dialog closes, the form refreshes the affected lists or summary.
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSMANAGER

Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
#End Region

#Region "Form Helper Functions"

    ''' <summary>
    ''' Alternates the clicked column between descending and ascending by installing a new
    ''' ListViewItemComparer for that column. When Sorting is None, neither branch matches, so the
    ''' click changes nothing.
    ''' </summary>
    Private Sub lvwAccountsList_ColumnClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lvwAccountsList.ColumnClick
        Dim clickedCol As ColumnHeader = Me.lvwAccountsList.Columns(eventArgs.Column)

        ' The direction is read from the list's current Sorting before it is flipped. If the last
        ' sort was ascending on one column, clicking another column sorts that column descending.
        If lvwAccountsList.Sorting = SortOrder.Ascending Then
            lvwAccountsList.Sorting = SortOrder.Descending
            lvwAccountsList.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, SortOrder.Descending)
        ElseIf lvwAccountsList.Sorting = SortOrder.Descending Then
            lvwAccountsList.Sorting = SortOrder.Ascending
            lvwAccountsList.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, SortOrder.Ascending)
        End If

    End Sub

    ''' <summary>
    ''' Double-clicking the accounts list runs the add-button handler with cmdAddAccntToList as
    ''' sender, so both gestures follow one path.
    ''' </summary>
    Private Sub OnAddAccountClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvwAccountsList.DoubleClick
        Call AddSelectedAccountsClick(cmdAddAccntToList, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Same alternating column sort as the accounts list, applied to the folders list.
    ''' </summary>
    Private Sub OnFoldersColumnClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lvwFolders.ColumnClick
        Dim clickedCol As ColumnHeader = Me.lvwFolders.Columns(eventArgs.Column)

        If lvwFolders.Sorting = SortOrder.Ascending Then
            lvwFolders.Sorting = SortOrder.Descending
            lvwFolders.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, SortOrder.Descending)
        ElseIf lvwFolders.Sorting = SortOrder.Descending Then
            lvwFolders.Sorting = SortOrder.Ascending
            lvwFolders.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, SortOrder.Ascending)
        End If

    End Sub

    ''' <summary>
    ''' Same alternating column sort, applied to the selected-accounts list.
    ''' </summary>
    Private Sub OnSelectedAccountsColumnClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lvwSelectedAccounts.ColumnClick
        Dim clickedCol As ColumnHeader = Me.lvwSelectedAccounts.Columns(eventArgs.Column)

        If lvwSelectedAccounts.Sorting = SortOrder.Ascending Then
            lvwSelectedAccounts.Sorting = SortOrder.Descending
            lvwSelectedAccounts.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, SortOrder.Descending)
        ElseIf lvwSelectedAccounts.Sorting = SortOrder.Descending Then
            lvwSelectedAccounts.Sorting = SortOrder.Ascending
            lvwSelectedAccounts.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, SortOrder.Ascending)
        End If
    End Sub

    ''' <summary>
    ''' Shared by all six format radio buttons; the TabIndex of the sender, not its name, picks the
    ''' format string. The sender is late-bound, so it must expose Checked and TabIndex.
    ''' </summary>
    Private Sub OnExportTypeCheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptExportType0.CheckedChanged, OptExportType1.CheckedChanged, OptExportType2.CheckedChanged, OptExportType3.CheckedChanged, OptExportType4.CheckedChanged, OptExportType5.CheckedChanged
        Dim Index As Short
        ' CheckedChanged also fires on the button being cleared; only the newly checked one is
        ' acted on, so _exportFormat ends with the latest choice. For example, checking the button
        ' whose TabIndex is 22 sets "PDF". A TabIndex outside 20 to 25 leaves the format
        ' unchanged.
        If eventSender.Checked Then
            Index = eventSender.TabIndex
            Select Case Index
                Case 20
                    _exportFormat = "Archive"
                Case 21
                    _exportFormat = "CSV"
                Case 22
                    _exportFormat = "PDF"
                Case 23
                    _exportFormat = "MDB"
                Case 24
                    _exportFormat = "XLS"
                Case 25
                    _exportFormat = "TIFF"
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Copies the current control states into the settings record, which the caller passes ByRef.
    ''' </summary>
    Private Sub SaveToSettings(ByRef settings As ExportSettings2)
        settings.ExportReport = (ChkExport.CheckState = System.Windows.Forms.CheckState.Checked)
        settings.PrintReport = (ChkPrint.CheckState = System.Windows.Forms.CheckState.Checked)
        settings.ExportPath = txtExportPath.Text.Trim
        settings.ExportFormat = _exportFormat
        settings.PrinterName = VB6.GetItemString(cboPrinters, cboPrinters.SelectedIndex)
        settings.ExportPath = txtExportPath.Text
        ' After its value has been copied, _exportFormat is reset to "Archive", so the next record
        ' starts from that format unless a radio button changes it.
        _exportFormat = "Archive"

        ' The email flag, recipient, display name and email format come from _chkHideSystem,
        ' _rtbDescription and _cboDomainFilter. The recipient and display name both receive the
        ' same trimmed text.
        settings.EmailReport = (_chkHideSystem.CheckState = CheckState.Checked)
        settings.SentAddress = _rtbDescription.Text.Trim
        settings.DisplayName = _rtbDescription.Text.Trim

        ' Needs an item selected in _cboDomainFilter; a Nothing SelectedItem would make ToString
        ' raise an exception.
        settings.EmailFormat = _cboDomainFilter.SelectedItem.ToString
        DomainTreeHelpers.GetPreviousSettings(settings.SMTPServer, settings.FromAddress)
        ' Mail body and subject come from the global mGlob values, not from this form's controls.
        settings.MailBody = mGlob.strmailbody
        settings.MailSubject = mGlob.strmailsubject

        ' ISZIP mirrors the checked state of _chkIncludeInherited.
        If _chkIncludeInherited.Checked Then
            settings.ISZIP = True
        Else
            settings.ISZIP = False
        End If
    End Sub

    ''' <summary>
    ''' Pushes a stored settings record back into the controls, mostly the reverse of
    ''' SaveToSettings.
    ''' </summary>
    Private Sub LoadFromSettings(ByRef settings As ExportSettings2)
        Dim ExportPath As String
        ' IIf returns Object, so each result is cast back to CheckState. Each Boolean maps only to
        ' Checked or Unchecked, never to Indeterminate.
        ChkExport.CheckState = CType(IIf(settings.ExportReport, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked), System.Windows.Forms.CheckState)
        ChkPrint.CheckState = CType(IIf(settings.PrintReport, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked), System.Windows.Forms.CheckState)
        _chkHideSystem.CheckState = CType(IIf(settings.EmailReport, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked), System.Windows.Forms.CheckState)

        ' The email controls and the mail settings dialog are filled only when email is enabled.
        ' Otherwise they keep whatever they already showed.
        If _chkHideSystem.CheckState = CheckState.Checked Then
            _rtbDescription.Text = settings.DisplayName
            _cboDomainFilter.SelectedItem = settings.EmailFormat
            _chkIncludeInherited.CheckState = CType(IIf(settings.ISZIP, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked), System.Windows.Forms.CheckState)
            _mailSettingsForm.SmtpServerTextBox.Text = settings.SMTPServer
            _mailSettingsForm.FromTextBox.Text = settings.FromAddress
            _mailSettingsForm.SubjectTextBox.Text = settings.MailSubject
            ' The To box is filled from _rtbDescription after that box has just been set to
            ' DisplayName, and it gets the trimmed value.
            _mailSettingsForm.ToTextBox.Text = _rtbDescription.Text.Trim
            _mailSettingsForm.MailBodyBox.Text = settings.MailBody
        End If

        txtExportPath.Text = settings.ExportPath
        ' The local named ExportPath holds the format string, not a path.
        ExportPath = settings.ExportFormat
        ' Checking the saved format's radio button sets _exportFormat through its CheckedChanged.
        ' An unknown format leaves the current choice as it is.
        Select Case ExportPath
            Case "Archive"
                OptExportType0.Checked = True
            Case "CSV"
                OptExportType2.Checked = True
            Case "PDF"
                OptExportType3.Checked = True
            Case "MDB"
                OptExportType1.Checked = True
            Case "XLS"
                OptExportType4.Checked = True
            Case "TIFF"
                OptExportType5.Checked = True
        End Select

    End Sub

    ''' <summary>
    ''' Shows the detail frame that matches the selected schedule type. Indices 0 to 3 show frames 0
    ''' to 3, index 6 shows frame 4, and indices 4 and 5 show no frame.
    ''' </summary>
    Private Sub OnScheduleTaskChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboScheduleTask.SelectedIndexChanged
        FrmScheduleInfo0.Visible = (cboScheduleTask.SelectedIndex = 0)
        FrmScheduleInfo1.Visible = (cboScheduleTask.SelectedIndex = 1)
        FrmScheduleInfo2.Visible = (cboScheduleTask.SelectedIndex = 2)
        FrmScheduleInfo3.Visible = (cboScheduleTask.SelectedIndex = 3)
        FrmScheduleInfo4.Visible = (cboScheduleTask.SelectedIndex = 6)

        ' The start time and Advanced button are enabled for indices 0 to 3 and disabled for 4 to
        ' 6. Any other index, including -1, leaves their state unchanged.
        Select Case cboScheduleTask.SelectedIndex
            Case 0, 1, 2, 3
                dtpStartTime.Enabled = True
                cmdAdvanced.Enabled = True
            Case 4, 5, 6
                dtpStartTime.Enabled = False
                cmdAdvanced.Enabled = False
        End Select

        ' The summary is rebuilt last, after visibility and enabled states have been set.
        BuildScheduleSummary()
    End Sub

    ''' <summary>
    ''' All seven day checkboxes share this handler. The summary is rebuilt only while _isCancelled
    ''' is True.
    ''' </summary>
    Private Sub RefreshScheduleIfLoaded(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkday1.CheckStateChanged, chkday2.CheckStateChanged, chkday3.CheckStateChanged, chkday4.CheckStateChanged, chkday5.CheckStateChanged, chkday6.CheckStateChanged, chkday0.CheckStateChanged
        If _isCancelled Then BuildScheduleSummary()
    End Sub
#End Region
#Region "Common methods"
    ''' <summary>
    ''' Hands _scheduleInfo to the advanced dialog and waits for it to close. Setting the My.Forms
    ''' instance to Nothing disposes it, so the next use creates a new form. The summary is then
    ''' rebuilt.
    ''' </summary>
    Private Sub OnAdvancedClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdvanced.Click
        My.Forms.AdvancedScheduleForm.m_AdvTaskInfo = _scheduleInfo
        My.Forms.AdvancedScheduleForm.ShowDialog()
        My.Forms.AdvancedScheduleForm = Nothing
        BuildScheduleSummary()
    End Sub

    ''' <summary>
    ''' Opens criteria editing for the selected report. If the user changed anything, the criteria
    ''' are saved to the TempScheduleInfo database and the report node is reshown.
    ''' </summary>
    Private Sub OnCriteriaClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCriteriaSettings.Click
        Dim ReportID As Object = Nothing
        Dim NewReport As Object
        Dim IsCriteria1 As Boolean
        Dim CriteriaType1() As String
        Dim CriteriaType2() As String
        Dim CustomGroupsArr() As String
        Dim User_Group As String
        Dim value As Short

        ' A selected node with children is a group, not a report, so the handler stops without
        ' doing anything.
        If Not (tvwCriteriaSettings.SelectedNode Is Nothing) Then
            If tvwCriteriaSettings.SelectedNode.GetNodeCount(False) > 0 Then Exit Sub
        End If
        ' The report number is taken from the name by removing "Report"; for example "Report150"
        ' gives 150. A name that leaves non-numeric text makes CShort raise an error.
        value = CShort(Replace(_currentCriteria.ReportName, "Report", ""))
        If value > 200 Then
            MsgBox("Criteria settings do not apply to this report", MsgBoxStyle.Exclamation, "NTFS Security Manager")
        Else
            My.Forms.CriteriaSettingsForm.gReportSettings = _currentCriteria
            My.Forms.CriteriaSettingsForm.ShowDialog()
            My.Forms.CriteriaSettingsForm = Nothing

            ' Nothing is saved unless the dialog marked _currentCriteria dirty. If the connection
            ' fails to open, the edits are not written.
            If (_currentCriteria.IsDirty = True) Then
                ReportID = CreateObject("ADODB.Connection")
                If mGlob.OpenConnection(ReportID, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")) = True Then

                    Dim strReportName As String = _currentCriteria.ReportName
                    NewReport = New NTFSManagerAnalyser.Reports
                    NewReport.GObj_DataHandler = StartupHelpers.GObj_DataHandler

                    ' GStr_Tab is set to "Reports-" plus the report name before the Reports object
                    ' is queried.
                    StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & strReportName
                    IsCriteria1 = NewReport.IsCriteria2Required(strReportName)


                    ' Criteria lists are stored as "|"-separated strings and are split into arrays
                    ' before saving.
                    CriteriaType1 = Split(_currentCriteria.Criteria1, "|")

                    If Not IsCriteria1 Then
                        User_Group = NewReport.GetCriteriaDescription(strReportName, CriteriaType1, , False)
                        Call SaveReportCriteria(ReportID, strReportName, CriteriaType1, False, User_Group, Nothing, Nothing)
                    Else
                        CriteriaType2 = Split(_currentCriteria.Criteria2, "|")
                        User_Group = NewReport.GetCriteriaDescription(strReportName, CriteriaType1, CriteriaType2, False)

                        ' With second criteria, the report number picks the save form. Below 100,
                        ' custom groups are omitted. From 101 to 299, the comma-separated custom
                        ' group list is added. Exactly 100 matches neither branch, so nothing is
                        ' saved. Because numbers above 200 were rejected earlier, "Report150"
                        ' takes the custom-group path.
                        value = CShort(Replace(strReportName, "Report", ""))

                        If value < 100 Then
                            Call SaveReportCriteria(ReportID, strReportName, CriteriaType1, False, User_Group, CriteriaType2, Nothing)
                        ElseIf value > 100 And value < 300 Then
                            CustomGroupsArr = Split(_currentCriteria.CustomGroupsList, ",")
                            SaveReportCriteria(ReportID, strReportName, CriteriaType1, False, User_Group, CriteriaType2, CustomGroupsArr)
                        End If
                    End If
                    CriteriaType1 = Nothing
                    CriteriaType2 = Nothing
                    CustomGroupsArr = Nothing
                    mGlob.CloseConnection(ReportID)
                    NewReport = Nothing
                    ' Runs the reports-tree node-click handler for the current node with a
                    ' synthetic, buttonless mouse event, as if the user had clicked it again.
                    OnReportsTreeNodeClick(tvwCriteriaSettings, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwCriteriaSettings.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds cboReports from every checked leaf in tvwReports, walking all root nodes.
    ''' _currentPage is reset to -1 first, so it stays -1 if no qualifying report is found.
    ''' </summary>
    Private Sub LoadReportList()
        Dim LeafNode As System.Windows.Forms.TreeNode
        _currentPage = -1
        cboReports.Items.Clear()
        For Each LeafNode In tvwReports.Nodes
            AddReportNodes(LeafNode)
        Next LeafNode
    End Sub

    ''' <summary>
    ''' Recursive, depth-first walk that first resets each node's colours to the window defaults. A
    ''' node is added to the combo by Name only if it is a checked leaf.
    ''' </summary>
    Private Sub AddReportNodes(ByRef fNode As System.Windows.Forms.TreeNode)
        Dim LeafNode As System.Windows.Forms.TreeNode
        Dim value As Short
        fNode.BackColor = System.Drawing.SystemColors.Window
        fNode.ForeColor = System.Drawing.SystemColors.WindowText
        If fNode.GetNodeCount(False) = 0 And fNode.Checked Then
            Dim newitem As Integer = cboReports.Items.Add(fNode.Name)

            ' For non-standard runs, _currentPage takes the combo index of a report numbered 101
            ' to 299. If several match, the last one added wins. A name that is not "Report" plus
            ' a number would make CShort raise an error here.
            If Not _isStandardReport Then
                value = CShort(Replace(fNode.Name, "Report", ""))
                If value > 100 And value < 300 Then _currentPage = CShort(newitem)
            End If
        End If
        For Each LeafNode In fNode.Nodes
            AddReportNodes(LeafNode)
        Next LeafNode
    End Sub

    ''' <summary>
    ''' Shared by four buttons; the sender's TabIndex picks the mode. 7 is domain reports, 53 is
    ''' share reports, 65 is permission summary, and anything else is server reports. Each mode
    ''' fills a SearchInfo for the modal EnterpriseForm, then refreshes its own view.
    ''' </summary>
    Private Sub OnSelectReportClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDomainList0.Click, cmdDomainList1.Click, cmdDomainList3.Click, _cmdSelectAll.Click
        Dim isshare As Boolean
        Dim isPermissionSummary As Boolean
        Dim tvwReportTree As Object
        Dim idx As Short

        Dim ReportFriendlyName As String
        Dim ReportName As String

        idx = eventSender.TabIndex
        ReportName = ""
        ReportFriendlyName = ""
        Dim objSearchInfo As New SearchInfo
        _isDomainReport = (idx = 7)
        isshare = (idx = 53)
        isPermissionSummary = (idx = 65)
        If _isDomainReport Then
            tvwReportTree = tvwDomainReports
        ElseIf isshare Then
            tvwReportTree = tvwReports
        ElseIf isPermissionSummary Then
            tvwReportTree = tvwReports
        Else
            tvwReportTree = tvwServerReports
        End If
        ' With a selected node, ReportName becomes "Text|Name" and ReportID the node Name.
        ' Otherwise both stay empty.
        If (tvwReportTree.SelectedNode IsNot Nothing) Then
            ReportName = tvwReportTree.SelectedNode.Text & "|" & tvwReportTree.SelectedNode.Name
            ReportFriendlyName = tvwReportTree.SelectedNode.Name
        End If
        objSearchInfo.IsStandardReport = _isStandardReport

        If _isDomainReport Then
            objSearchInfo.ReportsTreeview = tvwDomainReports
            objSearchInfo.IsDomainReport = _isDomainReport
            objSearchInfo.ReportName = ReportName
            objSearchInfo.ReportID = ReportFriendlyName
            ' In the non-standard domain case, LoadOnlyDomain is set only when _currentStep is 2
            ' and domain reports exist. Otherwise it keeps the SearchInfo default.
            If _isStandardReport = True Then
                objSearchInfo.LoadOnlyDomain = False

            Else
                If _currentStep = 2 And _hasDomainReports = True Then
                    objSearchInfo.LoadOnlyDomain = True
                End If
            End If
        Else
            objSearchInfo.IsDomainReport = _isDomainReport
            objSearchInfo.ReportName = ReportName
            objSearchInfo.ReportID = ReportFriendlyName
            objSearchInfo.LoadOnlyDomain = False

            ' Share mode limits the dialog to one server, no domain selection and user and group
            ' enumeration.
            If isshare Then

                objSearchInfo.AllowDomainSelection = False
                objSearchInfo.MaximumServerSelection = 1
                objSearchInfo.EnableApplyToOption = False
                objSearchInfo.EnumObjectType = "Reports-Enumeration-UserGroups"
                objSearchInfo.IsPermissionsReport = True
                objSearchInfo.Currentstep = _currentStep
                objSearchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExportActionUserAndGroupSelection
                objSearchInfo.ReportsTreeview = tvwReportTree

            ElseIf isPermissionSummary Then

                objSearchInfo.EnumObjectType = "Reports-Enumeration-Shares"
                objSearchInfo.EnableApplyToOption = False
                objSearchInfo.IsPermissionsReport = True
                objSearchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
                objSearchInfo.ReportsTreeview = tvwReportTree
            Else
                ' Plain server mode allows domain selection, and -1 lifts the server count limit.
                objSearchInfo.ReportsTreeview = tvwServerReports

                objSearchInfo.AllowDomainSelection = True
                objSearchInfo.MaximumServerSelection = -1
            End If
        End If

        My.Forms.EnterpriseForm.gobjReportInfo = objSearchInfo
        My.Forms.EnterpriseForm.ShowDialog()
        My.Forms.EnterpriseForm = Nothing
        objSearchInfo = Nothing
        If _isDomainReport Then
            If tvwDomainReports.SelectedNode IsNot Nothing Then
                OnDomainTreeNodeClick(tvwDomainReports, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwDomainReports.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
            End If
        ElseIf isshare Then
            LoadHostsIntoList(_txtAccountFilter, tvwReportTree.SelectedNode.Name, "Reports-Enumeration-UserGroups")
        ElseIf isPermissionSummary Then
            Me.Refresh()
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' The Enumerator database name depends on the back end: DbName for MDB,
            ' SingleSQLDbName otherwise. Report folders are loaded only when CheckReportStatus
            ' succeeds, but shared folders are always reloaded into lvwFolders.
            If CheckReportStatus(tvwReports.SelectedNode.Name, "Reports-Enumeration-Shares", IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))) Then
                LoadReportFolders(tvwReports.SelectedNode.Name)
            End If
            LoadSharedFolders(lvwFolders, tvwReports.SelectedNode.Name, CStr(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))), _folderCollection)
            UpdateControlStates()
            Cursor.Current = Cursors.Default
        Else
            If tvwServerReports.SelectedNode IsNot Nothing Then
                OnServerTreeNodeClick(tvwServerReports, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwServerReports.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
            End If
        End If

    End Sub


    ''' <summary>
    ''' Hands _scheduleInfo to the month picker and rebuilds the summary after it closes.
    ''' </summary>
    Private Sub OnMonthsClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMonths.Click
        My.Forms.MonthSelectionForm.m_TaskMonthsSel = _scheduleInfo
        My.Forms.MonthSelectionForm.ShowDialog()
        BuildScheduleSummary()
    End Sub

    ''' <summary>
    ''' Opens the password dialog for _scheduleInfo, placed near lblScheduledTask within the
    ''' schedule frame.
    ''' </summary>
    Private Sub OnPasswordClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSetpassword.Click
        My.Forms.frmPassword.m_TaskPWD = _scheduleInfo
        With My.Forms.frmPassword

            ' Positions are computed in twips and then converted back to pixels. At 96 DPI, 15
            ' twips is 1 pixel, so the +15 and +30 offsets move the dialog about 1 pixel down and
            ' 2 pixels right.
            .Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.Top) + (VB6.PixelsToTwipsY(Me.ClientRectangle.Height) - VB6.PixelsToTwipsY(fraScheduleSettings.Height)) + (VB6.PixelsToTwipsY((lblScheduledTask.Top)) - VB6.PixelsToTwipsY(lblScheduledTask.Height)) + 15)

            .Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Left) + VB6.PixelsToTwipsX(fraScheduleSettings.Left) + VB6.PixelsToTwipsX((lblScheduledTask.Left)) + 30)
            .ShowDialog()
        End With
        My.Forms.frmPassword = Nothing
        Me.Refresh()
    End Sub
#End Region

    Private Sub OnSettingChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DtpOnce.ValueChanged
        BuildScheduleSummary()
    End Sub

    Private Sub OnRefreshClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        BuildScheduleSummary()
    End Sub

    ''' <summary>
    ''' Fills cboPrinters from the installed printers and selects the first one. On Error Resume
    ''' Next lets a failing call skip ahead instead of raising.
    ''' </summary>
    Private Sub LoadPrinters()
        On Error Resume Next
        Dim value As Object

        cboPrinters.Items.Clear()

        For Each value In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            cboPrinters.Items.Add(value)
        Next value


        ' A non-zero item count counts as True. With no printers, the print checkbox, printer
        ' combo and label are disabled and greyed.
        If cboPrinters.Items.Count Then
            cboPrinters.SelectedIndex = 0
        Else
            ChkPrint.Enabled = False
            ChkPrint.BackColor = System.Drawing.SystemColors.Control
            cboPrinters.Enabled = False
            cboPrinters.BackColor = System.Drawing.SystemColors.Control
            lblPrinter.Enabled = False
        End If

        ' _defaultPrinter is the first name in the installed list, not a looked-up system default.
        If (System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count >= 1) Then
            _defaultPrinter = System.Drawing.Printing.PrinterSettings.InstalledPrinters.Item(0)
        End If

    End Sub

    ''' <summary>
    ''' Runs on every activation, but _hasRefreshed limits the repaint to the first time the form is
    ''' activated.
    ''' </summary>
    Private Sub OnFirstResize(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        If _hasRefreshed Then Exit Sub
        _hasRefreshed = True
        Me.Refresh()
    End Sub
End Class
End Namespace
