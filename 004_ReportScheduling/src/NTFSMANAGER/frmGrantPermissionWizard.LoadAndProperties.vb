' Handles loading, activation and closing of the permission-granting wizard form, and exposes its
' shared state through properties. On load the form checks the backend tables for an MDB or SQL
' backend, prepares the folder and account lists, and names a temporary report from the current
' date and time. It then either restores a saved search or applies default options, and opens on
' step 1. SetStepBanner and SetSearchStepBanner turn CurrentStep and the numeric part of REPORT_ID
' into the banner and subtitle texts. The properties pass straight through to fields held in the
' class's other parts, so values set from outside must be in place before the form loads, as
' OnFormLoad reads them.
Imports Pelvera.NTFSManager.Common
Imports System.IO
Imports NTFSMANAGER.ReportScheduling
Imports NTFSManagerCommon
Imports System.Security.Principal
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Management
Imports Microsoft.VisualBasic.Compatibility

Imports System.IO.Directory
Imports Pelvera.Windows.Application
Imports Pelvera.Windows.Application.ThreadRunner
Imports Pelvera.Windows.Application.UI

Namespace NTFSMANAGER
Partial Public Class frmGrantPermissionWizard
    Inherits System.Windows.Forms.Form

#Region "Fields"
    ''' <summary>
    ''' These controls are declared WithEvents so that Handles clauses elsewhere in the partial
    ''' class can bind to their events.
    ''' </summary>
    Friend WithEvents SelectionComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents ValueLabel As System.Windows.Forms.Label
    Friend WithEvents OptionsPanel2 As System.Windows.Forms.Panel
    Friend WithEvents BrowseButton2 As System.Windows.Forms.Button
    Friend WithEvents SecondaryButton As System.Windows.Forms.Button
    Friend WithEvents AllowRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents DenyRadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents SearchPanel As System.Windows.Forms.Panel
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents RemoveButton2 As System.Windows.Forms.Button
    Friend WithEvents InheritRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ThisFolderRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents PermissionPanel As System.Windows.Forms.Panel
    Friend WithEvents DetailLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents ReplaceCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SummaryPanel As System.Windows.Forms.Panel
    Friend WithEvents FolderTreeView As Treeviewandcheckbox
    Friend WithEvents BrowseFolderButton As System.Windows.Forms.Button
    Friend WithEvents InheritCheckBox As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Declared WithEvents so that handlers in the class's other parts can react to the progress
    ''' dialog's events while work runs.
    ''' </summary>
    Private WithEvents mobjProcessingDialog As ReportScheduling.ProgressDialogController
