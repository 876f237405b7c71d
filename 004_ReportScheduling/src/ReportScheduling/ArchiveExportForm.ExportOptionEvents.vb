' Event handlers for a multi-step export wizard form. They react to report-category, export,
' print, folder and account controls by rebuilding the report tree, the schedule summary and the
' enabled state of dependent controls. The wizard position comes from _currentStep and
' _selectedReportIndex, which both the step label and the close-confirmation logic read. The print
' handler's _isCompressed flag lets other code suppress exactly one check-change reaction.
Option Strict Off
Option Explicit On

Namespace ReportScheduling
Partial Class ArchiveExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The controls are declared WithEvents so that the Handles clauses in this class can bind
    ''' handlers to their events.
    ''' </summary>
    Public WithEvents WeekIntervalUpDown As System.Windows.Forms.NumericUpDown
    Public WithEvents UDMin As System.Windows.Forms.NumericUpDown
    Public WithEvents UDDay As System.Windows.Forms.NumericUpDown
    Public WithEvents UDMonthDay As System.Windows.Forms.NumericUpDown
    Public WithEvents DtpOnce As System.Windows.Forms.DateTimePicker
    Public WithEvents dtpStartTime As System.Windows.Forms.DateTimePicker
    Public WithEvents grdDomains As System.Windows.Forms.DataGridView
    Friend WithEvents DomainNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DomainTypeColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents grdServers As System.Windows.Forms.DataGridView
    Friend WithEvents ServerNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ServerTypeColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents grdSummary As System.Windows.Forms.DataGridView
    Friend WithEvents SummaryReportColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SummaryExportColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents tvwReports As System.Windows.Forms.TreeView
    Friend WithEvents OptionsPanel As System.Windows.Forms.Panel
    Public WithEvents dgAccountList As System.Windows.Forms.DataGridView
    Friend WithEvents OptAllAccounts As System.Windows.Forms.RadioButton
    Friend WithEvents OptSelectedAccounts As System.Windows.Forms.RadioButton
    Friend WithEvents _cboAccountType As System.Windows.Forms.ComboBox
    Friend WithEvents _cmdAddAccount As System.Windows.Forms.Button
    Friend WithEvents _cmdRemoveAccount As System.Windows.Forms.Button
    Friend WithEvents _cmdSelectAll As System.Windows.Forms.Button
    Friend WithEvents _txtAccountFilter As System.Windows.Forms.TextBox
    Friend WithEvents _lblAccountFilter As System.Windows.Forms.Label
    Friend WithEvents _lblReportDetail As System.Windows.Forms.Label
    Friend WithEvents _rtbDescription As System.Windows.Forms.RichTextBox
    Friend WithEvents _cmdClearSelection As System.Windows.Forms.Button
    Friend WithEvents _cmdRunAudit As System.Windows.Forms.Button
    Friend WithEvents _chkIncludeInherited As System.Windows.Forms.CheckBox
    Friend WithEvents _cboDomainFilter As System.Windows.Forms.ComboBox
    Friend WithEvents _lblDomainFilter As System.Windows.Forms.Label
    Friend WithEvents _lblServerFilter As System.Windows.Forms.Label
    Friend WithEvents _chkHideSystem As System.Windows.Forms.CheckBox
    Public WithEvents OptExportType5 As System.Windows.Forms.RadioButton
    Public WithEvents OptExportType4 As System.Windows.Forms.RadioButton
    Public WithEvents OptExportType1 As System.Windows.Forms.RadioButton
    Public WithEvents OptExportType2 As System.Windows.Forms.RadioButton
    Public WithEvents OptExportType3 As System.Windows.Forms.RadioButton
    Public WithEvents ChkPrint As System.Windows.Forms.CheckBox
    Public WithEvents cboPrinters As System.Windows.Forms.ComboBox
    Public WithEvents lblPrinter As System.Windows.Forms.Label
    ''' <summary>
    ''' Declared WithEvents, so any Handles clause that names it receives the events the controller
    ''' raises.
    ''' </summary>
    Private WithEvents mobjProcessingDialog As ProgressDialogController


    ''' <summary>
    ''' Backed directly by the _lastErrorMessage field, so any code that writes that field also
    ''' changes the name that OnReportCategoryChanged tries to reselect.
    ''' </summary>
    Public Property SelectedBuiltinReportName() As String
        Get
            Return _lastErrorMessage
        End Get

        Set(value As String)
            _lastErrorMessage = value
        End Set
    End Property

    ''' <summary>
    ''' Setting ColumnCount to 0 first drops any existing columns, so calling this again still
    ''' leaves exactly four. WrapMode is set before the columns are created so the two-line Export
    ''' Folder header built with vbCrLf can wrap.
    ''' </summary>
    Private Sub PopulateSummaryColumns()
        With grdSummary
            .ColumnCount = 0
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            .ColumnCount = 4
            .Columns(0).HeaderText = "Report Name"
            .Columns(1).HeaderText = "Servers/Domains"
            .Columns(2).HeaderText = "Export As"
            .Columns(3).HeaderText = "Export Folder" & vbCrLf & "(Export Path\Task Name)"
        End With
    End Sub

    ''' <summary>
    ''' Both this handler and the week combo handler below rebuild the summary, so the summary
    ''' follows either schedule selector.
    ''' </summary>
    Private Sub OnWizardPageRefresh(sender As Object, e As System.EventArgs) Handles cboday.SelectedIndexChanged
        BuildScheduleSummary()
    End Sub

    Private Sub OnPageRefreshRequested(sender As Object, e As System.EventArgs) Handles WeekComboBox.SelectedIndexChanged
        BuildScheduleSummary()
    End Sub

    ''' <summary>
    ''' All three labels are blanked first, so a branch that sets only some of them leaves none
    ''' stale from the previous category.
    ''' </summary>
    Private Sub OnReportCategoryChanged(sender As Object, e As System.EventArgs) Handles cboReportCategory.SelectedIndexChanged
        Dim shtCategory As Short
        Dim hWnd As IntPtr
        lblAction.Text = ""
        lblDescription.Text = ""
        lblInfo.Text = ""
        ' The category is read from the item data stored with the selected combo entry, not from
        ' its text or its index.
        shtCategory = CShort(Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemData(cboReportCategory, cboReportCategory.SelectedIndex))
        If shtCategory = ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then
            ' The step label is built from _currentStep and _selectedReportIndex. For example, 2
            ' and 4 give "Step 2 of 4".
            lblInfo.Text = "Step " + CStr(_currentStep) + " of " + CStr(_selectedReportIndex)

            UpdateActionLabel()
            UpdateDescriptionLabel()
            LoadReportTree(shtCategory, True, "unchecked")
            ' Reselects the previously chosen report. Nodes.Find matches node keys (Name) and
            ' searches all child levels, and the first match wins.
            If Not mGlob.ISEmpty(SelectedBuiltinReportName) Then
                Dim nodes = tvwReports.Nodes.Find(SelectedBuiltinReportName, True)
                If nodes.Length > 0 Then tvwReports.SelectedNode = nodes(0)
            End If
            tvwReports.HideSelection = True
        ElseIf shtCategory = ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
            lblInfo.Text = "Step " + CStr(_currentStep) + " of " + CStr(_selectedReportIndex)

            UpdateActionLabel2()

            UpdateDescriptionLabel2()
            LoadReportTree(shtCategory, False, "Report")
            tvwReports.HideSelection = False
        Else
            lblAction.Text = Nothing
            lblDescription.Text = "Note: The reports have been categorized based on the steps that the wizard follows for certain reports. Reports for which the " & _
                                  "steps are similar have been grouped together."
            lblInfo.Text = SelectCategoryHint
            cmdNext.Enabled = False
            ' mGlob.LockWindowUpdate is called with the tree's handle before the nodes are cleared
            ' and with 0 afterwards, bracketing the rebuild into a single placeholder node.
            hWnd = tvwReports.Handle
            mGlob.LockWindowUpdate(hWnd.ToInt32)
            tvwReports.Nodes.Clear()
            tvwReports.Nodes.Add("No report category selected")
            mGlob.LockWindowUpdate(0)
        End If
        ' Back is disabled for every category. RefreshNextButton runs last, so it can override the
        ' Next state set in the branch above.
        cmdBack.Enabled = False
        RefreshNextButton()
    End Sub

    Private Sub OnExportCheckChanged(sender As Object, e As System.EventArgs) Handles ChkExport.CheckStateChanged
        Dim bEnabled As Boolean
        ' Closes any tooltip showing over the description box before the dependent controls change
        ' state.
        If ToolTip1.Active Then ToolTip1.Hide(_rtbDescription)
        bEnabled = (ChkExport.CheckState = System.Windows.Forms.CheckState.Checked)
        lblExportPath.Enabled = bEnabled
        lblExportType.Enabled = bEnabled
        CmdBrowse.Enabled = bEnabled
        txtExportPath.Enabled = bEnabled
        ' The text box background switches between the Window and Control system colours to match
        ' its enabled state. IIf evaluates both colour conversions every time.
        txtExportPath.BackColor = ColorTranslator.FromOle(CInt(IIf(bEnabled, ColorTranslator.ToOle(SystemColors.Window), ColorTranslator.ToOle(SystemColors.Control))))
        OptExportType0.Enabled = bEnabled
    End Sub

    Private Sub OnPrintCheckChanged(sender As Object, e As System.EventArgs) Handles ChkPrint.CheckStateChanged
        Dim bEnabled As Boolean

        ' When _isCompressed is set, this one check-state change is ignored and the flag is
        ' cleared, so the next change is handled normally.
        If _isCompressed Then
            _isCompressed = False
            Exit Sub
        End If
        If ToolTip1.Active Then ToolTip1.Hide(_rtbDescription)
        bEnabled = (ChkPrint.CheckState = System.Windows.Forms.CheckState.Checked)
        lblPrinter.Enabled = bEnabled
        cboPrinters.Enabled = bEnabled
        cboPrinters.BackColor = ColorTranslator.FromOle(CInt(IIf(bEnabled, ColorTranslator.ToOle(SystemColors.Window), ColorTranslator.ToOle(SystemColors.Control))))

    End Sub

    Private Sub OnSelectAllFoldersChanged(sender As Object, e As System.EventArgs) Handles chkSelectAllFolders.CheckStateChanged
        ' The folder list's check state follows the select-all box: Checked selects every item and
        ' any other state clears them.
        DomainTreeHelpers.ModifyListItemCheckState(lvwFolders, chkSelectAllFolders.CheckState = System.Windows.Forms.CheckState.Checked)
    End Sub

    Private Sub OnBrowseExportPath(sender As Object, e As System.EventArgs) Handles CmdBrowse.Click
        ' If the dialog call raises an error, strPath stays empty and the existing export path is
        ' kept.
        On Error Resume Next
        Dim strPath As String = ""
        strPath = mGlob.ActivateDlg(Me.Handle.ToInt32)
        If strPath <> "" Then txtExportPath.Text = strPath
    End Sub

    Private Sub SelectAllFolders()
        DomainTreeHelpers.ModifyListItemCheckState(lvwFolders, 1)
    End Sub

    Private Sub OnAddAccountClicked(sender As Object, e As System.EventArgs) Handles cmdShowAccounts.Click
        ' All three account-type boxes must be unchecked to block loading. A single checked type
        ' is enough to proceed.
        If chkUser.CheckState = System.Windows.Forms.CheckState.Unchecked And chkGlobalGroup.CheckState = System.Windows.Forms.CheckState.Unchecked And chkLocalGroup.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            MsgBox("Select an account type", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Sub
        End If
        ' Uses the Name key of the report node currently selected in tvwReports, so a node must be
        ' selected when the button is clicked.
        LoadAccountsForReport(lvwAccountsList, tvwReports.SelectedNode.Name, StartupHelpers.GObj_DataHandler.DbName("Enumerator"))


        ' Selects the first loaded account so the list always has a current item when it is not
        ' empty.
        If lvwAccountsList.Items.Count > 0 Then
            lvwAccountsList.Items.Item(0).Selected = True
        End If
    End Sub

    Private Sub OnFormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim bCheck As Boolean
        ' The starting value is taken from e.Cancel, so a cancellation requested earlier in the
        ' closing sequence is kept unless this handler sets it.
        Dim bCancel As Boolean = e.Cancel
        Dim iResponse As MsgBoxResult
        Dim sMsg As String
        ' With Resume Next, an error on any line moves to the next one, so the final assignment to
        ' e.Cancel still runs.
        On Error Resume Next
        bCheck = False
        iResponse = MsgBoxResult.Yes
        If Not _isFinishAllowed Then
            sMsg = "Are you sure you want to close the Power Export Wizard?"
            ' The close is confirmed only on steps 2 through _selectedReportIndex, or on step 1.
            ' For example, step 3 of 5 prompts, while step 0 or step 6 of 5 closes silently.
            If _currentStep >= 2 And _currentStep <= _selectedReportIndex Then
                bCheck = True
            ElseIf _currentStep = 1 Then
                bCheck = True
                If gTaskSettings.Mode = "Create" Then
                    ' On step 1 in Create mode with an empty domain tree, no prompt is shown, so
                    ' the form closes without asking.
                    If tvwDomainReports.Nodes.Count = 0 Then
                        bCheck = False
                    End If
                End If
            End If

            If bCheck Then
                ' DefaultButton2 makes No the default, so pressing Enter cancels the close.
                ' Answering Yes clears gTaskSettings.IsDirty before closing.
                iResponse = MsgBox(sMsg, MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "NTFS Security Manager")
                If iResponse = MsgBoxResult.Yes Then
                    gTaskSettings.IsDirty = False
                Else
                    bCancel = True
                End If
            End If
        End If
        e.Cancel = bCancel
    End Sub

    ''' <summary>
    ''' Clicking the label flips the checkbox between Checked and Unchecked. An Indeterminate state
    ''' becomes Checked.
    ''' </summary>
    Private Sub OnHideIdenticalToggled(sender As Object, e As System.EventArgs) Handles lblHideIdenticalPerm.Click

        If chkHideIdenticalPermissions.CheckState = CheckState.Checked Then
            chkHideIdenticalPermissions.CheckState = CheckState.Unchecked
        Else
            chkHideIdenticalPermissions.CheckState = CheckState.Checked
        End If


    End Sub
End Class
End Namespace
