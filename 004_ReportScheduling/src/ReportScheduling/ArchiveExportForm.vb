' Declares the fields, text constants and disposal logic of a multi-step report-scheduling wizard
' form, whose controls are built elsewhere by the designer. The constructor runs the base form
' setup and then InitializeComponent, and Dispose releases the designer's component container
' before the base form tears itself down. String constants hold the step titles and guidance text
' for report, domain, server, user/group, shared-folder, criteria, delivery, schedule and summary
' steps. Private fields hold the wizard's running state, such as page and selection indices,
' flags, collections and export settings.
#Region "Imports directives"

Imports VB = Microsoft.VisualBasic
Imports System.Management
Imports System.Diagnostics
Imports System.Security
Imports System.Runtime.CompilerServices

Imports Pelvera.NTFSManager.NTFSArchiveManager
Imports Pelvera.NTFSManager.Analyser
Imports Pelvera.NTFSManager.Common
Imports Pelvera.NTFSManager.Common.ErrorServices
Imports Microsoft.VisualBasic.PowerPacks
Imports System.Text.RegularExpressions

Imports System.Windows.Forms

#End Region

Namespace ReportScheduling
#Region "ArchiveExport class declaration"

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class ArchiveExportForm
    Inherits System.Windows.Forms.Form

#End Region

#Region "Windows Form Designer generated code "
    ''' <summary>
    ''' Field initializers such as the ExportSettings2 and mail settings instances run right after
    ''' MyBase.New and before InitializeComponent. Every control field below stays Nothing until
    ''' InitializeComponent returns, so no code may touch them earlier.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Disposing is True only on an explicit Dispose call; on the finalizer path, other managed
        ' objects must not be touched, so the container is released only here.
        If Disposing Then
            ' The container can be Nothing if the designer never created one, and this check
            ' avoids a NullReferenceException.
            If Not _components Is Nothing Then
                _components.Dispose()
            End If
        End If
        ' The base call runs on both paths, so the form's own handle and child controls are
        ' released even when Disposing is False.
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Public fields expose these controls to any caller holding the form, not only to this
    ''' assembly.
    ''' </summary>
    Public ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' With WithEvents, any Handles clause stays bound to the control, and assigning a new control
    ''' to the field moves those handlers to the new instance.
    ''' </summary>
    Public WithEvents cboReports As System.Windows.Forms.ComboBox
    Public WithEvents Frame3 As System.Windows.Forms.GroupBox
    Public WithEvents FraBottomsep As System.Windows.Forms.GroupBox
    Public WithEvents Picture1 As System.Windows.Forms.PictureBox
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Public WithEvents lblAction As System.Windows.Forms.Label
    Public WithEvents lblInfo As System.Windows.Forms.Label
    ''' <summary>
    ''' The Friend controls from here on are reachable only inside this assembly, unlike the Public
    ''' ones above.
    ''' </summary>
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents optSelectScanProfile As System.Windows.Forms.RadioButton
    Friend WithEvents optSelectServer As System.Windows.Forms.RadioButton
    Friend WithEvents cboSavedProfiles As System.Windows.Forms.ComboBox
    Friend WithEvents cmdEditProfile As System.Windows.Forms.Button
    Friend WithEvents cmdNewProfile As System.Windows.Forms.Button
    Friend WithEvents cmdDomainList2 As System.Windows.Forms.Button
    Friend WithEvents txtUsersListServerName As System.Windows.Forms.TextBox
    Friend WithEvents lblServerName As System.Windows.Forms.Label
    Friend WithEvents lblProfileName As System.Windows.Forms.Label
    ''' <summary>
    ''' A RichTextBox rather than a TextBox holds the address text, so it accepts multi-line
    ''' content.
    ''' </summary>
    Friend WithEvents txttoaddress As System.Windows.Forms.RichTextBox
    Friend WithEvents cmdAdditionalSettings As System.Windows.Forms.Button
    Friend WithEvents cmdcheckname As System.Windows.Forms.Button
    Friend WithEvents chkcompress As System.Windows.Forms.CheckBox
    Friend WithEvents cbofileformat As System.Windows.Forms.ComboBox
    Friend WithEvents lblexportformat As System.Windows.Forms.Label
    Friend WithEvents lbltoaddress As System.Windows.Forms.Label
    Friend WithEvents chkemail As System.Windows.Forms.CheckBox
