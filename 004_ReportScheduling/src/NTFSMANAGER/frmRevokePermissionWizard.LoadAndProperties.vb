' Drives the load, activation and close behaviour of a multi-step revoke-permissions wizard form,
' and exposes its settings as public properties over private backing fields. OnFormLoad checks the
' backend database tables, sets the report key, prepares the folder and account list views, and
' puts the wizard on step 1 with the step banner shown. The banner routines read the shared
' _currentStep value, and SetStepBanner also reads RevokeMode, to choose the heading and
' description text. The activation handler and the closed handler share the
' mGlob.IsInputAlreadyGiven flag, and the cancel button and the closing handler share the
' IsDialogCancelled flag on _managerSelectionInfo.
Imports NTFSManagerCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace NTFSMANAGER
Partial Public Class frmRevokePermissionWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These controls are declared WithEvents so handlers elsewhere in the class can attach to them
    ''' with Handles clauses. DisableAccountControls turns off TreeViewPermissions and DenyCheckBox
    ''' during load.
    ''' </summary>
    Friend WithEvents TreeViewPermissions As Treeviewandcheckbox
    Friend WithEvents DenyCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents RevokeSelectedButton As System.Windows.Forms.Button
    Friend WithEvents RevokeAllButton As System.Windows.Forms.Button
    Friend WithEvents ApplySubdirsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents FilesCheckBox2 As System.Windows.Forms.CheckBox

    ' Variable to store the current step of the wizard.
    ' Dialog box to display the progress information while the data is being processed.
    Private WithEvents mobjProcessingDialog As ReportScheduling.ProgressDialogController
    ' Variable to store the report name for a Ready Template.

    Dim _applyPermissionList As New List(Of String)

    ''' <summary>
    ''' The value is stored in _failureCount. SetStepBanner picks the three-step flow when it is 0
    ''' and the five-step flow when it is 1. Any other value leaves the banner text unchanged for
    ''' steps 2, 3 and 4.
    ''' </summary>
    Public Property RevokeMode() As Integer
        Get
            RevokeMode = _failureCount
        End Get
        Set(ByVal Value As Integer)
            _failureCount = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored in _dcOptionValue, with no validation on set.
    ''' </summary>
    Public Property DCOption() As Integer
        Get
            DCOption = _dcOptionValue
        End Get
        Set(ByVal Value As Integer)
            _dcOptionValue = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter stores the caller's dictionary reference in _accountSidMap, so the caller and the
    ''' form work on the same instance.
    ''' </summary>
    Public Property SelectedDC() As System.Collections.Generic.Dictionary(Of String, String)
        Get
            SelectedDC = _accountSidMap
        End Get
        Set(ByVal Value As System.Collections.Generic.Dictionary(Of String, String))
            _accountSidMap = Value
        End Set
    End Property
    ''' <summary>
    ''' Shares the caller's dictionary through _accountNameMap, in the same way as SelectedDC.
    ''' </summary>
    Public Property SelectedWk() As System.Collections.Generic.Dictionary(Of String, String)
        Get
            SelectedWk = _accountNameMap
        End Get
        Set(ByVal Value As System.Collections.Generic.Dictionary(Of String, String))
            _accountNameMap = Value
        End Set
    End Property
    ''' <summary>
    ''' Shares the caller's dictionary through _indexToNameMap, keyed by integer.
    ''' </summary>
    Public Property SelectedServerUserEnumMode() As System.Collections.Generic.Dictionary(Of Integer, String)
        Get
            SelectedServerUserEnumMode = _indexToNameMap
        End Get
        Set(ByVal Value As System.Collections.Generic.Dictionary(Of Integer, String))
            _indexToNameMap = Value
        End Set
    End Property
    ''' <summary>
    ''' Shares the caller's dictionary through _folderIndexMap.
    ''' </summary>
    Public Property SelectedUserEnumMode() As System.Collections.Generic.Dictionary(Of Integer, String)
        Get
            SelectedUserEnumMode = _folderIndexMap
        End Get
        Set(ByVal Value As System.Collections.Generic.Dictionary(Of Integer, String))
            _folderIndexMap = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored in _isPermissionChecked.
    ''' </summary>
    Public Property IsUser() As Boolean
        Get
            IsUser = _isPermissionChecked
        End Get
        Set(ByVal Value As Boolean)
            _isPermissionChecked = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored in _isDenyChecked.
    ''' </summary>
    Public Property IsLocalGroup() As Boolean
        Get
            IsLocalGroup = _isDenyChecked
        End Get
        Set(ByVal Value As Boolean)
            _isDenyChecked = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored in _isCancelled.
    ''' </summary>
    Public Property IsGlobalGroup() As Boolean
        Get
            IsGlobalGroup = _isCancelled
        End Get
        Set(ByVal Value As Boolean)
            _isCancelled = Value
        End Set
    End Property
    ''' <summary>
    ''' The backing list is created when the form is constructed, so this property returns a
    ''' non-null list unless a caller assigns Nothing. The setter replaces the reference rather than
    ''' copying items.
    ''' </summary>
    Public Property ApplyPermissionList() As List(Of String)
        Get
            ApplyPermissionList = _applyPermissionList
        End Get
        Set(ByVal Value As List(Of String))
            _applyPermissionList = Value
        End Set
    End Property
    ''' <summary>
    ''' Getter and setter pass the list reference straight through _basicPermissions.
    ''' CommonPermissions and AdvancedPermissions below work the same way with their own fields.
    ''' </summary>
    Public Property BasicPermissions() As List(Of String)
        Get
            BasicPermissions = _basicPermissions
        End Get
        Set(ByVal Value As List(Of String))
            _basicPermissions = Value
        End Set
    End Property
    Public Property CommonPermissions() As List(Of String)
        Get
            CommonPermissions = _commonPermissions
        End Get
        Set(ByVal Value As List(Of String))
            _commonPermissions = Value
        End Set
    End Property
    Public Property AdvancedPermissions() As List(Of String)
        Get
            AdvancedPermissions = _advancedPermissions
        End Get
        Set(ByVal Value As List(Of String))
            _advancedPermissions = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored in _lastError. When IsSearchLoaded is True, OnFormLoad passes this value to
    ''' LoadExistingSearch.
    ''' </summary>
    Public Property SearchReportName() As String
        Get
            SearchReportName = _lastError
        End Get
        Set(ByVal Value As String)
            _lastError = Value
        End Set
    End Property
    ' To know whether the search is loaded and processed from the saved file...
    Public Property IsSearchLoaded() As Boolean
        Get
            ' Backed by _hasPendingChanges. OnFormActivated reads that field directly, so a loaded
            ' search also skips the activation check.
            IsSearchLoaded = _hasPendingChanges
        End Get
        Set(ByVal Value As Boolean)
            _hasPendingChanges = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored in _currentStatus. OnFormLoad sets it to today's date as yyyy-mm-dd, a space, and the
    ''' time of day with each colon replaced by a period, so the resulting name contains no colons.
    ''' </summary>
    Public Property TempReportName() As String
        Get
            TempReportName = _currentStatus
        End Get
        Set(ByVal Value As String)
            _currentStatus = Value
        End Set
    End Property
    ''' <summary>
    ''' Write-only, so the form cannot hand the object back. The load, activation, closing and
    ''' cancel handlers all dereference _managerSelectionInfo, so it must be assigned before the
    ''' form is shown.
    ''' </summary>
    Public WriteOnly Property ManagerSelectionInfoObject() As NTFSManagerCommon.PermissionManagerinfo
        Set(ByVal Value As NTFSManagerCommon.PermissionManagerinfo)
            _managerSelectionInfo = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored in _inputFromActionPane.
    ''' </summary>
    Public Property IsInputFromActionPane() As Boolean
        Get
            IsInputFromActionPane = _inputFromActionPane
        End Get
        Set(ByVal Value As Boolean)
            _inputFromActionPane = Value
        End Set
    End Property
    ''' <summary>
    ''' Typed as Object, but the setter converts through CBool. Values such as "True" or 1 are
    ''' accepted, a value that cannot convert raises an InvalidCastException, and the getter returns
    ''' the stored Boolean boxed as Object.
    ''' </summary>
    Public Property IsInputFromProgram() As Object
        Get
            IsInputFromProgram = _inputFromProgram
        End Get
        Set(ByVal Value As Object)
            _inputFromProgram = CBool(Value)
        End Set
    End Property
    ''' <summary>
    ''' Stored in _selectedShare.
    ''' </summary>
    Public Property Statusbarmsg() As String
        Get
            Statusbarmsg = _selectedShare
        End Get
        Set(ByVal Value As String)
            _selectedShare = Value
        End Set
    End Property


    ''' <summary>
    ''' Activated fires on every focus change, so this body checks several guards in order. It acts
    ''' only when the report key matches REPORT_ID, no saved search was loaded, input has not
    ''' already been given, and the form is visible on step 1. If the folder list is then empty, it
    ''' sets the global flag so later activations skip this block until OnFormClosed clears it.
    ''' </summary>
    Private Sub OnFormActivated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        Select Case _managerSelectionInfo.ReportKey

            Case REPORT_ID

                If Not _hasPendingChanges Then
                    If Not mGlob.IsInputAlreadyGiven Then
                        If Me.Visible Then
                            ' From here to the end of the handler, a runtime error moves on to the
                            ' next statement instead of raising.
                            On Error Resume Next
                            If _currentStep = 1 Then

                                Dim objListAccounts As New Object
                                If lvwFolders.Items.Count = 0 Then
                                    mGlob.IsInputAlreadyGiven = True
                                End If

                            End If
                        End If
                    End If

                End If

        End Select

    End Sub

    ''' <summary>
    ''' Resets the global flag so the next opening of the wizard runs the activation check again.
    ''' </summary>
    Private Sub OnFormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        mGlob.IsInputAlreadyGiven = False
    End Sub

    Private Sub OnFormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' This event will be triggered when the current dialog is being closed using ALT-F4 or using the 'X' button at
        ' the right-corner of the titlebar.
        ' If the Dialog is Cancelled, then get the confirmation from the user. 
        If _managerSelectionInfo.IsDialogCancelled Then
            ' The prompt appears only when IsDialogCancelled is already True, as OnCancelClicked
            ' sets it before calling Close. A close that arrives while the flag is False proceeds
            ' without asking.
            Dim lMessage As DialogResult = MessageBox.Show("Are you sure you want to close the Revoke Permissions wizard?", "NTFS Security Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If lMessage = System.Windows.Forms.DialogResult.No Then
                ' Answering No keeps the form open and leaves the cancelled flag and the Cancel
                ' dialog result set. Answering Yes lets the close go ahead.
                eventArgs.Cancel = True
                _managerSelectionInfo.IsDialogCancelled = True
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            End If
        End If
    End Sub

    ''' <summary>
    ''' Setup runs in a fixed order: tables are checked before the lists and profiles are loaded,
    ''' and _currentStep is set before SetStepBanner reads it. Any exception is logged in the Catch
    ''' block.
    ''' </summary>
    Private Sub OnFormLoad(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim blnReportExist As Boolean
        Dim strTemplateName As String = String.Empty
        Try
            ' The Add Folder, Finish and Help controls start disabled or hidden.
            cmdAddFolder.Enabled = False
            FinishButton.Visible = False
            HelpButton.Visible = False
            ' Only the MDB and SQL backend options have a branch. Any other BackEndDatabase value
            ' skips these table checks.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ReportScheduling.StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
                ReportScheduling.StartupHelpers.GObj_DataHandler.CheckDb("ViewReport")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ReportScheduling.StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
                ReportScheduling.StartupHelpers.GObj_DataHandler.CheckSQLDBTables("ViewReport")
            End If
            ' Setting the key here lets the Select Case in OnFormActivated match, since Activated
            ' follows Load.
            _managerSelectionInfo.ReportKey = REPORT_ID
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ReportScheduling.StartupHelpers.GObj_DataHandler.CheckDb("Permission Manager")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ReportScheduling.StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Permission Manager")
            End If
            ' InitFolderList clears the folder view's items and columns before adding its column.
            ' InitAccountList only adds columns.
            InitFolderList(lvwFolders)
            InitAccountList()
            DisableAccountControls()
            ' Fills AccountComboBox with saved account profiles.
            ReportScheduling.DomainTreeHelpers.LoadSavedAccountProfiles(AccountComboBox)
            DisableStepControl()

            ' initialize the page for all other settings here
            Me.Text = "Revoke Permissions Wizard"
            ' IIf is an ordinary function, so both DbName and SingleSQLDbName are called whatever
            ' the backend is, and only the chosen result is used. strTemplateName and
            ' blnReportExist are passed in and not read again in this method.
            GetFolderPermBuiltinReportLevelOptions(CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, ReportScheduling.StartupHelpers.GObj_DataHandler.DbName("Power Search"), ReportScheduling.StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))), strTemplateName, blnReportExist, ReportScheduling.StartupHelpers.GObj_DataHandler.GetTableResName("Power Search"), "")
            ' Gives the run a default name built from the current date and time.
            TempReportName = VB6.Format(Today, "yyyy-mm-dd") + " " + Replace(CStr(TimeOfDay), ":", ".")
            ' The OK and Cancel buttons are captioned Back and Next for navigation. Back starts
            ' disabled because step 1 has no earlier step.
            cmdOK.Text = "&Back"
            cmdCancel.Text = "&Next"
            cmdOK.Enabled = False
            cmdCancel.Enabled = True
            ' _lastStep is 6, which matches the last step number SetStepBanner handles for
            ' RevokeMode 1.
            _lastStep = 6
            _currentStep = 1
            ' At step 1 with a report number from 221 to 299, this clears the banner and sets the
            ' option-selection description. For other numbers it leaves both labels unchanged.
            SetStepBanner()
            OptionsPanel.BringToFront()
            ' Reopening a saved search replaces the defaults above with its stored inputs.
            If IsSearchLoaded Then
                LoadExistingSearch(SearchReportName)
            End If


            ' disabling the button
            ClearButton.Enabled = lvwFolders.Items.Count > 0

        Catch ex As Exception
            ' The exception is logged and not rethrown, so the form still opens with whatever
            ' setup finished before the failure.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "frmPowerSearch_Load")
        End Try
    End Sub

    ''' <summary>
    ''' The step number and RevokeMode pick the banner and description text, but only for report
    ''' numbers within the ranges checked. With RevokeMode 0, steps 2, 3 and 4 read 1, 2 and 3 of 3.
    ''' With RevokeMode 1, steps 2 through 6 read 1 through 5 of 5. For example, step 4 in mode 1
    ''' with a report number of 230 shows "Step 3 of 5". Step numbers that match no branch leave
    ''' both labels as they were.
    ''' </summary>
    Private Sub SetStepBanner()
        Dim lintReportID As Short
        Dim lReportName As String
        If _currentStep > 0 Then
            lReportName = REPORT_ID
            ' Every "Report" substring is removed and the rest is parsed as a Short, so a key such
            ' as Report230 becomes 230. A non-numeric remainder makes CShort throw. When
            ' _currentStep is 0 or less, lintReportID stays 0 and every range check below fails.
            lintReportID = CShort(Replace(lReportName, "Report", ""))
        End If
        If _currentStep = 11 Then
            lblBanner.Text = "Step 1 of 7: Select Report"
            DescriptionLabel2.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed."
        ElseIf _currentStep = 51 Then
            ' The outer test admits 201 to 299. Numbers from 221 to 299 get the users-and-groups
            ' text, and 201 to 220 get the shared-folders text.
            If lintReportID > 200 And lintReportID < 300 Then
                If lintReportID > 220 Then
                    lblBanner.Text = "Step 1 of 7 : Select a server to view users and groups"
                    DescriptionLabel2.Text = "Select a server or a Scan Profile (Computers) or a Scan Profile (Users/Groups) to retrieve available users and groups from."
                Else
                    lblBanner.Text = "Step 1 of 7: Select server(s) for Shared Folders-list"
                    DescriptionLabel2.Text = FolderInputHint
                End If
            End If

        ElseIf _currentStep = 3 Then
            If RevokeMode = 0 Then
                If lintReportID > 200 And lintReportID < 300 Then
                    If lintReportID > 220 Then
                        lblBanner.Text = "Step 2 of 3: Selection Summary"
                        DescriptionLabel2.Text = "Shows the details of all inputs provided in the wizard. Click Export current permissions button to view and export the existing permissions."
                    Else
                        lblBanner.Text = "Step 2 of 7: Select Shared Folder(s)"
                        DescriptionLabel2.Text = FolderInputHint
                    End If
                End If
            ElseIf RevokeMode = 1 Then
                If lintReportID > 200 And lintReportID < 300 Then
                    If lintReportID > 220 Then
                        lblBanner.Text = "Step 2 of 5: Select user/group account(s)"
                        DescriptionLabel2.Text = "Select the user and/or group accounts for which you would like to revoke permissions on selected shared folder(s)/file(s)."
                    Else
                        lblBanner.Text = "Step 2 of 7: Select Shared Folder(s)"
                        DescriptionLabel2.Text = FolderInputHint
                    End If
                End If
            End If

        ElseIf _currentStep = 1 Then
            If lintReportID > 200 And lintReportID < 300 Then
                If lintReportID > 220 Then
                    lblBanner.Text = ""
                    DescriptionLabel2.Text = "Select any one of the options to revoke permission entries from the shared folder(s)/file(s)."
                End If
            End If
        ElseIf _currentStep = 44 Then
            If lintReportID > 200 And lintReportID < 300 Then
                If lintReportID > 220 Then
                    lblBanner.Text = "Step 4 of 7: Select Shared Folder(s)"
                    DescriptionLabel2.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If

        ElseIf _currentStep = 2 Then
            If RevokeMode = 0 Then
                If lintReportID > 200 And lintReportID < 300 Then
                    If lintReportID > 220 Then
                        lblBanner.Text = "Step 1 of 3: Select shared folder(s)/file(s)"
                        DescriptionLabel2.Text = FolderInputHint
                    End If
                End If
            ElseIf RevokeMode = 1 Then
                If lintReportID > 200 And lintReportID < 300 Then
                    If lintReportID > 220 Then
                        lblBanner.Text = "Step 1 of 5: Select shared folder(s)/file(s)"
                        DescriptionLabel2.Text = FolderInputHint
                    End If
                End If
            End If
        ElseIf _currentStep = 41 Then
            If lintReportID > 200 And lintReportID < 300 Then
                If lintReportID > 220 Then
                    lblBanner.Text = "Step 4 of 4: Select Permissions"
                    DescriptionLabel2.Text = "Select the list of permissions, for which you want to search ACE list and reports to be generated. Click Advanced Permissions, to select advanced permissions for searching."
                End If
            End If

        ElseIf _currentStep = 5 Then
            If RevokeMode = 1 Then
                If lintReportID > 200 And lintReportID < 300 Then
                    If lintReportID > 220 Then
                        lblBanner.Text = "Step 4 of 5: Selection Summary"
                        DescriptionLabel2.Text = "Shows the details of all inputs provided in the wizard. Click Export current permissions button to view and export the existing permissions."
                    End If
                End If
            End If
        ElseIf _currentStep = 6 Then
            If RevokeMode = 1 Then
                If lintReportID > 200 And lintReportID < 300 Then
                    If lintReportID > 220 Then
                        lblBanner.Text = "Step 5 of 5: Save as Template(Optional)"
                        DescriptionLabel2.Text = "Enter a name and description to save the input settings as a template. You may reuse this template later."
                    End If
                End If
            End If
        ElseIf _currentStep = 7 Then
            If lintReportID > 200 And lintReportID < 300 Then
                If lintReportID > 220 Then
                    lblBanner.Text = "Step 7 of 7: Summary"
                    DescriptionLabel2.Text = "Shows the details of the inputs selected for the report. Navigate through the tabs for changing the inputs."
                End If
            End If
        ElseIf _currentStep = 4 Then
            If RevokeMode = 0 Then
                If lintReportID > 200 And lintReportID < 300 Then
                    If lintReportID > 220 Then
                        lblBanner.Text = "Step 3 of 3: Save as Template(Optional)"
                        DescriptionLabel2.Text = "Enter a name and description to save the input settings as a template. You may reuse this template later."
                    End If
                End If
            ElseIf RevokeMode = 1 Then
                If lintReportID > 200 And lintReportID < 300 Then
                    If lintReportID > 220 Then
                        lblBanner.Text = "Step 3 of 5: Select Access Control type and permissions"
                        DescriptionLabel2.Text = "Select the access control type and permissions to revoke from selected shared folder(s)/file(s)."
                    End If
                End If
            End If


        End If

    End Sub
    ''' <summary>
    ''' Works like SetStepBanner but ignores RevokeMode and follows a four-step search flow. Step 1
    ''' selects folders, 2 access control and permissions, 3 accounts, and 4 saves the search. It is
    ''' not called from OnFormLoad.
    ''' </summary>
    Private Sub SetSearchStepBanner()
        Dim lintReportID As Short
        Dim lReportName As String
        If _currentStep > 0 Then
            lReportName = REPORT_ID
            ' Parses the report number the same way as SetStepBanner, with the same exception on a
            ' non-numeric remainder.
            lintReportID = CShort(Replace(lReportName, "Report", ""))
        End If
        If _currentStep = 11 Then
            lblBanner.Text = "Step 1 of 7: Select Report"
            DescriptionLabel2.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed."
        ElseIf _currentStep = 51 Then
            If lintReportID > 200 And lintReportID < 300 Then
                If lintReportID > 220 Then
                    lblBanner.Text = "Step 1 of 7 : Select a server to view users and groups"
                    DescriptionLabel2.Text = "Select a server or a Scan Profile (Computers) or a Scan Profile (Users/Groups) to retrieve available users and groups from."
                Else
                    lblBanner.Text = "Step 1 of 7: Select server(s) for Shared Folders-list"
                    DescriptionLabel2.Text = FolderInputHint
                End If
            End If
        ElseIf _currentStep = 3 Then
            If lintReportID > 200 And lintReportID < 300 Then
                If lintReportID > 220 Then
                    lblBanner.Text = "Step 3 of 4: Select User/Group Account(s)"
                    DescriptionLabel2.Text = "Select the user and/or group accounts for which you would like to view the permissions on files/folders."
                Else
                    lblBanner.Text = "Step 2 of 7: Select Shared Folder(s)"
                    DescriptionLabel2.Text = FolderInputHint
                End If
            End If
        ElseIf _currentStep = 1 Then
            If lintReportID > 200 And lintReportID < 300 Then
                If lintReportID > 220 Then
                    lblBanner.Text = "Step 1 of 4: Select Shared Folder(s) / Files"
                    DescriptionLabel2.Text = FolderInputHint
                End If
            End If
        ElseIf _currentStep = 44 Then
            If lintReportID > 200 And lintReportID < 300 Then
                If lintReportID > 220 Then
                    lblBanner.Text = "Step 4 of 7: Select Shared Folder(s)"
                    DescriptionLabel2.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        ElseIf _currentStep = 2 Then
            If lintReportID > 200 And lintReportID < 300 Then
                If lintReportID > 220 Then
                    lblBanner.Text = "Step 2 of 4: Select Access Control Type and Permissions"
                    DescriptionLabel2.Text = "Select the access control type and permissions to search in ACE of the selected folder(s). "
                End If
            End If
        ElseIf _currentStep = 41 Then
            If lintReportID > 200 And lintReportID < 300 Then
                If lintReportID > 220 Then
                    lblBanner.Text = "Step 4 of 4: Select Permissions"
                    DescriptionLabel2.Text = "Select the list of permissions, for which you want to search ACE list and reports to be generated. Click Advanced Permissions, to select advanced permissions for searching."
                End If
            End If
        ElseIf _currentStep = 4 Then
            If lintReportID > 200 And lintReportID < 300 Then
                If lintReportID > 220 Then
                    lblBanner.Text = "Step 4 of 4: Save Search"
                    DescriptionLabel2.Text = "Enter a name and description for the search."
                End If
            End If
        ElseIf _currentStep = 7 Then
            If lintReportID > 200 And lintReportID < 300 Then
                If lintReportID > 220 Then
                    lblBanner.Text = "Step 7 of 7: Summary"
                    DescriptionLabel2.Text = "Shows the details of the inputs selected for the report. Navigate through the tabs for changing the inputs."
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Unlike the other two banner routines, this one reads the number from
    ''' _managerSelectionInfo.ReportKey. It parses only when _currentStep is above 1, because step 1
    ''' shows fixed text. Both labels are cleared first, so a step outside 1 to 5, or a number out
    ''' of range, leaves them blank.
    ''' </summary>
    Private Sub SetHelpBanner()
        Dim lintReportID As Short
        Dim lReportName As String
        If _currentStep > 1 Then
            lReportName = _managerSelectionInfo.ReportKey
            lintReportID = CShort(Replace(lReportName, "Report", ""))
        End If
        lblBanner.Text = ""
        DescriptionLabel2.Text = ""
        If _currentStep = 1 Then
            lblBanner.Text = ":  Select Report"
            DescriptionLabel2.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed."
        ElseIf _currentStep = 2 Then
            ' With a report number from 221 to 299, step 2 shows the server-for-accounts help.
            ' From 201 to 220 it shows the server-for-shares help.
            If lintReportID > 200 And lintReportID < 300 Then
                If lintReportID > 220 Then
                    lblBanner.Text = ":  Select a server  to view users and groups"
                    DescriptionLabel2.Text = "Select a server, to retrieve available users and groups from."
                Else
                    lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                    DescriptionLabel2.Text = "Select a server, to retrieve available Shared Folders-list from."
                End If
            End If
        ElseIf _currentStep = 3 Then
            If lintReportID > 200 And lintReportID < 300 Then
                If lintReportID > 220 Then
                    lblBanner.Text = ":  Select User/Group Account(s)"
                    DescriptionLabel2.Text = "Select the user and/or group accounts for which you would like to view the permissions on files/folders."
                Else
                    lblBanner.Text = ": Select Shared Folder(s)"
                    DescriptionLabel2.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        ElseIf _currentStep = 4 Then
            If lintReportID > 200 And lintReportID < 300 Then
                If lintReportID > 220 Then
                    lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                    DescriptionLabel2.Text = "Select one or more servers to retrieve available shares."
                End If
            End If
        ElseIf _currentStep = 5 Then
            If lintReportID > 200 And lintReportID < 300 Then
                If lintReportID > 220 Then
                    lblBanner.Text = ":  Select Shared Folder(s)"
                    DescriptionLabel2.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Resets the given ListView to a sorted, read-only details view with one "Folder Path" column
    ''' that is cleared and rebuilt on each call.
    ''' </summary>
    Private Sub InitFolderList(ByRef eNewProduct As System.Windows.Forms.ListView)
        With eNewProduct
            .Refresh()
            .Sorting = SortOrder.Ascending
            .Sort()
            .LabelEdit = False
            .FullRowSelect = True
            .HideSelection = False
            .View = System.Windows.Forms.View.Details
            .Items.Clear()
            .Columns.Clear()
            .Columns.Add("Folder Path")
            ' Converting pixels to twips and back with a factor of 1.0 makes the single column as
            ' wide as the control, apart from rounding.
            .Columns.Item(0).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(eNewProduct.Width) * 1.0#))
        End With
    End Sub

    ''' <summary>
    ''' Sets up the selected-accounts view with name and type columns. Unlike InitFolderList, it
    ''' does not clear existing columns, so each call adds two more.
    ''' </summary>
    Private Sub InitAccountList()
        With lvwSelectedAccounts
            .Sorting = SortOrder.Ascending
            .Sort()
            .HideSelection = False
            .LabelEdit = False
            .FullRowSelect = True
            .View = System.Windows.Forms.View.Details

            .Columns.Add("Account Name")
            .Columns.Add("Account Type")
            ' The width is split 60/40. For example, a 200-pixel list gives 120 pixels for Account
            ' Name and 80 pixels for Account Type.
            .Columns.Item(0).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.6))
            .Columns.Item(1).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.4))
        End With

    End Sub

    ''' <summary>
    ''' Disables the whole scope group box, and with it every child control.
    ''' </summary>
    Private Sub DisableStepControl()
        ScopeGroupBox.Enabled = False
    End Sub
    ''' <summary>
    ''' The permission tree and the inherit, deny and replace options start disabled during load.
    ''' </summary>
    Private Sub DisableAccountControls()
        TreeViewPermissions.Enabled = False
        InheritCheckBox.Enabled = False
        DenyCheckBox.Enabled = False
        ReplaceCheckBox.Enabled = False
    End Sub
    ''' <summary>
    ''' The flag is set before Close so that OnFormClosing shows the confirmation prompt.
    ''' </summary>
    Private Sub OnCancelClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        _managerSelectionInfo.IsDialogCancelled = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Replaces all nodes with two root nodes whose key equals their text, so each can be found
    ''' later by that key.
    ''' </summary>
    Private Sub PopulateTreeNodes(ByRef e As System.Windows.Forms.TreeView)
        With e
            .Nodes.Clear()
            .Nodes.Add("shares", "shares")
            .Nodes.Add("dc", "dc")
        End With
    End Sub

End Class
End Namespace
