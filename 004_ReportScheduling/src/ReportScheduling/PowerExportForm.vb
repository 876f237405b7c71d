' Declares the controls, fixed wizard text and per-instance state of a Windows Forms wizard that
' schedules report exports, as one part of a partial class. Option Strict Off allows late binding
' and implicit narrowing conversions throughout this file, while Option Explicit On still requires
' every variable to be declared. The controls cover export format and compression, e-mail
' recipients, scan and account profile choices and a server/user tree. The string constants supply
' step titles, instructions and warnings. The Short and Boolean fields hold wizard position and
' selection state for each form instance.
Option Strict Off
Option Explicit On 

#Region "Imports Section "

Imports Pelvera.Windows.Application.UI

#End Region

Namespace ReportScheduling

    <Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
    Partial Friend Class PowerExportForm
        Inherits System.Windows.Forms.Form

#Region " Controls "

        'Required by the Windows Form Designer
        Private _components As System.ComponentModel.IContainer

        ''' <summary>
        ''' Declared Public and without WithEvents, so code outside the assembly can reach this
        ''' tooltip, but no Handles clause can bind to its events. The other controls here are
        ''' Friend WithEvents, visible only within the assembly and able to carry Handles clauses,
        ''' which rebind whenever the field is assigned a new control.
        ''' </summary>
        Public ToolTip1 As System.Windows.Forms.ToolTip
        Friend WithEvents cboWeek As System.Windows.Forms.ComboBox
        Friend WithEvents UDWeek As System.Windows.Forms.NumericUpDown
        Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents chkcompress As System.Windows.Forms.CheckBox
        Friend WithEvents cbofileformat As System.Windows.Forms.ComboBox
        Friend WithEvents lblexportformat As System.Windows.Forms.Label
        Friend WithEvents lbltoaddress As System.Windows.Forms.Label
        Friend WithEvents chkemail As System.Windows.Forms.CheckBox
        Friend WithEvents cmdAdditionalSettings As System.Windows.Forms.Button
        Friend WithEvents cmdcheckname As System.Windows.Forms.Button
        ''' <summary>
        ''' A RichTextBox rather than a TextBox holds the recipient addresses, so it accepts
        ''' multi-line text without extra settings.
        ''' </summary>
        Friend WithEvents txttoaddress As System.Windows.Forms.RichTextBox
        ''' <summary>
        ''' A RadioButton clears only the other radio buttons inside its own parent container, so
        ''' optSelectScanProfile, optSelectServer and optProfUserGroup exclude each other only when
        ''' they share a container.
        ''' </summary>
        Friend WithEvents optSelectScanProfile As System.Windows.Forms.RadioButton
        Friend WithEvents optSelectServer As System.Windows.Forms.RadioButton
        Friend WithEvents cboSavedProfiles As System.Windows.Forms.ComboBox
        Friend WithEvents cmdEditProfile As System.Windows.Forms.Button
        Friend WithEvents cmdNewProfile As System.Windows.Forms.Button
        Friend WithEvents lblProfileName As System.Windows.Forms.Label
        Friend WithEvents txtSpecifyAccountName As System.Windows.Forms.TextBox
        Friend WithEvents chkUsethisEnum As System.Windows.Forms.CheckBox
        Friend WithEvents cmdInfoHelp As System.Windows.Forms.Button
        Friend WithEvents cmdSpecifyAccountName As System.Windows.Forms.Button
        Friend WithEvents Label20 As System.Windows.Forms.Label
        Friend WithEvents cmdEditAccountProf As System.Windows.Forms.Button
        Friend WithEvents cmdNewAccountProf As System.Windows.Forms.Button
        Friend WithEvents cboSavedAccProfile As System.Windows.Forms.ComboBox
        Friend WithEvents optProfUserGroup As System.Windows.Forms.RadioButton
        ''' <summary>
        ''' ToolTip1, ToolTip2 and info are three separate ToolTip components, and each keeps its
        ''' own per-control text and delay settings independently of the others.
        ''' </summary>
        Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
        Friend WithEvents lblEvalInfo As System.Windows.Forms.Label
        Friend WithEvents cmdBrowseAccounts As System.Windows.Forms.Button
        Friend WithEvents tvwUserListServers As System.Windows.Forms.TreeView
        Friend WithEvents cmdAddDomain As System.Windows.Forms.Button
        Friend WithEvents cmdRemove As System.Windows.Forms.Button
        Friend WithEvents cboSavedUserProfiiles As System.Windows.Forms.ComboBox
        Friend WithEvents cmdReset As System.Windows.Forms.Button
        Friend WithEvents cmdInfotip As System.Windows.Forms.Button
        Friend WithEvents Label22 As System.Windows.Forms.Label
        Friend WithEvents Label28 As System.Windows.Forms.Label
        Friend WithEvents lblSpecifyAccountName As System.Windows.Forms.Label
        Friend WithEvents info As System.Windows.Forms.ToolTip

#End Region

#Region " Member variables "

#Region "Constants"

        Private Const WizardHelpKey As String = "NTFSMANAGER-Main-frmPowerExport"

        ''' <summary>
        ''' Plain titles with no leading colon, unlike the suffix constants that follow.
        ''' </summary>
        Private Const DomainsTitle As String = "Domains"
        Private Const ServerReportsTitle As String = "Servers Reports"
        Private Const ReportTypeHint As String = "Select the type of report you want to schedule."
        ''' <summary>
        ''' This constant and each suffix after it begin with a colon and a space, so they read
        ''' correctly only when appended to a base title, as in a title followed by ": Summary".
        ''' </summary>
        Private Const ReportSelectionTitle As String = ": Report Selection"
        Private Const DomainSelectionSuffix As String = ": Domain Selection"
        Private Const ServerSelectionSuffix As String = ": Server Selection"
        Private Const ReportCriteriaSuffix As String = ": Report Criteria (Optional)"
        Private Const DeliveryOptionsSuffix As String = ": Delivery Options"
        Private Const ScheduleSettingsSuffix As String = ": Schedule Settings"
        Private Const SummarySuffix As String = ": Summary"
        Private Const UserGroupSelectionSuffix As String = ": User/Group Selection"
        Private Const SharedFolderSelectionSuffix As String = ": Shared Folder Selection"
        Private Const CategoryPrompt As String = "Select report category"
        Private Const CategoryNote As String = "Note: The reports have been categorized based on the steps that the wizard follows for certain reports. Reports for which the steps are similar have been grouped together."
        Private Const ReportSelectionPrompt As String = "Select the desired report(s) using the checkboxes given below."
        Private Const SingleReportPrompt As String = "Select the desired report to proceed."
        Private Const DomainInstructions As String = "For each of the following reports, select the list of domains for which you would like to generate the report. Double-click on a report or click Add Domains. The report for each of the selected domains will be exported as a separate file."
        Private Const ServerInstructions As String = "For each of the following reports, select the list of servers for which you would like to generate the report. Double-click on a report or click Add Servers. The report for each of the selected servers will be exported as a separate file."
        Private Const CriteriaInstructions As String = "You may specify a criteria for each of the following reports to filter data. Click Next to keep the current criteria as described under Criteria Description or click Edit Criteria to modify it."
        ''' <summary>
        ''' Begins with a space, unlike its neighbours. The doubled quotes are Visual Basic escapes
        ''' that produce literal quote marks around the time-stamp pattern in the displayed text.
        ''' </summary>
        Private Const DeliveryInstructions As String = " Select the report delivery options. You can Export, E-mail and Print the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
        ''' <summary>
        ''' Ends with a trailing space, so any text concatenated after it stays separated by one
        ''' space.
        ''' </summary>
        Private Const ScheduleInstructions As String = "Enter a unique task name and specify its schedule settings. "
        Private Const FinishHint As String = "Click Finish to save the task details."
        Private Const ServerSelectionHint As String = "Select a server or a Scan Profile (Computers) or a Scan Profile (Users/Groups) to retrieve available users and groups from."
        Private Const ServerUserInstructions As String = "Select a server to view available users and groups. Click Select Server."
        Private Const AccountInstructions As String = "Select the list of users and groups for which you would like to generate the permissions report. To view only a desired set of accounts, select the account type using the checkboxes given below and then click Refresh Accounts."
        Private Const FolderInstructions As String = "Enter the full path of a Share or Shared Folder. Click Add From to load the list of shares, Import to import a list of UNC folder paths from a text file. Select a folder in the list below and Click Edit Folder Options to modify the default properties for scanning each folder."
        ''' <summary>
        ''' vbCrLf splits this warning onto two lines. The quoted category name repeats the value of
        ''' PermissionsCategoryName as literal text, so renaming the category means editing both
        ''' strings.
        ''' </summary>
        Private Const PermissionsEditWarning As String = "You cannot change the scheduled report for 'Permissions Reports' category during edit operation." & vbCrLf & "Click Next to proceed."
        Private Const SingleReportWarning As String = "Only one report can be selected in this category."
        Private Const MultiSelectHint As String = "More than one report may be selected in this category."

#End Region

        ''' <summary>
        ''' Public, so any code holding the form can read or replace the task settings object
        ''' directly, without going through the private state below.
        ''' </summary>
        Public gTaskSettings As ScheduledTask
        Private _scheduleSettings As TaskSchedule
        ''' <summary>
        ''' Boolean fields start False. _isDirty and _hasUnsavedChanges are separate fields, so
        ''' setting one leaves the other unchanged.
        ''' </summary>
        Private _isDirty As Boolean
        Private _exportStepActive As Boolean
        Private _selectedReportName As String
        Private _selectedScanType As String

        ''' <summary>
        ''' FullStepCount and ExtendedStepCount both equal 7, and BasicStepCount, ShareStepCount and
        ''' UserStepCount all equal 6. Each is still its own constant, so changing one value leaves
        ''' the others as they are.
        ''' </summary>
        Private Const BasicStepCount As Short = 6
        Private Const FullStepCount As Short = 7
        Private Const ExtendedStepCount As Short = 7
        Private Const ShareStepCount As Short = 6
        Private Const UserStepCount As Short = 6
        Private Const SummaryStepCount As Short = 4

        Private Const FullScanLabel As String = "[Full Scan]"
        Private Const RestrictedScanLabel As String = "[Restricted Scan]"

        ''' <summary>
        ''' Visual Basic Collection objects index from 1 rather than 0. _pendingFolders and
        ''' _addedShares are Nothing until assigned, so reading Count before then throws a
        ''' NullReferenceException.
        ''' </summary>
        Private _pendingFolders As Collection
        ''' <summary>
        ''' Short holds -32768 to 32767. With Option Strict Off an Integer may be assigned
        ''' implicitly, but a value outside that range still raises an OverflowException at run
        ''' time.
        ''' </summary>
        Private _customDataIndex As Short
        Private _ignoreNextSelection As Boolean
        Private _hasUnsavedChanges As Boolean
        ''' <summary>
        ''' Each step position field starts at 0 when the form is created, which is below every step
        ''' count above, until code sets it.
        ''' </summary>
        Private _highestStep As Short
        Private _currentStep As Short
        Private _maxStep As Short
        Private _minStep As Short
        Private _selectedIndex As Short
        Private _lastIndex As Short
        Private _reportIndex As Short
        Private _categoryIndex As Short
        Private _isStandardReport As Boolean
        Private _firstStepInitialized As Boolean
        Private _isEditing As Boolean
        Private _includeServerReports As Boolean
        Private _categoryChanged As Boolean
        Private _isExporting As Boolean
        Private _hasRefreshed As Boolean
        Private _isDomainReport As Boolean
        Private _isSaving As Boolean

        Private Const PermissionsCategoryName As String = "Permissions Reports"

        Private _includeUserGroupColumn As Boolean
        Private _folderSelectionMade As Boolean
        Private _includeSelectedReport As Boolean
        Private _addedShares As Collection
        Private _folderStepActive As Boolean
        Private _isGroupSelected As Boolean
        Private _isFolderSelected As Boolean
        Private _isShareSelected As Boolean
        ''' <summary>
        ''' An enum field starts at underlying value zero until assigned, whether or not the enum
        ''' names a member with that value.
        ''' </summary>
        Private _exportFormat As NTFSManagerCommon.ObjectTypeEnum
        ''' <summary>
        ''' Holds Nothing until assigned, so calling an instance method on it before then throws a
        ''' NullReferenceException.
        ''' </summary>
        Private _exportFolder As String
        Private _isNavigating As Boolean
        Private _isLoaded As Boolean
        Private _lastSelectedReport As String

#End Region

    End Class
End Namespace