#End Region

#Region "Private Constants"

    Private Const ArchiveExportFormKey As String = "NTFSMANAGER-Main-frmArchiveExport"
    Private Const DomainsTabName As String = "Domains"
    Private Const ServersReportsName As String = "Servers Reports"

    ''' <summary>
    ''' Every title suffix starts with a colon and a space, so it reads as a tail after whatever
    ''' text is placed before it.
    ''' </summary>
    Private Const SelectReportTypeHint As String = "Select the type of report you want to schedule."
    Private Const ReportSelectionSuffix As String = ": Report Selection"
    Private Const DomainSelectionTitleSuffix As String = ": Domain Selection"
    Private Const ServerSelectionTitleSuffix As String = ": Server Selection"
    Private Const CriteriaTitleSuffix As String = ": Report Criteria (Optional)"
    Private Const DeliveryTitleSuffix As String = ": Delivery Options"
    Private Const ScheduleTitleSuffix As String = ": Schedule Settings"
    Private Const SummaryTitleSuffix As String = ": Summary"

    Private Const UserGroupTitleSuffix As String = ": User/Group Selection"
    Private Const SharedFolderTitleSuffix As String = ": Shared Folder Selection"

    Private Const SelectCategoryHint As String = "Select report category"
    Private Const CategoryNoteText As String = "Note: The reports have been categorized based on the steps that the wizard follows for certain reports. Reports for which the steps are similar have been grouped together."
    Private Const SelectReportsHint As String = "Select the desired report(s) using the checkboxes given below."
    Private Const SelectReportHint As String = "Select the desired report to proceed."

    ''' <summary>
    ''' The domain and server hints both promise one exported file per selected item, so choosing
    ''' three servers yields three files for that report.
    ''' </summary>
    Private Const DomainSelectionHint As String = "For each of the following reports, please select the list of domains for which you would like to generate the report. Double-click on a Report or click Add Domains. The report for each of the selected domains will be exported as a separate file."

    Private Const ServerSelectionHint As String = "For each of the following reports, please select the list of servers for which you would like to generate the report. Double-click on a Report or click Add Servers. The report for each of the selected servers will be exported as a separate file."

    Private Const CriteriaHint As String = "You may specify a criteria for each of the following reports to filter data. Click Next to keep the current criteria as described under Criteria Description or click Edit Criteria to modify it."

    ''' <summary>
    ''' Doubled quotes put literal quote marks around the folder format in the text, and the string
    ''' starts with a leading space.
    ''' </summary>
    Private Const DeliveryHint As String = " Select the report delivery options. You can Export the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."

    ''' <summary>
    ''' The trailing space is kept in the text, so anything joined after it is already separated.
    ''' </summary>
    Private Const ScheduleHint As String = "Enter a unique task name and specify its schedule settings. "
    Private Const FinishHint As String = "Click Finish to save the task details."

    Private Const SelectServerHelpText As String = "Select a server to view available users and groups. Click Select Server."
    Private Const UserSelectionHint As String = "Select the list of users and groups for which you would like to generate the permissions report. To view only a desired set of accounts, select the account type using the checkboxes given below and then click Refresh Accounts."

    Private Const SharedFolderHelpText As String = "Click Add From and then select servers for which you would like to enumerate the list of available shares for selection. Click Import to import a list of UNC folder paths from a text file. You may also enter the UNC path of a folder and Click Add to add it to the list for selection. Select the shares from the enumerated list using the checkboxes. Click Edit Folder Options to modify the default properties for scanning each Folder."

    ''' <summary>
    ''' vbNewLine is itself a constant, so the joined value is still a compile-time constant, and
    ''' the second sentence shows on its own line.
    ''' </summary>
    Private Const PermissionsEditWarning As String = "You cannot change the scheduled report for 'Permissions Reports' category during edit operation." & vbNewLine & "Click Next to proceed."

    ''' <summary>
    ''' Two opposite warnings, one limiting the category to a single report and one allowing
    ''' several.
    ''' </summary>
    Private Const SingleReportWarning As String = "Only one report may be selected in this category."
    Private Const MultipleReportWarning As String = "More than one report may be selected in this category."

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' This field has no initializer, so it is Nothing until someone assigns a task to it.
    ''' </summary>
    Public gTaskSettings As ScheduledTask

