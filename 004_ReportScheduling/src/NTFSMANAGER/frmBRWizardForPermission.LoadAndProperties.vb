' Prepares and drives the opening of the built-in report wizard. On Load, InitializeWizard checks
' the report and enumerator tables, works out how many steps the chosen report needs from the
' number in its key, sets up the tree and list views, and shows either the report tree or the
' folder or account frame. _reportSelection must be set through BRSelectionInfoObject before the
' form loads, because Load reads its key and category. When IsInputFromActionPane is True, report
' selection is skipped by calling GoToNextStep at once. _currentStep drives the banner and title
' text, and mGlob.IsInputAlreadyGiven is set on activation and cleared on close.
Imports NTFSManagerAnalyser
Imports NTFSManagerCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Namespace NTFSMANAGER
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form

    Friend WithEvents HelpToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents NavigateButton As System.Windows.Forms.Button
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents EnumerateToolButton As System.Windows.Forms.ToolStripButton
    Public WithEvents chkIncludeSID As System.Windows.Forms.CheckBox
    Public WithEvents chkIncludeMembership As System.Windows.Forms.CheckBox
    Friend WithEvents RefreshButton2 As System.Windows.Forms.Button
    Public WithEvents img16by16 As System.Windows.Forms.ImageList
    Friend WithEvents BannerLabel As System.Windows.Forms.Label
    Friend WithEvents ProfileComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents SelectionGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents PathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ShowFoldersButton As System.Windows.Forms.Button
    Friend WithEvents ServerLabel As System.Windows.Forms.Label
    Friend WithEvents AccountProfileComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents ViewPermissionsButton As System.Windows.Forms.Button
    Friend WithEvents ExportButton As System.Windows.Forms.Button
    Friend WithEvents StatusToolTip As System.Windows.Forms.ToolTip

    Private WithEvents mobjProcessingDialog As ReportScheduling.ProgressDialogController

    ''' <summary>
    ''' Exposes _pendingCount as is, with no range check.
    ''' </summary>
    Public Property DCOption() As Integer
        Get
            Return _pendingCount
        End Get
        Set(ByVal value As Integer)
            _pendingCount = value
        End Set
    End Property
    Public Property SelectedDC() As Dictionary(Of String, String)
        Get
            Return _accountProfiles
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _accountProfiles = value
        End Set
    End Property
    Public Property SelectedWk() As Dictionary(Of String, String)
        Get
            Return _folderProfiles
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _folderProfiles = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only; InitializeWizard, ValidateInputState, UpdateBannerForStep and ConfirmClose all
    ''' read the stored object, so it has to be assigned before the form is shown.
    ''' </summary>
    Public WriteOnly Property BRSelectionInfoObject() As BuiltinReportSelectionInfo
        Set(ByVal value As BuiltinReportSelectionInfo)
            _reportSelection = value
        End Set
    End Property
    ''' <summary>
    ''' Stored in _isServerMode. It selects the action-pane path or the report-tree path in
    ''' InitializeWizard and gates the check in ValidateInputState.
    ''' </summary>
    Public Property IsInputFromActionPane() As Boolean
        Get
            Return _isServerMode
        End Get
        Set(ByVal value As Boolean)
            _isServerMode = value
        End Set
    End Property
    ''' <summary>
    ''' The setter runs CBool on the value, so "True", "False" or any number works (nonzero gives
    ''' True), and a non-convertible value throws InvalidCastException. The getter hands back the
    ''' stored Boolean boxed as Object.
    ''' </summary>
    Public Property IsInputFromProgram() As Object
        Get
            Return _isShowingAccounts
        End Get
        Set(ByVal value As Object)
            _isShowingAccounts = CBool(value)
        End Set
    End Property

    ''' <summary>
    ''' Runs on every activation, but sets the flag at most once per open form: only for reports
    ''' other than 222–225, only from the action pane, only while visible on step 2 with an empty
    ''' folder list. ResetInputFlagOnClose clears it again.
    ''' </summary>
    Private Sub ValidateInputState(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        If Not _reportSelection.ReportKey = "Report222" And Not _reportSelection.ReportKey = "Report223" And Not _reportSelection.ReportKey = "Report224" And Not _reportSelection.ReportKey = "Report225" Then
            If Not mGlob.IsInputAlreadyGiven Then
                If IsInputFromActionPane = True Then
                    If Me.Visible = True Then
                        ' From here on, any error in the remaining checks is skipped instead of
                        ' raised out of the Activated handler.
                        On Error Resume Next
                        If _currentStep = 2 Then
                            Dim dc As New Object
                            If lvwFolders.Items.Count = 0 Then
                                mGlob.IsInputAlreadyGiven = True
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Clears the global flag so the next opening of the wizard runs the Activated check afresh.
    ''' </summary>
    Private Sub ResetInputFlagOnClose(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        mGlob.IsInputAlreadyGiven = False
    End Sub

    Private Sub HandleFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    ''' <summary>
    ''' Order matters here. Counters and _currentStep must be set before UpdateBannerForStep runs.
    ''' The tables must be checked before the views are filled. GoToNextStep runs only after the
    ''' frames and profile combos are ready.
    ''' </summary>
    Private Sub InitializeWizard(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        tvwBuiltinReport.ImageList = MainForm.ImgListTvw
        ' Only the MDB back end with browser-service enumeration passes these two server-list
        ' tables to mGlob.Zap. With SQL or Active Directory they are left alone.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                mGlob.Zap("tblDomains", CurrentPath("NTFSManagerMain.lst", True), "")
                mGlob.Zap("tblServers", CurrentPath("NTFSManagerMain.lst", True), "")
            End If
        End If
        ' Cleared first so that HasPrinter alone decides the final value.
        _isSearching = False
        HasPrinter()
        _folderIndex = 0
        _sortColumn = 0
        _domainIndex = 0
        ' _currentStep and the default of 2 steps must be set before the banner is updated, because
        ' UpdateBannerForStep reads _currentStep.
        _currentStep = 1
        _totalSteps = 2
        _isBuildingReport = False

        ' The Reports tables are checked for whichever back end is active. Any other
        ' DatabaseOption value skips the check.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            StartupHelpers.GObj_DataHandler.CheckDb("Reports")
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Reports")
        End If

        If IsInputFromActionPane = True Then
            Dim icount As Integer
            ' The key is expected as "Report" followed by digits. "Report223" becomes 223 through
            ' implicit conversion. An empty key leaves icount at 0, which gives 2 steps.
            If _reportSelection.ReportKey <> "" Then
                icount = Replace(_reportSelection.ReportKey, "Report", "")
            End If

            ' Key numbers map to step counts: below 100 gives 2; 101–199 gives 3; 201–220 gives 2;
            ' 221–299 gives 3. Exactly 100, 200 and anything from 300 up fall to the Else branch
            ' and get 2. Example: Report223 gives 3 steps, and Report210 gives 2.
            If icount < 100 Then
                _totalSteps = 2
            ElseIf icount > 100 And icount < 200 Then
                _totalSteps = 3
            ElseIf icount > 200 And icount < 300 Then
                If icount > 220 Then
                    _totalSteps = 3
                Else
                    _totalSteps = 2
                End If
            Else
                _totalSteps = 2
            End If
            ' With _currentStep still 1, UpdateBannerForStep then sets lblBanner to the step-1
            ' caption.
            lblBanner.Text = "Step " & _currentStep & " of " & _totalSteps
            UpdateBannerForStep()

        Else
            ' Off the action pane, the step count stays at the default of 2 set above.
            lblInfo.Text = "Step " & _currentStep & " of " & _totalSteps
            UpdateBannerForStep()
        End If

        ' cmdOK serves as Back and cmdCancel as Next. Both start disabled, and the step handlers
        ' enable them later.
        cmdOK.Text = "&Back"
        cmdCancel.Text = "&Next"
        cmdOK.Enabled = False
        cmdCancel.Enabled = False

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
        End If
        tvwUserListServers.HideSelection = False
        chkUser.CheckState = System.Windows.Forms.CheckState.Checked
        chkLocalGroup.CheckState = System.Windows.Forms.CheckState.Checked
        chkGlobalGroup.CheckState = System.Windows.Forms.CheckState.Checked

        ' The saved ReuseEnumeration setting seeds this check box at every load.
        HideInheritedCheckBox.Checked = My.Settings.ReuseEnumeration

        ' The folder list view is cleared and given its three columns before any frame is shown or
        ' GoToNextStep can add rows.
        ConfigureFolderListView(lvwFolders)
        ConfigureAccountListViews()
        PopulateServerTree(tvwSelected)
        cmdAddFolder.Enabled = False
        _currentDomain = "."

        If IsInputFromActionPane = True Then
            fraReportSelection.Visible = False
            frUserListServerSelection.Visible = False
            frSelectAccounts.Visible = False
            frShareListServerSelection.Visible = False
            ' Reports 222–225 start on account selection; every other action-pane report starts on
            ' the folder frame. ValidateInputState excludes the same four keys.
            If _reportSelection.ReportKey = "Report222" Or _
            _reportSelection.ReportKey = "Report223" Or _
            _reportSelection.ReportKey = "Report224" Or _
            _reportSelection.ReportKey = "Report225" Then

                frSelectAccounts.Visible = True
                frSelectAccounts.BringToFront()
            Else

                frFolders.Visible = True
                frFolders.BringToFront()
            End If
            Me.Text = "Built-in Report Wizard (" & _reportSelection.ReportName & ")"
            DomainTreeHelpers.LoadSavedProfiles(ServerComboBox)
            DomainTreeHelpers.LoadSavedAccountProfiles(AccountProfileComboBox)
            ' GoToNextStep is called as if Next had been clicked, moving past report selection.
            ' Any error it raises is suppressed for the rest of this procedure, including the
            ' toolbar and cursor steps below.
            On Error Resume Next
            GoToNextStep(cmdCancel, New System.EventArgs())
        Else
            fraReportSelection.Visible = True
            fraReportSelection.BringToFront()
            frUserListServerSelection.Visible = False

            frShareListServerSelection.Visible = False
            frFolders.Visible = False
            ' The tree is rooted at the category from _reportSelection, so ReportCategory must be
            ' set even when no report has been chosen yet.
            LoadReportTree(_reportSelection.ReportCategory)
            tvwBuiltinReport.ExpandAll()
            ' Nodes(0) is the category node just added, and the ExpandAll call above makes its
            ' reports visible.
            tvwBuiltinReport.SelectedNode = tvwBuiltinReport.Nodes(0)
            UpdateBannerForStep()
            DomainTreeHelpers.LoadSavedProfiles(ServerComboBox)
            DomainTreeHelpers.LoadSavedAccountProfiles(ReportComboBox)
            DomainTreeHelpers.LoadSavedAccountProfiles(AccountProfileComboBox)
        End If

        ' The enumerate toolbar button appears only in Active Directory mode with the group option
        ' checked. It is re-evaluated only here on load.
        If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory And GroupRadioButton.Checked Then
            EnumerateToolButton.Visible = True
        Else
            EnumerateToolButton.Visible = False
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        ' An empty folder list leaves Show Folders disabled. On the action-pane path, GoToNextStep
        ' may already have added rows by this point.
        ShowFoldersButton.Enabled = (lvwFolders.Items.Count > 0)

    End Sub
    ''' <summary>
    ''' _isSearching becomes True when at least one printer is installed and stays False when there
    ''' are none. Errors while reading the printer list are suppressed.
    ''' </summary>
    Public Sub HasPrinter()
        On Error Resume Next
        Dim printer As Object
        For Each printer In Drawing.Printing.PrinterSettings.InstalledPrinters
            _isSearching = True
        Next
    End Sub

    ''' <summary>
    ''' Fills tvwBuiltinReport with one category node and a child node for each report title, and
    ''' tags each child with its description.
    ''' </summary>
    Private Sub LoadReportTree(ByVal ReportCategory As String)
        Dim report As Short
        Dim objReports As New Reports
        objReports.GObj_DataHandler = StartupHelpers.GObj_DataHandler

        Dim ArrstrReportKeys() As String

        Dim strReportkey As String
        Dim str As String
        Dim ReportTitles As Object

        ' The root node is added with an empty key, and the category is used as text, image key
        ' and selected-image key.
        Dim nod As TreeNode = tvwBuiltinReport.Nodes.Add("", ReportCategory, ReportCategory, ReportCategory)
        ' Set on the shared data handler, the same one objReports was given, before
        ' GetReportTitles is called.
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & ReportCategory

        ReportTitles = objReports.GetReportTitles

        Dim lvwTreeItem As TreeNode

        ' Covers the full index range of ReportTitles, so an empty array with UBound -1 adds no
        ' children.
        For report = 0 To UBound(ReportTitles)

            ' Each title is "caption;key". For "Share List;Report201" the caption is "Share List"
            ' and the key is "Report201". A title without ";" gives Mid a length of -1, which
            ' throws.
            str = Mid(CType(ReportTitles(report), String), 1, InStr(CType(ReportTitles(report), String), ";") - 1)
            strReportkey = Mid(ReportTitles(report), InStr(ReportTitles(report), ";") + 1)
            lvwTreeItem = nod.Nodes.Add(strReportkey, str, "Report", "Report")
            ' The description is kept in Tag so the report tree can show it for the selected node
            ' without another lookup.
            lvwTreeItem.Tag = objReports.GetReportDescription(strReportkey)
        Next
        objReports = Nothing
        ReportTitles = Nothing
        ArrstrReportKeys = Nothing

    End Sub
    ''' <summary>
    ''' Sets the banner and title for _currentStep using the key number, which is parsed only after
    ''' step 1. At step 1 itemp stays 0, so only the step-1 branch does anything.
    ''' </summary>
    Private Sub UpdateBannerForStep()

        Dim itemp As Short
        Dim strreportkey As String
        If _currentStep > 1 Then
            strreportkey = _reportSelection.ReportKey
            itemp = Replace(strreportkey, "Report", "")
        End If

        If _currentStep = 1 Then

            lblBanner.Text = ":  Select Report"
            TitleLabel.Text = "Select a report from the available Built-in Reports."
        ElseIf _currentStep = 2 Then
            ' After step 1, only keys 201–299 change the text. Keys 221–299 get the account prompt
            ' at step 2 and folder prompts at steps 3–5. Keys 201–220 get the server prompt at
            ' step 2 and the folder prompt at step 3. Outside this range the previous text stays.
            If itemp > 200 And itemp < 300 Then
                If itemp > 220 Then
                    lblBanner.Text = ":  Select User/Group Account(s)"
                    TitleLabel.Text = "Select user and/or group accounts for which you would like to view the permissions on files/folders."
                Else
                    lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                    TitleLabel.Text = _folderEntryHint


                End If
            End If
        ElseIf _currentStep = 3 Then

            If itemp > 200 And itemp < 300 Then
                If itemp > 220 Then
                    lblBanner.Text = ": Select Shared Folder(s)"
                    TitleLabel.Text = _folderEntryHint


                Else
                    lblBanner.Text = ": Select Shared Folder(s)"
                    TitleLabel.Text = _folderEntryHint


                End If
            End If
        ElseIf _currentStep = 4 Then
            If itemp > 200 And itemp < 300 Then
                If itemp > 220 Then
                    lblBanner.Text = ":  Select Shared Folder(s)"
                    TitleLabel.Text = _folderEntryHint


                End If
            End If
        ElseIf _currentStep = 5 Then
            If itemp > 200 And itemp < 300 Then
                If itemp > 220 Then
                    lblBanner.Text = ":  Select Shared Folder(s)"
                    TitleLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Works like UpdateBannerForStep but follows a longer order for keys 221–299: server for
    ''' accounts at step 2, accounts at 3, servers for shares at 4, shared folders at 5. Keys
    ''' 201–220 get server at 2 and folders at 3.
    ''' </summary>
    Private Sub UpdateStepPrompts()
        Dim itemp As Short
        Dim strreportkey As String
        If _currentStep > 1 Then
            strreportkey = _reportSelection.ReportKey
            itemp = Replace(strreportkey, "Report", "")
        End If

        If _currentStep = 1 Then
            lblBanner.Text = ":  Select Report"
            TitleLabel.Text = "Select a report from the available Built-in Reports."
        ElseIf _currentStep = 2 Then
            If itemp > 200 And itemp < 300 Then
                If itemp > 220 Then
                    lblBanner.Text = ":  Select a server  to view users and groups"
                    TitleLabel.Text = "Select a server, to retrieve available users and groups from."
                Else
                    lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                    TitleLabel.Text = "Select a server, to retrieve available Shared Folders-list from."

                End If
            End If
        ElseIf _currentStep = 3 Then
            If itemp > 200 And itemp < 300 Then
                If itemp > 220 Then
                    lblBanner.Text = ":  Select User/Group Account(s)"
                    TitleLabel.Text = "Select user and/or group accounts for which you would like to view the permissions on files/folders."
                Else
                    lblBanner.Text = ": Select Shared Folder(s)"
                    TitleLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."

                End If
            End If
        ElseIf _currentStep = 4 Then
            If itemp > 200 And itemp < 300 Then
                If itemp > 220 Then
                    lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                    TitleLabel.Text = "Select one or more servers to retrieve available shares."

                End If
            End If
        ElseIf _currentStep = 5 Then
            If itemp > 200 And itemp < 300 Then
                If itemp > 220 Then
                    lblBanner.Text = ":  Select Shared Folder(s)"
                    TitleLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clears both items and columns before adding them, so calling it again rebuilds the view
    ''' instead of adding more columns.
    ''' </summary>
    Private Sub ConfigureFolderListView(ByRef lvwObject As ListView)

        lvwObject.Refresh()
        lvwObject.Sorting = SortOrder.Ascending
        lvwObject.Sort()
        lvwObject.LabelEdit = False
        lvwObject.FullRowSelect = True
        lvwObject.HideSelection = False
        lvwObject.View = View.Details
        lvwObject.Items.Clear()
        lvwObject.Columns.Clear()
        lvwObject.Columns.Add("Folder Path")
        lvwObject.Columns.Add("Include sub-folders")
        lvwObject.Columns.Add("Folder level")
        ' Each width converts the control width to twips, scales it, and converts back. Columns
        ' take 60%, 20% and 20%, so a 500-pixel view gives about 300, 100 and 100 pixels.
        lvwObject.Columns(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwObject.Width) * 0.6)
        lvwObject.Columns(1).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwObject.Width) * 0.2)
        lvwObject.Columns(2).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwObject.Width) * 0.2)
    End Sub
    ''' <summary>
    ''' Unlike ConfigureFolderListView, this does not clear existing columns, so each call appends
    ''' another Name/Type pair to both views. Widths are split 60/40 of each control's width.
    ''' </summary>
    Private Sub ConfigureAccountListViews()


        lvwAccountsList.HideSelection = False
        lvwAccountsList.Sorting = SortOrder.Ascending
        lvwAccountsList.Sort()
        lvwAccountsList.LabelEdit = False
        lvwAccountsList.View = View.Details
        lvwAccountsList.FullRowSelect = True
        lvwAccountsList.Columns.Add("Account Name")
        lvwAccountsList.Columns.Add("Account Type")
        lvwAccountsList.Columns(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwAccountsList.Width) * 0.6)
        lvwAccountsList.Columns(1).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwAccountsList.Width) * 0.4)
        lvwSelectedAccounts.Sorting = SortOrder.Ascending
        lvwSelectedAccounts.Sort()
        lvwSelectedAccounts.HideSelection = False
        lvwSelectedAccounts.LabelEdit = False
        lvwSelectedAccounts.FullRowSelect = True
        lvwSelectedAccounts.View = View.Details
        lvwSelectedAccounts.Columns.Add("Account Name")
        lvwSelectedAccounts.Columns.Add("Account Type")
        lvwSelectedAccounts.Columns(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.6)
        lvwSelectedAccounts.Columns(1).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.4)
    End Sub

    ''' <summary>
    ''' Before step 2 the form closes without a prompt. Later, answering No returns before the
    ''' permission-report reset below.
    ''' </summary>
    Private Sub ConfirmClose(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        If _currentStep < 2 Then
            Me.Close()
        Else
            If MsgBox("Are you sure you want to close the Built-in Reports Wizard?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "NTFS Security Manager") = MsgBoxResult.Yes Then
                Me.Close()
            Else
                Exit Sub
            End If
        End If
        ' The reset runs after Close, and only for permission reports, keyed by the report's key.
        If _reportSelection.IspermissionReport Then
            DomainTreeHelpers.ResetPermissionreportScanprofileSettings(_reportSelection.ReportKey)
            DomainTreeHelpers.ResetPermissionreportServerSettings(_reportSelection.ReportKey)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the tree with just two root nodes, keyed and labelled "shares" and "dc".
    ''' </summary>
    Private Sub PopulateServerTree(ByRef tvwObject As TreeView)
        tvwObject.Nodes.Clear()
        tvwObject.Nodes.Add("shares", "shares")
        tvwObject.Nodes.Add("dc", "dc")
    End Sub
End Class
End Namespace