#End Region

    ''' <summary>
    ''' Runs on every activation, but can only set IsInputAlreadyGiven once per open, because the
    ''' outer test skips all work after the flag is True. All conditions must hold together: the
    ''' report key equals REPORT_ID, no saved search is loaded, the form is visible, CurrentStep is
    ''' 1 and lvwFolders is empty. OnFormClosed clears the flag, so the next open starts over.
    ''' </summary>
    Private Sub UpdateInputState(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If PermissionInfo.ReportKey = REPORT_ID And IsSearchLoaded = False Then
            If IsInputAlreadyGiven = False Then
                If Me.Visible Then
                    ' Errors raised after this point are ignored, so a failure while reading the
                    ' step or the list count leaves the flag unchanged instead of breaking
                    ' activation.
                    On Error Resume Next
                    If CurrentStep = 1 Then
                        Dim test As New Object
                        If lvwFolders.Items.Count = 0 Then
                            IsInputAlreadyGiven = True
                        End If
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Clears the one-shot flag that UpdateInputState sets, so reopening the form can evaluate it
    ''' again.
    ''' </summary>
    Private Sub OnFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        IsInputAlreadyGiven = False
    End Sub


    ''' <summary>
    ''' Asks for confirmation only while PermissionInfo.IsDialogCancelled is True. Answering Yes
    ''' lets the close go ahead. Answering No cancels it, keeps the cancelled flag set, and marks
    ''' the form's result as Cancel.
    ''' </summary>
    Private Sub OnFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If PermissionInfo.IsDialogCancelled = True Then
            Dim result As DialogResult = MessageBox.Show("Are you sure you want to close the Grant Permissions wizard?", "NTFS Security Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If (result = Windows.Forms.DialogResult.No) Then
                e.Cancel = True
                PermissionInfo.IsDialogCancelled = True
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            End If
        End If
    End Sub

    ''' <summary>
    ''' Load order matters here. The backend tables are checked before any list or profile is read
    ''' from them. ReportKey is set before UpdateInputState's test can match on activation.
    ''' CurrentStep is set to 1 before SetStepBanner picks its text. Any exception skips the
    ''' remaining steps and is only logged, which can leave the form partly set up.
    ''' </summary>
    Private Sub OnFormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Iscustom As Boolean
        Dim ModelReportId As String = String.Empty
        Try
            cmdAddFolder.Enabled = False
            _cboPermissionLevel.Text = "This folder, subfolders and files"
            ReplaceCheckBox.Checked = False
            ' The same table names are checked with the MDB method or the SQL method, depending on
            ' the backend. Any other backend option checks nothing.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                GObj_DataHandler.CheckDb("Enumerator")
                GObj_DataHandler.CheckDb("ViewReport")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
                GObj_DataHandler.CheckSQLDBTables("ViewReport")
            End If
            ' PermissionInfo must already be assigned through ManagerSelectionInfoObject.
            ' Otherwise this line throws, the Catch logs it, and none of the later setup runs.
            PermissionInfo.ReportKey = REPORT_ID
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                GObj_DataHandler.CheckDb("Permission Manager")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                GObj_DataHandler.CheckSQLDBTables("Permission Manager")
            End If
            SetupFoldersListView(lvwFolders)

            SetupSelectedAccountsListView()

            ResetInheritanceOptions()
            LoadSavedAccountProfiles(_cboAccountType)
            Text = "Grant Permissions Wizard"
            ' The database name is taken from the MDB or SQL naming call, depending on the
            ' backend. ModelReportId and Iscustom are passed as locals and are not used afterwards
            ' in this method.
            GetFolderPermBuiltinReportLevelOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Power Search"), GObj_DataHandler.SingleSQLDbName("Power Search")), ModelReportId, Iscustom, GObj_DataHandler.GetTableResName("Power Search"), "")
            ' Builds a name from the date as yyyy-mm-dd plus the time-of-day text with each colon
            ' turned into a dot. For example, a time written as 14:05:09 becomes 14.05.09, so the
            ' name contains no colons.
            TempReportName = VB6.Format(Today, "yyyy-mm-dd") & " " & Replace(TimeOfDay, ":", ".")

            ' The OK and Cancel buttons are relabelled to act as Back and Next. Both start
            ' disabled, and later steps in this method re-enable them.
            cmdOK.Text = "&Back"
            cmdCancel.Text = "&Next"
            cmdOK.Enabled = False
            cmdCancel.Enabled = False
            ' In modify mode the wizard is fixed to one item. Modifysharename is added and
            ' checked, Next is enabled at once, and every control that could add or change
            ' folders, servers or accounts is disabled.
            If IsLoadfromModify = True Then
                lvwFolders.Items.Add(Modifysharename)
                lvwFolders.Items(0).Checked = True
                cmdCancel.Enabled = True
                cmdAddFolder.Enabled = False
                SelectionComboBox.Enabled = False
                _cmdAddAccount.Enabled = False
                AddServer.Enabled = False
                txtFolderPath.Enabled = False
                cmdImportFolderUNCPathFromFile.Enabled = False
            End If
            ' The wizard has six steps and starts at the first. The banner is set only after
            ' CurrentStep is assigned, so the step-1 text is chosen.
            LastStep = 6
            CurrentStep = 1
            SetStepBanner()
            pnlFolders.BringToFront()

            ' Loading a saved search and applying defaults are exclusive. SearchReportName must
            ' already be set when IsSearchLoaded is True.
            If IsSearchLoaded = False Then
                SetDefaultCheckedOptions()
            End If
            If IsSearchLoaded = True Then
                LoadExistingSearch(SearchReportName)
            End If
            ' Add-account becomes usable only once at least one folder is listed. For example, an
            ' empty list keeps it disabled. Modify mode skips this line, so the earlier disable
            ' stays in place.
            If IsLoadfromModify = False Then
                _cmdAddAccount.Enabled = (lvwFolders.Items.Count > 0)
            End If
        Catch ex As Exception
            ' Logs through Err rather than ex, using the "frmPowerSearch_Load" label as the source
            ' name.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "frmPowerSearch_Load")
        End Try
    End Sub

#Region "WizardTitleInfo"

    ''' <summary>
    ''' Chooses the banner and subtitle from CurrentStep and a report type number. The number is
    ''' REPORT_ID with "Report" removed, implicitly converted to Int16; text that is not numeric, or
    ''' a number above 32767, throws. Step 11 sets text for any type. Every other step changes text
    ''' only for types 201 to 299, and mostly only above 220. For example, at step 3, type 221 shows
    ''' "Step 3 of 6", type 210 shows "Step 2 of 7", and type 150 leaves the labels unchanged. An
    ''' unlisted step value also leaves the previous text in place.
    ''' </summary>
    Private Sub SetStepBanner()
        Dim intReportType As Int16
        Dim strReportKey As String
        ' When CurrentStep is 0 or below, intReportType stays 0, so no range test below can pass.
        If CurrentStep > 0 Then
            strReportKey = REPORT_ID
            intReportType = Replace(strReportKey, "Report", "")
        End If
        If CurrentStep = 11 Then
            lblBanner.Text = "Step 1 of 7: Select Report"
            SubtitleLabel.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed."
        ElseIf CurrentStep = 51 Then
            ' Steps 51 and 3 are the only ones with a second text for types 201 to 220. Every
            ' other range-tested step does nothing for those types.
            If intReportType > 200 And intReportType < 300 Then
                If intReportType > 220 Then
                    lblBanner.Text = "Step 1 of 7 : Select a server to view users and groups"
                    SubtitleLabel.Text = "Select a server or a Scan Profile (Computers) or a Scan Profile (Users/Groups) to retrieve available users and groups from."
                Else
                    lblBanner.Text = "Step 1 of 7: Select server(s) for Shared Folders-list"
                    SubtitleLabel.Text = FolderPathHint
                End If
            End If
        ElseIf CurrentStep = 3 Then
            If intReportType > 200 And intReportType < 300 Then
                If intReportType > 220 Then
                    lblBanner.Text = "Step 3 of 6: Select Access Control type and permissions"
                    SubtitleLabel.Text = "Select the access control type and permissions to grant for the selected accounts on the selected shared folder(s)/file(s)."
                Else
                    lblBanner.Text = "Step 2 of 7: Select Shared Folder(s)"
                    SubtitleLabel.Text = FolderPathHint
                End If
            End If
        ElseIf CurrentStep = 1 Then
            If intReportType > 200 And intReportType < 300 Then
                If intReportType > 220 Then
                    lblBanner.Text = "Step 1 of 6: Select shared folder(s)/file(s)"
                    SubtitleLabel.Text = FolderPathHint
                End If
            End If
        ElseIf CurrentStep = 44 Then
            If intReportType > 200 And intReportType < 300 Then
                If intReportType > 220 Then
                    lblBanner.Text = "Step 4 of 7: Select Shared Folder(s)/File(s)"
                    SubtitleLabel.Text = "Select the list of shared folder(s)/file(s), for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        ElseIf CurrentStep = 2 Then
            If intReportType > 200 And intReportType < 300 Then
                If intReportType > 220 Then
                    lblBanner.Text = "Step 2 of 6: Select user/group account(s)"
                    SubtitleLabel.Text = "Select the user and/or group accounts for which you would like to grant permissions on shared folder(s)/file(s)."
                End If
            End If
        ElseIf CurrentStep = 41 Then
            If intReportType > 200 And intReportType < 300 Then
                If intReportType > 220 Then
                    lblBanner.Text = "Step 4 of 6: Select Permissions"
                    SubtitleLabel.Text = "Select the list of permissions, for which you want to search ACE list and reports to be generated. Click Advanced Permissions, to select advanced permissions for searching."
                End If
            End If
        ElseIf CurrentStep = 5 Then
            If intReportType > 200 And intReportType < 300 Then
                If intReportType > 220 Then
                    lblBanner.Text = "Step 5 of 6: Save as Template(Optional)"
                    SubtitleLabel.Text = "Enter a name and description to save the input settings as a template. You may reuse this template later."
                End If
            End If
        ElseIf CurrentStep = 6 Then
            If intReportType > 200 And intReportType < 300 Then
                If intReportType > 220 Then
                    lblBanner.Text = "Step 6 of 6: Summary"
                    SubtitleLabel.Text = "Shows the details of all inputs provided in the wizard."
                End If
            End If
        ElseIf CurrentStep = 7 Then
            If intReportType > 200 And intReportType < 300 Then
                If intReportType > 220 Then
                    lblBanner.Text = "Step 7 of 7: Summary"
                    SubtitleLabel.Text = "Shows the details of the inputs selected for the report. Navigate through the tabs for changing the inputs."
                End If
            End If
        ElseIf CurrentStep = 4 Then
            If intReportType > 200 And intReportType < 300 Then
                If intReportType > 220 Then
                    lblBanner.Text = "Step 4 of 6: Apply Rules"
                    SubtitleLabel.Text = "Select the rules using which you would like to add permissions to the selected shared folder(s)/file(s) permissions list."
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same step and report-type rules as SetStepBanner, but uses the texts of a
    ''' four-step search flow. In that flow, step 2 selects access control and permissions, step 3
    ''' selects accounts, and step 4 saves the search. Steps 5 and 6 have no branch here, so those
    ''' values leave the labels unchanged.
    ''' </summary>
    Private Sub SetSearchStepBanner()
        Dim intReportType As Int16
        Dim strReportKey As String
        If CurrentStep > 0 Then
            strReportKey = REPORT_ID
            ' The same implicit Int16 conversion as in SetStepBanner, so the same input rules
            ' apply: a non-numeric remainder or a number above 32767 throws.
            intReportType = Replace(strReportKey, "Report", "")
        End If
        If CurrentStep = 11 Then
            lblBanner.Text = "Step 1 of 7: Select Report"
            SubtitleLabel.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed."
        ElseIf CurrentStep = 51 Then
            If intReportType > 200 And intReportType < 300 Then
                If intReportType > 220 Then
                    lblBanner.Text = "Step 1 of 7 : Select a server to view users and groups"
                    SubtitleLabel.Text = "Select a server or a Scan Profile (Computers) or a Scan Profile (Users/Groups) to retrieve available users and groups from."
                Else
                    lblBanner.Text = "Step 1 of 7: Select server(s) for Shared Folders-list"
                    SubtitleLabel.Text = FolderPathHint
                End If
            End If
        ElseIf CurrentStep = 3 Then
            If intReportType > 200 And intReportType < 300 Then
                If intReportType > 220 Then
                    lblBanner.Text = "Step 3 of 4: Select User/Group Account(s)"
                    SubtitleLabel.Text = "Select the user and/or group accounts for which you would like to view the permissions on files/folders."
                Else
                    lblBanner.Text = "Step 2 of 7: Select Shared Folder(s)"
                    SubtitleLabel.Text = FolderPathHint
                End If
            End If
        ElseIf CurrentStep = 1 Then
            If intReportType > 200 And intReportType < 300 Then
                If intReportType > 220 Then
                    lblBanner.Text = "Step 1 of 4: Select Shared Folder(s) / Files"
                    SubtitleLabel.Text = FolderPathHint
                End If
            End If
        ElseIf CurrentStep = 44 Then
            If intReportType > 200 And intReportType < 300 Then
                If intReportType > 220 Then
                    lblBanner.Text = "Step 4 of 7: Select Shared Folder(s)"
                    SubtitleLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        ElseIf CurrentStep = 2 Then
            If intReportType > 200 And intReportType < 300 Then
                If intReportType > 220 Then
                    lblBanner.Text = "Step 2 of 4: Select Access Control Type and Permissions"
                    SubtitleLabel.Text = "Select the access control type and permissions to search in ACE of the selected folder(s). "
                End If
            End If
        ElseIf CurrentStep = 41 Then
            If intReportType > 200 And intReportType < 300 Then
                If intReportType > 220 Then
                    lblBanner.Text = "Step 4 of 4: Select Permissions"
                    SubtitleLabel.Text = "Select the list of permissions, for which you want to search ACE list and reports to be generated. Click Advanced Permissions, to select advanced permissions for searching."
                End If
            End If
        ElseIf CurrentStep = 4 Then
            If intReportType > 200 And intReportType < 300 Then
                If intReportType > 220 Then
                    lblBanner.Text = "Step 4 of 4: Save Search"
                    SubtitleLabel.Text = "Enter a name and description for the search."
                End If
            End If
        ElseIf CurrentStep = 7 Then
            If intReportType > 200 And intReportType < 300 Then
                If intReportType > 220 Then
                    lblBanner.Text = "Step 7 of 7: Summary"
                    SubtitleLabel.Text = "Shows the details of the inputs selected for the report. Navigate through the tabs for changing the inputs."
                End If
            End If
        End If
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' All properties in this region pass values straight to fields held elsewhere in the partial
    ''' class, with no checks or copies. A getter returns the same collection instance that the
    ''' setter stored, so changes made through it affect the form's state. Each property name is
    ''' kept as it stands, even where the backing field's name differs.
    ''' </summary>
    Public Property DCOption() As Integer
        Get
            Return ItemCount
        End Get
        Set(ByVal value As Integer)
            ItemCount = value
        End Set
    End Property



    ''' <summary>
    ''' Stores the given dictionary reference in ServerProfiles. Setting Nothing leaves that field
    ''' Nothing.
    ''' </summary>
    Public Property SelectedDC() As Dictionary(Of String, String)
        Get
            Return ServerProfiles
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            ServerProfiles = value
        End Set
    End Property

    Public Property SelectedWk() As Dictionary(Of String, String)
        Get
            Return ShareProfiles
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            ShareProfiles = value
        End Set
    End Property

    ''' <summary>
    ''' Keyed by Int32, unlike the String-keyed dictionaries above. It reads and writes
    ''' AccountIndex.
    ''' </summary>
    Public Property SelectedServerUserEnumMode() As Dictionary(Of Int32, String)
        Get
            Return AccountIndex
        End Get
        Set(ByVal value As Dictionary(Of Int32, String))
            AccountIndex = value
        End Set
    End Property

    Public Property SelectedUserEnumMode() As Dictionary(Of Int32, String)
        Get
            Return FolderIndex2
        End Get
        Set(ByVal value As Dictionary(Of Int32, String))
            FolderIndex2 = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes _isSearchCancelled.
    ''' </summary>
    Public Property IsUser() As Boolean
        Get
            Return _isSearchCancelled
        End Get
        Set(ByVal value As Boolean)
            _isSearchCancelled = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes _isLoading.
    ''' </summary>
    Public Property IsLocalGroup() As Boolean
        Get
            Return _isLoading
        End Get
        Set(ByVal value As Boolean)
            _isLoading = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes _isDirtyFlag.
    ''' </summary>
    Public Property IsGlobalGroup() As Boolean
        Get
            Return _isDirtyFlag
        End Get
        Set(ByVal value As Boolean)
            _isDirtyFlag = value
        End Set
    End Property

    ''' <summary>
    ''' The four List properties from here on map in order to SelectedServers, SelectedShares,
    ''' SelectedFolders and SelectedAccounts.
    ''' </summary>
    Public Property ApplyPermissionList() As List(Of String)
        Get
            Return SelectedServers
        End Get
        Set(ByVal value As List(Of String))
            SelectedServers = value
        End Set
    End Property

    Public Property BasicPermissions() As List(Of String)
        Get
            Return SelectedShares
        End Get
        Set(ByVal value As List(Of String))
            SelectedShares = value
        End Set
    End Property

    Public Property CommonPermissions() As List(Of String)
        Get
            Return SelectedFolders
        End Get
        Set(ByVal value As List(Of String))
            SelectedFolders = value
        End Set
    End Property

    Public Property AdvancedPermissions() As List(Of String)
        Get
            Return SelectedAccounts
        End Get
        Set(ByVal value As List(Of String))
            SelectedAccounts = value
        End Set
    End Property

    ''' <summary>
    ''' OnFormLoad passes this value to LoadExistingSearch when IsSearchLoaded is True, so it must
    ''' be set first.
    ''' </summary>
    Public Property SearchReportName() As String
        Get
            Return _lastSelectedName
        End Get
        Set(ByVal value As String)
            _lastSelectedName = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _isDirty. OnFormLoad reads it to choose between restoring a saved search and
    ''' applying defaults, and UpdateInputState skips its check while it is True.
    ''' </summary>
    Public Property IsSearchLoaded() As Boolean
        Get
            Return _isDirty
        End Get
        Set(ByVal value As Boolean)
            _isDirty = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _currentDomain. OnFormLoad overwrites it with the date-and-time name, so a value
    ''' set before load does not survive.
    ''' </summary>
    Public Property TempReportName() As String
        Get
            Return _currentDomain
        End Get
        Set(ByVal value As String)
            _currentDomain = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only. The setter is the only way shown to supply PermissionInfo, which OnFormLoad,
    ''' OnFormClosing and UpdateInputState all dereference, so it must be set before the form is
    ''' shown.
    ''' </summary>
    Public WriteOnly Property ManagerSelectionInfoObject() As NTFSManagerCommon.PermissionManagerinfo
        Set(ByVal Value As NTFSManagerCommon.PermissionManagerinfo)
            PermissionInfo = Value
        End Set
    End Property

    ''' <summary>
    ''' These fields back the three properties that follow.
    ''' </summary>
    Private m_bln_IsInputFromActionPane As Boolean
    Private m_bln_IsInputFromProgram As Boolean
    Private mstrSearchStatusbarmsg As String

    Public Property IsInputFromActionPane() As Boolean
        Get
            Return m_bln_IsInputFromActionPane
        End Get
        Set(ByVal value As Boolean)
            m_bln_IsInputFromActionPane = value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object, but stored through CBool. For example, "True" becomes True and 0 becomes
    ''' False, while a value that cannot convert throws InvalidCastException. The getter returns the
    ''' stored Boolean boxed as Object.
    ''' </summary>
    Public Property IsInputFromProgram() As Object
        Get
            Return m_bln_IsInputFromProgram
        End Get
        Set(ByVal value As Object)
            m_bln_IsInputFromProgram = CBool(value)
        End Set
    End Property

    ''' <summary>
    ''' Holds a status-bar message in mstrSearchStatusbarmsg. Nothing in this file reads or writes
    ''' it apart from this property.
    ''' </summary>
    Public Property Statusbarmsg() As String
        Get
            Return mstrSearchStatusbarmsg
        End Get
        Set(ByVal value As String)
            mstrSearchStatusbarmsg = value
        End Set
    End Property

#End Region

End Class
End Namespace