#End Region

#Region "Private Properties"

    Private _scheduleInfo As TaskSchedule
    Private _isScheduleStepActive As Boolean
    Private _isExportStepActive As Boolean
    Private _defaultPrinter As String
    Private _exportFormat As String

    ''' <summary>
    ''' Class-level constants with no access modifier are Private, so these page indices are visible
    ''' only inside this form.
    ''' </summary>
    Const DeliveryPageIndex As Short = 6
    Const SchedulePageIndex As Short = 7
    Const SummaryPageIndex As Short = 7

    Const FinishPageIndex As Short = 6

    Const MaxPageIndex As Short = 4

    '----Variable for storing the scan status--------------------
    '---- Full Scan ---------------
    '---- Restricted Scan ----------
    '------------------------------------------------------------

    Private _accountCollection As Collection
    ''' <summary>
    ''' These two settings objects are created when the form is built, so they are never Nothing
    ''' unless reassigned.
    ''' </summary>
    Private _currentCriteria As New ExportSettings2
    Private _availableItems As New ExportSettings2
    ''' <summary>
    ''' Short fields start at 0 and Boolean fields at False until assigned, so the wizard state
    ''' begins at page index 0 with every flag cleared.
    ''' </summary>
    Private _currentPage As Short
    Private _isNavigating As Boolean
    Private _isDirty As Boolean
    Private _selectedReportIndex As Short
    Private _currentStep As Short
    Private _selectedServerIndex As Short
    Private _selectedCriteriaIndex As Short
    Private _selectedScheduleIndex As Short
    Private _selectedExportIndex As Short
    Private _selectedPrinterIndex As Short
    Private _checkedCount As Short
    Private _isStandardReport As Boolean
    Private _allowBack As Boolean
    Private _hasDomainReports As Boolean
    Private _hasServerReports As Boolean
    Private _clickHandled As Boolean
    Private _isCategoryChanged As Boolean
    Private _hasRefreshed As Boolean
    Private _isDomainReport As Boolean
    Private _isCompressed As Boolean
    ''' <summary>
    ''' This text matches the category named in PermissionsEditWarning, so changing one without the
    ''' other makes the message disagree with the category.
    ''' </summary>
    Private Const PermissionsReportsCategory As String = "Permissions Reports"
    Private _includeUserGroupColumn As Boolean
    Private _isPasswordSet As Boolean
    Private _hasReports As Boolean
    Private _folderCollection As Collection
    Private _isFolderListLoaded As Boolean
    Private _isEditing As Boolean
    Private _isCancelled As Boolean
    ''' <summary>
    ''' One mail settings form is created as each wizard form is constructed, and this field keeps
    ''' it for the wizard's lifetime unless it is reassigned.
    ''' </summary>
    Private _mailSettingsForm As New NTFSMANAGER.frmAdditionalMailSettings
    ''' <summary>
    ''' An enum field with no initializer holds the enum's zero value until it is set.
    ''' </summary>
    Private _exporter As NTFSManagerCommon.ObjectTypeEnum
    ''' <summary>
    ''' String fields with no initializer are Nothing, not empty, so code reading them must allow
    ''' for Nothing.
    ''' </summary>
    Private _currentFolderPath As String
    Private _isFinishAllowed As Boolean
    Private _isShuttingDown As Boolean
    Private _lastErrorMessage As String

#End Region

End Class
End Namespace
