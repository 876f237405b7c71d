' Handles loading, the public properties and step navigation for a multi-step Power Search wizard
' form, which collects folder and file UNC paths and search options for a saved search. Callers
' set up the form through pass-through properties and the write-only BRSelectionInfoObject before
' showing it. Load then makes sure the Enumerator and Power Search tables exist for the MDB or SQL
' back end, builds the list columns, and starts at step 1 of a range capped at 4, held in
' _currentStep2 and _currentStep. The Next button checks the current step, raises _currentStep2 up
' to _currentStep and calls ToggleFrames. The banner methods turn the step number and the numeric
' part of the report key into banner and help text. The global mGlob.IsInputAlreadyGiven is set
' while the form is active and cleared when it closes.
Imports NTFSManagerCommon
Imports NTFSManagerCommon.mGlob
Imports NTFSMANAGER.ReportScheduling
Imports Pelvera.Windows.Application.UI
Imports Pelvera.Windows.Application
Imports Microsoft.VisualBasic.Compatibility.VB6

Namespace NTFSMANAGER
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each property below reads and writes a backing field whose name does not match the property
    ''' name, so always follow the field rather than the property name. DCOption stores its value in
    ''' _selectedIndex.
    ''' </summary>
    Public Property DCOption() As Integer
        Get
            Return _selectedIndex
        End Get
        Set(ByVal value As Integer)
            _selectedIndex = value
        End Set
    End Property

    ''' <summary>
    ''' SelectedDC returns the same dictionary instance held in _accountDisplayNames, so changes a
    ''' caller makes to it are seen by the form.
    ''' </summary>
    Public Property SelectedDC() As Dictionary(Of String, String)
        Get
            Return _accountDisplayNames
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _accountDisplayNames = value
        End Set
    End Property

    ''' <summary>
    ''' SelectedWk is backed by _accountSettingsByName and shares the caller's dictionary instance
    ''' in the same way.
    ''' </summary>
    Public Property SelectedWk() As Dictionary(Of String, String)
        Get
            Return _accountSettingsByName
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _accountSettingsByName = value
        End Set
    End Property

    ''' <summary>
    ''' Keyed by Integer, unlike SelectedDC and SelectedWk; backed by _levelSettingsById.
    ''' </summary>
    Public Property SelectedServerUserEnumMode() As Dictionary(Of Integer, String)
        Get
            Return _levelSettingsById
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            _levelSettingsById = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _folderNamesById, also keyed by Integer.
    ''' </summary>
    Public Property SelectedUserEnumMode() As Dictionary(Of Integer, String)
        Get
            Return _folderNamesById
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            _folderNamesById = value
        End Set
    End Property

    ''' <summary>
    ''' IsUser reads and writes _isFolderListDirty, not a field named after users.
    ''' </summary>
    Public Property IsUser() As Boolean
        Get
            Return _isFolderListDirty
        End Get
        Set(ByVal value As Boolean)
            _isFolderListDirty = value
        End Set
    End Property

    ''' <summary>
    ''' IsLocalGroup reads and writes _isAccountListDirty.
    ''' </summary>
    Public Property IsLocalGroup() As Boolean
        Get
            Return _isAccountListDirty
        End Get
        Set(ByVal value As Boolean)
            _isAccountListDirty = value
        End Set
    End Property

    Public Property IsGlobalGroup() As Boolean
        Get
            Return _isGlobalGroup
        End Get
        Set(ByVal value As Boolean)
            _isGlobalGroup = value
        End Set
    End Property

    Public Property BasicPermissions() As List(Of String)
        Get
            Return _basicPermissions
        End Get
        Set(ByVal value As List(Of String))
            _basicPermissions = value
        End Set
    End Property

    Public Property CommonPermissions() As List(Of String)
        Get
            Return _commonPermissions
        End Get
        Set(ByVal value As List(Of String))
            _commonPermissions = value
        End Set
    End Property

    Public Property AdvancedPermissions() As List(Of String)
        Get
            Return _advancedPermissions
        End Get
        Set(ByVal value As List(Of String))
            _advancedPermissions = value
        End Set
    End Property

    ''' <summary>
    ''' SearchReportName is stored in _searchKeyword. When IsSearchLoaded is True, Load uses it for
    ''' the title and to load the existing search.
    ''' </summary>
    Public Property SearchReportName() As String
        Get
            Return _searchKeyword
        End Get
        Set(ByVal value As String)
            _searchKeyword = value
        End Set
    End Property

    ''' <summary>
    ''' Callers set this before the form loads. Load picks between new-search defaults and
    ''' LoadExistingSearch based on it, and the Next button uses it to choose the name check on step
    ''' 4.
    ''' </summary>
    Public Property IsSearchLoaded() As Boolean
        Get
            Return _isSearchLoaded
        End Get
        Set(ByVal value As Boolean)
            _isSearchLoaded = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _lastDomainName. Load overwrites it with a timestamp-based name, so any value set
    ''' before loading is replaced.
    ''' </summary>
    Public Property TempReportName() As String
        Get
            Return _lastDomainName
        End Get
        Set(ByVal value As String)
            _lastDomainName = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only. Load, the activation handler and the closing handler all read members of
    ''' _builtinReportSelection, so callers must assign it before the form is shown.
    ''' </summary>
    Public WriteOnly Property BRSelectionInfoObject() As BuiltinReportSelectionInfo
        Set(ByVal Value As BuiltinReportSelectionInfo)
            _builtinReportSelection = Value

        End Set

    End Property

    Public Property IsInputFromActionPane() As Boolean
        Get
            Return _isInputFromActionPane
        End Get
        Set(ByVal value As Boolean)
            _isInputFromActionPane = value
        End Set
    End Property

    ''' <summary>
    ''' Declared without an As clause, so the property and its value are typed Object. The value
    ''' goes to _hasUnsavedChanges.
    ''' </summary>
    Public Property IsInputFromProgram()
        Get
            Return _hasUnsavedChanges
        End Get
        Set(ByVal value)
            _hasUnsavedChanges = value
        End Set
    End Property

    ''' <summary>
    ''' Runs on every activation of the form, not just the first. It marks the global input flag
    ''' only for a new search of this report on step 1 whose folder list is still empty.
    ''' </summary>
    Private Sub OnFormShown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' ReportKey is set to REPORT_ID during Load, so this test passes once Load has run. It
        ' fails for edits of a loaded search.
        If _builtinReportSelection.ReportKey = REPORT_ID And IsSearchLoaded = False Then
            ' Once the flag is set, later activations skip the rest until OnFormClosed clears it.
            If mGlob.IsInputAlreadyGiven = False Then


                If Me.Visible = True Then
                    ' Errors from this point on are ignored. The report-key test above runs before
                    ' this statement and is not covered by it.
                    On Error Resume Next

                    If _currentStep2 = 1 Then
                        Dim Msg As New Object
                        ' With step 1 showing and no folders added yet, the global flag records
                        ' that the wizard is waiting for input.
                        If lvwFolders.Items.Count = 0 Then
                            mGlob.IsInputAlreadyGiven = True
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub OnFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Clears the global flag so the next time a wizard opens, its activation check starts
        ' fresh.
        mGlob.IsInputAlreadyGiven = False
    End Sub

    Private Sub OnFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The confirmation is shown only when IsDialogCancelled is already True, which the Close
        ' button sets before calling Close.
        If _builtinReportSelection.IsDialogCancelled = True Then
            Dim res As DialogResult
            res = MessageBox.Show("Are you sure you want to close the Power Search Wizard?", "NTFS Security Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If res = Windows.Forms.DialogResult.No Then
                ' Answering No keeps the form open. The cancelled flag stays True, so a later
                ' close attempt asks again.
                e.Cancel = True
                _builtinReportSelection.IsDialogCancelled = True
                Me.DialogResult = DialogResult.Cancel
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs once when the form loads. Every step is inside one Try, so the first failure (for
    ''' example, a report key that does not convert to a number) skips all remaining setup and is
    ''' only written to the log.
    ''' </summary>
    Public Sub frmBRWizardForPermission_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim bResult As Boolean
        Dim DBName = String.Empty

        Try

            ' Add stays disabled until other code re-enables it, so a path cannot be added before
            ' the form is set up.
            cmdAddFolder.Enabled = False
            'Create an enumerator table if it does not exist.

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' The table check depends on the back end. When BackEndDatabase is neither MDB nor
                ' SQL, neither check runs.
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            ' Setting ReportKey here is what lets OnFormShown's comparison with REPORT_ID succeed.
            _builtinReportSelection.ReportKey = REPORT_ID

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Power Search")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Power Search")
            End If

            ' The folder list is cleared and rebuilt with three columns. The account list only
            ' gets columns added, so Load must be its only caller.
            InitFolderListColumns(lvwFolders)
            InitAccountListColumns()

            DomainTreeHelpers.LoadSavedAccountProfiles(_cboFilter)

            Me.Text = "Power Search"

            chkHideIdenticalPermissions.CheckState = CheckState.Checked

            ' IIf evaluates both of its branch arguments, so DbName and SingleSQLDbName are both
            ' called whatever the back end. Only the chosen name is passed on.
            GetFolderPermBuiltinReportLevelOptions(CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Power Search"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))), DBName, bResult, StartupHelpers.GObj_DataHandler.GetTableResName("Power Search"), "")

            ' The default report name is today's date joined with the time of day, with colons in
            ' the time replaced by periods so the name contains no colons.
            TempReportName = Support.Format(Today, "yyyy-mm-dd") & " " & Replace(TimeOfDay, ":", ".")

            ' cmdOK serves as Back and cmdCancel as Next. Handlers for these buttons must be read
            ' with this relabelling in mind.
            cmdOK.Text = "&Back"
            cmdCancel.Text = "&Next"

            ' Both navigation buttons start disabled. OnNextButtonClick re-enables Back after it
            ' moves forward.
            cmdOK.Enabled = False
            cmdCancel.Enabled = False
            ' _currentStep is the upper limit for Next, so steps run from 1 to 4. _currentStep2 is
            ' the step currently shown.
            _currentStep = 4

            _currentStep2 = 1
            ' The banner for step 1 is set before the folder panel is brought forward.
            UpdateStepBannerForReportKey()
            pnlFolders.BringToFront()

            _rbSelectedFolders.Checked = True
            _rbShowDifferences.Checked = True

            ' A new search starts with the subfolder and hidden options ticked. A loaded search
            ' leaves them for LoadExistingSearch to set from the saved values.
            If IsSearchLoaded = False Then
                _chkSearchSubfolders.Checked = True
                _chkIncludeHidden.Checked = True
            End If

            ' Editing an existing search shows its name in the title and fills the controls from
            ' storage after the defaults above are applied.
            If IsSearchLoaded = True Then
                Me.Text = "Power Search Wizard - Edit [" & SearchReportName & "]"
                LoadExistingSearch(SearchReportName)
            End If

            ' The Save button is enabled only when the folder list has items, which can only
            ' happen here through LoadExistingSearch.
            Me._cmdSaveReport.Enabled = lvwFolders.Items.Count > 0

        Catch ex As Exception
            ' Err.Number and Err.Description still describe the exception caught by this Try, so
            ' the log gets its details under the name frmPowerSearch_Load.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "frmPowerSearch_Load")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the banner and help text from _currentStep2 (1, 2, 3, 4 or 7). Text appears only when
    ''' the numeric part of REPORT_ID is between 201 and 299. Most branches also require it to be
    ''' above 220, and the rest leave the labels unchanged.
    ''' </summary>
    Private Sub UpdateStepBannerForReportKey()
        'sets banner and message


        Dim iReportID As Short

        ' Removes every "Report" substring and converts the rest to Short. For example,
        ' "Report230" gives 230, which takes the above-220 branches. Text that is not numeric, or
        ' a value above 32767, raises an error that the caller must handle.
        If _currentStep2 > 0 Then
            Dim Reportrecordid As String
            Reportrecordid = REPORT_ID
            ' If _currentStep2 is 0 or less, iReportID stays 0. Every range test then fails and
            ' the labels are not changed.
            iReportID = CShort(Replace(Reportrecordid, "Report", "", 1, -1, CompareMethod.Binary))
        End If

        ' Step 3 is the only step with an alternative for IDs 201 to 220, which show a "Step 2 of
        ' 7" folder banner instead of the optional account step.
        If _currentStep2 = 3 Then
            If iReportID > 200 And iReportID < 300 Then

                If iReportID > 220 Then
                    Me.lblBanner.Text = "Step 3 of 4: Select User/Group Account(s) (Optional)"
                    Me.LabelStatus.Text = " This step is optional. Use this step to select specific user and/or group accounts for which you would like to view the permissions on files/folders."
                Else
                    Me.lblBanner.Text = "Step 2 of 7: Select Shared Folder(s)"
                    Me.LabelStatus.Text = FolderHelpText
                End If

            Else

            End If

        ElseIf _currentStep2 = 1 Then
            ' Steps 1, 2, 4 and 7 set text only for IDs 221 to 299. Lower IDs keep whatever text
            ' the labels already had.
            If iReportID > 200 And iReportID < 300 Then

                If iReportID > 220 Then
                    Me.lblBanner.Text = "Step 1 of 4: Select Shared Folder(s) / Files"
                    Me.LabelStatus.Text = FolderHelpText
                End If

            End If

        ElseIf _currentStep2 = 2 Then
            If iReportID > 200 And iReportID < 300 Then

                If iReportID > 220 Then
                    Me.lblBanner.Text = "Step 2 of 4: Select Access Control Entry Type and Permissions"
                    Me.LabelStatus.Text = "Select ACE type and permissions to search in the Access Control List of the selected share(s) / folder(s) / file(s)."
                End If

            End If

        ElseIf _currentStep2 = 4 Then
            If iReportID > 200 And iReportID < 300 Then

                If iReportID > 220 Then
                    Me.lblBanner.Text = "Step 4 of 4: Save Search"
                    Me.LabelStatus.Text = "Enter a name and description for the search."
                End If

            End If

        ElseIf _currentStep2 = 7 Then
            If iReportID > 200 And iReportID < 300 Then

                If iReportID > 220 Then
                    Me.lblBanner.Text = "Step 7 of 7: Summary"
                    Me.LabelStatus.Text = "Shows the details of the inputs selected for the report. Navigate through the tabs for changing the inputs."
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Like UpdateStepBannerForReportKey, but it also handles step values 11, 51, 44 and 41, and
    ''' gives step 2 and step 3 different wording. Only step 11 sets text without depending on the
    ''' report ID.
    ''' </summary>
    Private Sub UpdateStepBannerForBuiltinReports()
        'sets banner and message


        Dim iReportID As Short

        ' The parse follows the same rules as in UpdateStepBannerForReportKey: "ReportNNN" becomes
        ' the number NNN.
        If _currentStep2 > 0 Then
            Dim Reportrecordid As String
            Reportrecordid = REPORT_ID
            iReportID = CShort(Replace(Reportrecordid, "Report", "", 1, -1, CompareMethod.Binary))
        End If

        ' Step 11 does not check the report ID, so its text is set even when REPORT_ID is out of
        ' range.
        If _currentStep2 = 11 Then
            Me.lblBanner.Text = "Step 1 of 7: Select Report"
            Me.LabelStatus.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed."
        ElseIf _currentStep2 = 51 Then
            If iReportID > 200 And iReportID < 300 Then


                If iReportID > 220 Then
                    Me.lblBanner.Text = "Step 1 of 7 : Select a server to view users and groups"
                    Me.LabelStatus.Text = "Select a server or a Scan Profile (Computers) or a Scan Profile (Users/Groups) to retrieve available users and groups from."
                Else
                    Me.lblBanner.Text = "Step 1 of 7: Select server(s) for Shared Folders-list"
                    Me.LabelStatus.Text = FolderHelpText
                End If

            End If
        ElseIf _currentStep2 = 3 Then
            If iReportID > 200 And iReportID < 300 Then

                If iReportID > 220 Then
                    Me.lblBanner.Text = "Step 3 of 4: Select User/Group Account(s)"
                    Me.LabelStatus.Text = "Select the user and/or group accounts for which you would like to view the permissions on files/folders."
                Else
                    Me.lblBanner.Text = "Step 2 of 7: Select Shared Folder(s)"
                    Me.LabelStatus.Text = FolderHelpText
                End If

            Else

            End If

        ElseIf _currentStep2 = 1 Then
            If iReportID > 200 And iReportID < 300 Then

                If iReportID > 220 Then
                    Me.lblBanner.Text = "Step 1 of 4: Select Shared Folder(s) / Files"
                    Me.LabelStatus.Text = FolderHelpText
                End If

            End If

        ElseIf _currentStep2 = 44 Then
            If iReportID > 200 And iReportID < 300 Then

                If iReportID > 220 Then
                    Me.lblBanner.Text = "Step 4 of 7: Select Shared Folder(s)"
                    Me.LabelStatus.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."

                End If

            End If
        ElseIf _currentStep2 = 2 Then
            If iReportID > 200 And iReportID < 300 Then

                If iReportID > 220 Then
                    Me.lblBanner.Text = "Step 2 of 4: Select Access Control Type and Permissions"
                    Me.LabelStatus.Text = "Select the access control type and permissions to search in ACE of the selected folder(s). "
                End If

            End If
        ElseIf _currentStep2 = 41 Then
            If iReportID > 200 And iReportID < 300 Then

                If iReportID > 220 Then
                    Me.lblBanner.Text = "Step 4 of 4: Select Permissions"
                    Me.LabelStatus.Text = "Select the list of permissions, for which you want to search ACE list and reports to be generated. Click Advanced Permissions, to select advanced permissions for searching."
                End If

            End If
        ElseIf _currentStep2 = 4 Then
            If iReportID > 200 And iReportID < 300 Then

                If iReportID > 220 Then
                    Me.lblBanner.Text = "Step 4 of 4: Save Search"
                    Me.LabelStatus.Text = "Enter a name and description for the search."
                End If

            End If

        ElseIf _currentStep2 = 7 Then
            If iReportID > 200 And iReportID < 300 Then

                If iReportID > 220 Then
                    Me.lblBanner.Text = "Step 7 of 7: Summary"
                    Me.LabelStatus.Text = "Shows the details of the inputs selected for the report. Navigate through the tabs for changing the inputs."
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Unlike the other two banner methods, this one clears both labels first, so a step or ID with
    ''' no matching branch leaves them blank. It parses _builtinReportSelection.ReportKey rather
    ''' than REPORT_ID.
    ''' </summary>
    Private Sub UpdateStepBannerForLegacySteps()
        'sets banner and message


        Dim iReportID As Short

        ' The parse is skipped on step 1, whose text does not depend on the report, so step 1
        ' works even when ReportKey is not a "ReportNNN" value.
        If _currentStep2 > 1 Then
            Dim Reportrecordid As String
            Reportrecordid = _builtinReportSelection.ReportKey
            iReportID = CShort(Replace(Reportrecordid, "Report", "", 1, -1, CompareMethod.Binary))
        End If
        lblBanner.Text = ""
        LabelStatus.Text = ""
        ' Steps 2 and 3 have separate wording for IDs 201 to 220 and 221 to 299. Steps 4 and 5 set
        ' text only for IDs above 220.
        If _currentStep2 = 1 Then
            Me.lblBanner.Text = ":  Select Report"
            Me.LabelStatus.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed."
        ElseIf _currentStep2 = 2 Then

            If iReportID > 200 And iReportID < 300 Then

                If iReportID > 220 Then
                    Me.lblBanner.Text = ":  Select a server  to view users and groups"
                    Me.LabelStatus.Text = "Select a server, to retrieve available users and groups from."
                Else
                    Me.lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                    Me.LabelStatus.Text = "Select a server, to retrieve available Shared Folders-list from."
                End If

            End If
        ElseIf _currentStep2 = 3 Then

            If iReportID > 200 And iReportID < 300 Then

                If iReportID > 220 Then
                    Me.lblBanner.Text = ":  Select User/Group Account(s)"
                    Me.LabelStatus.Text = "Select the user and/or group accounts for which you would like to view the permissions on files/folders."
                Else
                    Me.lblBanner.Text = ": Select Shared Folder(s)"
                    Me.LabelStatus.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If

            End If

        ElseIf _currentStep2 = 4 Then
            If iReportID > 200 And iReportID < 300 Then

                If iReportID > 220 Then
                    Me.lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                    Me.LabelStatus.Text = "Select one or more servers to retrieve available shares."
                End If

            End If

        ElseIf _currentStep2 = 5 Then

            If iReportID > 200 And iReportID < 300 Then

                If iReportID > 220 Then
                    Me.lblBanner.Text = ":  Select Shared Folder(s)"
                    Me.LabelStatus.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Resets the folder list view to a details grid with three columns sized 60/20/20 percent of
    ''' its width. Any existing items and columns are removed first.
    ''' </summary>
    Private Sub InitFolderListColumns(ByRef lvw As ListView)

        'set listview attributes

        lvw.Refresh()
        ' Ascending sorting is turned on before the items are cleared, so items added later are
        ' kept in order by their text.
        lvw.Sorting = SortOrder.Ascending
        lvw.Sort()

        lvw.LabelEdit = False
        lvw.FullRowSelect = True
        lvw.HideSelection = False
        lvw.View = View.Details


        ' Both items and columns are cleared, so repeated calls do not pile up duplicate columns.
        lvw.Items.Clear()
        lvw.Columns.Clear()

        lvw.Columns.Add("Folder Path")
        lvw.Columns.Add("Include sub-folders")
        lvw.Columns.Add("Folder level")

        ' Width is converted to twips and back, which amounts to about a fraction of the pixel
        ' width. For example, a 500-pixel list gives columns of about 300, 100 and 100 pixels.
        lvw.Columns(0).Width = CInt(Support.TwipsToPixelsX(Support.PixelsToTwipsX(lvw.Width) * 0.6))
        lvw.Columns(1).Width = CInt(Support.TwipsToPixelsX(Support.PixelsToTwipsX(lvw.Width) * 0.2))
        lvw.Columns(2).Width = CInt(Support.TwipsToPixelsX(Support.PixelsToTwipsX(lvw.Width) * 0.2))

    End Sub

    ''' <summary>
    ''' Sets up the selected-accounts list as a sorted details grid. Each call adds two more columns
    ''' because existing columns are not cleared.
    ''' </summary>
    Private Sub InitAccountListColumns()

        'set listview attributes

        lvwSelectedAccounts.Sorting = SortOrder.Ascending
        lvwSelectedAccounts.Sort()

        lvwSelectedAccounts.HideSelection = False
        lvwSelectedAccounts.LabelEdit = False
        lvwSelectedAccounts.FullRowSelect = True
        lvwSelectedAccounts.View = View.Details

        lvwSelectedAccounts.Columns.Add("Account Name")
        lvwSelectedAccounts.Columns.Add("Account Type")

        ' Splits the width 60/40. For example, a 400-pixel list gives columns of about 240 and 160
        ' pixels.
        lvwSelectedAccounts.Columns(0).Width = CInt(Support.TwipsToPixelsX(Support.PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.6))
        lvwSelectedAccounts.Columns(1).Width = CInt(Support.TwipsToPixelsX(Support.PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.4))

    End Sub

    ''' <summary>
    ''' Sets the cancelled flag before closing, so OnFormClosing asks for confirmation and can stop
    ''' the close.
    ''' </summary>
    Private Sub OnCancelButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click

        'if cancel button is clicked the Control is returned to NTFS Manager console

        _builtinReportSelection.IsDialogCancelled = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Clears the tree and adds two root nodes whose key and text are both "shares" and "dc", so
    ''' they can later be found by those keys.
    ''' </summary>
    Private Sub PopulateTreeRoots(ByRef trvw As TreeView)

        'set treeview attributes

        trvw.Nodes.Clear()
        trvw.Nodes.Add("shares", "shares")
        trvw.Nodes.Add("dc", "dc")
    End Sub
    ''' <summary>
    ''' Handles cmdCancel, which Load relabels as Next. It checks the current step, may divert to
    ''' adding a typed folder, and otherwise moves forward one step.
    ''' </summary>
    Private Sub OnNextButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click


        Dim hrColView As Object

        ' Any runtime error jumps to EH, which only logs it. The step does not change.
        On Error GoTo EH

        hrColView = Nothing

        ' Tooltips left over from the previous step are removed before any check can exit early.
        ToolTipHelp.RemoveAll()
        ' Step 2 checks differ by scope: selected folders look at _treeSearchScope and all folders
        ' look at _treeAccounts. Either way, a checked node needs at least one of the four option
        ' boxes ticked, and an unchecked tree stops when _chkIncludeSystem is ticked.
        If _currentStep2 = 2 Then
            If _rbSelectedFolders.Checked = True Then
                If IsNodeChecked(Me._treeSearchScope) = True Then
                    If Not (Me._chkSearchSubfolders.Checked Or Me._chkIncludeHidden.Checked Or Me._chkMatchCase.Checked Or Me._chkMatchWholeWord.Checked) Then
                        MessageBox.Show("Select at least one ACE type to search", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)


                        Exit Sub
                    End If
                Else
                    ' If no node is checked in _treeSearchScope and _chkIncludeSystem is ticked,
                    ' the step stays put and a message is shown.
                    If Me._chkIncludeSystem.Checked = True Then
                        MessageBox.Show("Select at least one basic permission to search", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                End If

            ElseIf _rbAllFolders.Checked = True Then
                If IsNodeChecked(Me._treeAccounts) = True Then
                    If Not (Me._chkSearchSubfolders.Checked Or Me._chkIncludeHidden.Checked Or Me._chkMatchCase.Checked Or Me._chkMatchWholeWord.Checked) Then
                        MessageBox.Show("Select at least one ACE type to search", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                Else
                    If Me._chkIncludeSystem.Checked = True Then
                        MessageBox.Show("Select at least one advanced permission to search", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                End If
            End If
        End If
        ' On step 4, an edited search must have a non-empty name. A new search with a non-empty
        ' name stops here whenever HasSearchReport returns False for that name.
        If _currentStep2 = 4 Then
            If IsSearchLoaded Then
                If String.IsNullOrEmpty(Me._txtSearchPattern.Text.Trim) Then
                    MessageBox.Show("Enter a name for the report", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            Else
                ' An empty name for a new search passes this check without calling
                ' HasSearchReport.
                If Len(Me._txtSearchPattern.Text.Trim) <> 0 Then
                    If Not HasSearchReport(Me._txtSearchPattern.Text.Trim) Then
                        MessageBox.Show("Search already exists.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                End If
            End If
        End If

        ' If the folder path box has focus and holds text, Next adds that path instead of moving
        ' on. The user stays on the same step and must press Next again.
        If Not Me.ActiveControl Is Nothing Then
            If LCase(Me.ActiveControl.Name) = "txtfolderpath" Then
                If Len(Trim(Me.txtFolderPath.Text)) <> 0 Then
                    AddFolderFromTextBox(cmdAddFolder, New System.EventArgs())
                    Exit Sub
                End If
            End If
        End If

        ' The step number stops at _currentStep, which is 4 after Load. Pressing Next on the last
        ' step keeps it there but still refreshes the frames.
        If _currentStep2 < _currentStep Then
            _currentStep2 = _currentStep2 + 1
        End If
        ' Back is enabled after any forward move, because from step 2 onward there is always a
        ' previous step.
        Me.cmdOK.Enabled = True
        ToggleFrames()
        Exit Sub
' Reached only through On Error. The log entry uses the handler name cmdCancel_Click.
EH:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cmdCancel_Click")
    End Sub


    ''' <summary>
    ''' Checks the typed UNC path, resolves its computer's domain, and adds it as a checked item in
    ''' the folder list. Every failure shows a message and leaves the list unchanged.
    ''' </summary>
    Private Sub AddFolderFromTextBox(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddFolder.Click

        'adds selected shares to listview box

        Dim computerName As String = ""
        Dim DomainName As String = ""
        Dim DNSDomainName As String = ""

        Dim uncfullName As String
        Dim DisPlAceName As String = ""
        Dim bReSult As Boolean
        Dim ErrorStr As String = ""

        Dim varErr As Object = Nothing



        On Error GoTo EH
        ' Only one trailing backslash is removed. For example, "\\srv\share\" becomes
        ' "\\srv\share", so the duplicate check and the item key use the same form.
        uncfullName = Trim(Me.txtFolderPath.Text)


        If Microsoft.VisualBasic.Right(uncfullName, 1) = "\" Then
            uncfullName = Microsoft.VisualBasic.Left(uncfullName, Len(uncfullName) - 1)
        End If


        ' Checking the path's format comes first, so the computer lookups below only run on paths
        ' that pass it.
        If DomainTreeHelpers.IsValidUNCPath(uncfullName) = False Then

            MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Sub
        End If

        ' Duplicates are rejected before any network lookup is made.
        If DomainTreeHelpers.ListItemPresent(Me.lvwFolders, uncfullName) Then
            MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Sub
        End If

        ' When GB_FullVersion is False, the domain must resolve or the add is refused. If the
        ' computer name cannot be taken from the path, this block is skipped without a message.
        If (GB_FullVersion = False) Then

            bReSult = mGlob.GetComputerNameFromUncPath(uncfullName, computerName)
            If bReSult = True Then

                ' Me.Handle is passed as a 32-bit integer. varErr receives error details when the
                ' call fails.
                bReSult = mGlob.GetComputerDomainName(computerName, Nothing, Nothing, True, Me.Handle.ToInt32, DomainName, DNSDomainName, varErr)

                If bReSult = True Then
                    If Not (mGlob.ISEmpty(DomainName)) Then
                    Else
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "NTFS Security Manager")
                        Exit Sub
                    End If
                Else
                    ErrorStr = "An unknown error occurred."
                    ' The error text comes from index 1 of varErr. If varErr stays Nothing, the
                    ' generic message is shown.
                    If Not (IsNothing(varErr) = True) Then
                        ErrorStr = varErr(1)
                        varErr = Nothing
                    End If

                    MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(computerName) & ":" & vbCrLf & ErrorStr, vbOKOnly + vbExclamation, "NTFS Security Manager")
                    Exit Sub
                End If
            End If

        End If
        ' Both lookups run again whatever the edition, and their return values are not checked.
        ' Only the two domain strings decide which branch follows.
        bReSult = mGlob.GetComputerNameFromUncPath(uncfullName, computerName)
        bReSult = mGlob.GetComputerDomainName(computerName, Nothing, Nothing, True, Me.Handle.ToInt32, DomainName, DNSDomainName, varErr)
        ' The display name is built only when both the domain and the DNS domain name are
        ' non-empty. Otherwise the item is added with an empty display name.
        If mGlob.ISEmpty(DomainName) = False And mGlob.ISEmpty(DNSDomainName) = False Then
            DisPlAceName = String.Empty
            ' For example, domain CORP and DNS name corp.local give "DCORP\corp.local".
            DisPlAceName = "D" & DomainName & "\" & DNSDomainName

            ' The path must exist as either a directory or a file, so both shares and single files
            ' are accepted.
            If System.IO.Directory.Exists(uncfullName) = False And System.IO.File.Exists(uncfullName) = False Then
                MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "NTFS Security Manager")
                GoTo Cleanup
            Else
                AddFolderItem(Me.lvwFolders, uncfullName, _collectedFolders, DisPlAceName)
            End If
        Else

            If System.IO.Directory.Exists(uncfullName) = False And System.IO.File.Exists(uncfullName) = False Then
                MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "NTFS Security Manager")
                GoTo Cleanup
            Else
                AddFolderItem(Me.lvwFolders, uncfullName, _collectedFolders, "")
            End If
        End If

        ' Looks up the new item by the lowercased path as its key and ticks it. A path with
        ' different case still finds the same item.
        Me.lvwFolders.Items(LCase(uncfullName)).Checked = True
        ' Button states are refreshed after the list changes, and the text box is emptied for the
        ' next entry.
        Call UpdateButtonStates()
        Me.txtFolderPath.Text = Nothing


' Reached both after a successful add and after the existence-check failures. It drops the error
' details before exiting.
Cleanup:
        If Not (IsNothing(varErr) = True) Then
            varErr = Nothing
        End If
        Exit Sub
' Reached only through On Error. The log entry uses the handler name cmdAddFolder_Click.
EH:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cmdAddFolder_Click")
    End Sub

End Class
End Namespace
