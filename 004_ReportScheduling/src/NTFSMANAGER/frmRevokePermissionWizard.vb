' Declares the fields, constants and teardown of a Windows Forms wizard whose hint text speaks of
' revoking permission entries from shared folders and files. Each control sits in a WithEvents
' field so its events can be bound with Handles clauses. Wizard state is held in private fields
' that the form's members share: step and paging counters, flags, selections and
' System.Security.AccessControl objects. None of these fields has an initializer, so each starts
' at its type's default value. Dispose releases the component container and then hands off to the
' base Form.
Imports System.Security.AccessControl
Imports NTFSManagerCommon

Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmRevokePermissionWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The form owns this container and releases it in Dispose, which skips it when it is still
    ''' Nothing.
    ''' </summary>
    Private _components As System.ComponentModel.IContainer
    ''' <summary>
    ''' WithEvents lets methods bind to these controls' events with Handles clauses, and assigning a
    ''' new instance to one of these fields moves those bindings to the new object.
    ''' </summary>
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents Sep2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents AddServer As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents pnlReportName As System.Windows.Forms.Panel
    Friend WithEvents txtReportDecription As System.Windows.Forms.TextBox
    Friend WithEvents txtReportName As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cboSavedUserProfiiles As System.Windows.Forms.ComboBox
    Friend WithEvents cmdLoadDomainAccounts As System.Windows.Forms.Button
    Friend WithEvents cmdUserAcctInfo As System.Windows.Forms.Button
    Friend WithEvents cmdAdUserAccounts As System.Windows.Forms.Button
    Friend WithEvents txtSpecifyAccountName As System.Windows.Forms.TextBox
    Friend WithEvents cmdLoadLocalAccounts As System.Windows.Forms.Button
    Friend WithEvents cmdRemoveAccounts As System.Windows.Forms.Button
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents cmdReset As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblSpecifyAccountName As System.Windows.Forms.Label
    Friend WithEvents info As System.Windows.Forms.ToolTip
    Friend WithEvents pnlRevokeAccountRules As System.Windows.Forms.Panel
    Friend WithEvents rdobtnResetFolder As System.Windows.Forms.RadioButton
    Friend WithEvents rdobtnResetaccount As System.Windows.Forms.RadioButton
    Friend WithEvents PnlshowReport As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents SummaryRichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents btnviewpermission As System.Windows.Forms.Button
    Friend WithEvents trvPermissions As System.Windows.Forms.TreeView
    Friend WithEvents grpACEtype As System.Windows.Forms.GroupBox
    Friend WithEvents chkAllow As System.Windows.Forms.CheckBox
    Friend WithEvents pnlPermissions As System.Windows.Forms.Panel
    Friend WithEvents chkExactPerms As System.Windows.Forms.CheckBox
    Friend WithEvents rdobtnAllpermission As System.Windows.Forms.RadioButton
    Friend WithEvents rdobtnSelectedPermission As System.Windows.Forms.RadioButton
    Friend WithEvents pnlpermissionselection As System.Windows.Forms.Panel
    Friend WithEvents pnlAccountsSelection As System.Windows.Forms.Panel
    Friend WithEvents rdobtnRemoveselectedAccounts As System.Windows.Forms.RadioButton
    Friend WithEvents rdobtnRemoveallAccounts As System.Windows.Forms.RadioButton
    Friend WithEvents grpBoxAccountSelection As System.Windows.Forms.GroupBox
    Friend WithEvents cmdShareProfileInfo As System.Windows.Forms.Button
    Friend WithEvents cboSavedShareProfiles As System.Windows.Forms.ComboBox
    Friend WithEvents btnimportinfo As System.Windows.Forms.Button
    Friend WithEvents btnAddfolderinfo As System.Windows.Forms.Button
    Friend WithEvents cmdviewselectedpermissions As System.Windows.Forms.Button
    Friend WithEvents trvchkPermissions As Treeviewandcheckbox
    Friend WithEvents chkDeny As System.Windows.Forms.CheckBox
    Friend WithEvents cmdRevokeselected As System.Windows.Forms.Button
    Friend WithEvents cmdRevokeall As System.Windows.Forms.Button
    Friend WithEvents chkApplysubdirs As System.Windows.Forms.CheckBox
    Friend WithEvents chkFiles As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' As a Const, this key is a single fixed string that the compiler inlines at each use.
    ''' </summary>
    Const HelpKey As String = "NTFSMANAGER-Main-frmRevokePermissionWizard"
    Const AllDomainsHint As String = "You can either generate the report across domains by selecting All Domains or for a specific domain"

    Const RevokeHint As String = "Select any one of the options to revoke permission entries from the shared folder(s)/file(s)."
    ''' <summary>
    ''' Unlike the other constants this one is Public, so code outside the class can read the
    ''' identifier without an instance. Other assemblies compile the literal into themselves, so
    ''' changing it requires rebuilding them.
    ''' </summary>
    Public Const REPORT_ID As String = "Report255"
    ''' <summary>
    ''' Both step counters start at 0 until assigned.
    ''' </summary>
    Private _lastStep As Short
    Private _currentStep As Short
    Private _cachedSelection As Object
    Private _cachedItem As Object
    Private _isInitialized As Boolean
    Private _isSearching As Boolean
    ''' <summary>
    ''' These counters are Short and start at 0, so 32767 is the largest value they can hold. With
    ''' VB's default integer overflow checking, arithmetic that goes past it raises an
    ''' OverflowException.
    ''' </summary>
    Private _rowIndex As Short

    Private _columnIndex As Short
    Private _pageIndex As Short
    Private _pageSize As Short
    Private _totalPages As Short
    Private _serverCount As Short
    Private _accountCount As Short
    Private _isDomainMode As Boolean
    Private _isReportReady As Boolean
    Private _isValidated As Boolean
    Private _isCancelled2 As Boolean
    Const ShareTypeShares As String = "shares"

    Const DomainControllerType As String = "dc"

    Const DefaultLevel As Short = 1
    Const EnumerationHint As String = "Select one or more server(s) to enumerate the shared folders and a server to view all the user/group accounts available."
    ''' <summary>
    ''' This is a Microsoft.VisualBasic.Collection, whose items are indexed from 1 and may be keyed.
    ''' It is Nothing until the form assigns one.
    ''' </summary>
    Private SelectedServers As Collection
    Private _currentServer As String
    Private _accountLookup As NTFSManagerCommon.ObjectTypeEnum
    Private _includeFilesWithParentPermissions As Boolean
    Private _importFilePath As String
    Private _serverName As String
    Private _accountName As String
    Private _folderPath As String
    Private _filePath As String
    Private _reportName As String
    Private _folderPath2 As String

    ''' <summary>
    ''' FileSystemRights, InheritanceFlags and PropagationFlags are flag enums that start at 0,
    ''' meaning no rights, no inheritance and no propagation. The security and rule objects start as
    ''' Nothing.
    ''' </summary>
    Private _fileSystemRights As FileSystemRights
    Private _directorySecurity As DirectorySecurity
    Private _folderAccessRule As FileSystemAccessRule
    Private _fileSecurity As FileSecurity
    Private _accessRule As FileSystemAccessRule
    ''' <summary>
    ''' This field starts at the enum's zero value, Allow, until it is assigned.
    ''' </summary>
    Private _accessControlType As AccessControlType
    Private _aceCount As Integer
    Private _inheritanceFlags As InheritanceFlags
    Private _propagationFlags As PropagationFlags

    Private _selectedDomain As String
    Private _selectedProfile As String
    Private _selectedAccountName As String
    Private _inputFromActionPane As Boolean
    Private _isAllPermissions As Boolean
    Private _managerSelectionInfo As PermissionManagerinfo
    Private _inputFromProgram As Boolean
    Const FolderInputHint As String = "Enter the full path of a shared folder/file. Click Add From to load the list of shares, Import to import a list of UNC folder paths from a text file."

    Private _isEvaluation As Boolean

    ''' <summary>
    ''' The list is Nothing until one is created, so it must be created before any string is added.
    ''' </summary>
    Private _permissionList As List(Of String)

    Private _selectedShare As String

    Private _failureCount As Integer

    ''' <summary>
    ''' With DebuggerNonUserCode, the debugger steps over this method by default.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes MyBase.Dispose run even if releasing the container throws, so
        ' the base Form still releases its own resources.
        Try
            ' disposing is False when the call comes from the finalizer, where other managed
            ' objects may already be finalized, so the container is only touched on an explicit
            ' Dispose. The Nothing check covers a form whose container was never created.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
End Namespace
