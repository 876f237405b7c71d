' Holds the designer-generated half of a Windows Forms dialog: the child controls, the dialog's
' state fields and their starting values, named constants, native Windows API declarations, the
' constructor and the Dispose override. Each control is declared Friend WithEvents, so Handles
' clauses in the class can attach to it and stay attached when the field is reassigned. The
' constructor's only step is InitializeComponent, which builds the controls and registers designer
' components with _components. Dispose then releases that container before the base Form cleans up
' its own window and child controls.
#Region "NameSpaces"
#Region "References"
Imports VssLic
Imports Microsoft.Win32
Imports Pelvera.ReportViewer.Manager
Imports Pelvera.NTFSManager.Common
Imports Pelvera.NTFSManager.Analyser
Imports Pelvera.NTFSManager.DomainScanner
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports NTFSManagerDomainScanner
Imports Pelvera.Windows.Application.UI
#End Region
#End Region
Imports System.Security.Permissions
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.ComponentModel
Imports System.Threading
Imports System.Runtime.InteropServices
Imports Pelvera.Windows.Management
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.PowerPacks
Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmPermissionsModifier
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Friend WithEvents means any code in the same assembly can reach these controls, and
    ''' assigning a new control to a field moves its Handles subscriptions to the new instance.
    ''' </summary>
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents UpdateButton As System.Windows.Forms.Button
    Friend WithEvents ChecklistImages As System.Windows.Forms.ImageList
    Friend WithEvents ModifierPanel As System.Windows.Forms.Panel
    Friend WithEvents MainSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents DirectoryPanel As System.Windows.Forms.Panel
    Friend WithEvents ContentSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents AccountsSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents PnlAllpermissions As System.Windows.Forms.Panel
    Friend WithEvents BasicPermissionsPanel As System.Windows.Forms.Panel
    Friend WithEvents BasicPermissionGrid As System.Windows.Forms.DataGridView
    Friend WithEvents AdvancedPermissionPanel As System.Windows.Forms.Panel
    Friend WithEvents PermissionsSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents ApplyOntoLabel As System.Windows.Forms.Label
    Friend WithEvents ImmediateDirCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ExtraPermissionPanel As System.Windows.Forms.Panel
    Friend WithEvents FirstImageColumn As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents SecondImageColumn As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents ThirdImageColumn As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents FourthImageColumn As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents BasicPermissionTextColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BasicAllowColumn As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents BasicDenyColumn As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents BasicAllowTagColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BasicDenyTagColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents EnterpriseTree As System.Windows.Forms.TreeView
    Friend WithEvents FolderBrowser As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ControlSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents BasicCancelButton As System.Windows.Forms.Button
    Friend WithEvents BasicUpdateButton As System.Windows.Forms.Button
    Friend WithEvents BasicControlPanel As System.Windows.Forms.Panel
    Friend WithEvents TreeContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents RefreshPopupMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddDomainButton As System.Windows.Forms.Button
    Friend WithEvents DomainLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents AccountLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MainLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ItemCountLabel As System.Windows.Forms.Label
    Friend WithEvents AllAccountsPanel As System.Windows.Forms.Panel
    Friend WithEvents AccountsPanel As System.Windows.Forms.Panel
    Friend WithEvents PermissionLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SecondaryLabel As System.Windows.Forms.Label
    Friend WithEvents BasicAccountsSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents BasicAccountsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents AdvancedAccountsPanel As System.Windows.Forms.Panel
    Friend WithEvents AdvancedAccountsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents AdvancedAccountLabelPanel As System.Windows.Forms.Panel
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents AllowInheritanceCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents RemoveAccountButton As System.Windows.Forms.Button
    Friend WithEvents ButtonLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents HelpToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ToolbarLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GrantButton As System.Windows.Forms.Button
    Friend WithEvents RefreshDomainButton As System.Windows.Forms.Button
    Friend WithEvents ToolbarButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolsBar As System.Windows.Forms.ToolStrip
    Friend WithEvents AddDomainsToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RefreshToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents AddDomainsCommandButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolbarSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RefreshCommandButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents AdvancedPermissionGrid As System.Windows.Forms.DataGridView
    Friend WithEvents PermissionTextColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AllowColumn As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents DenyColumn As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents AllowTagColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DenyTagColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BasicColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IndexValueColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BasicAccountOptionPanel As System.Windows.Forms.Panel
    Friend WithEvents OptionsLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents AddAdvancedAccountButton As System.Windows.Forms.Button
    Friend WithEvents RemoveAdvancedAccountButton As System.Windows.Forms.Button
    Friend WithEvents AddBasicAccountButton As System.Windows.Forms.Button
    Friend WithEvents SecondaryPanel2 As System.Windows.Forms.Panel
    Friend WithEvents PrimaryPanel As System.Windows.Forms.Panel
    Friend WithEvents AccountOptionsLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OptionsSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents AccountNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AceTypeColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents InheritanceTypeColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IndexBasicColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SidValueColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RightsOptionComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ReplaceButton As System.Windows.Forms.Button
    Friend WithEvents ReplaceAdvancedButton As System.Windows.Forms.Button
    Friend WithEvents OwnerNameLabel As System.Windows.Forms.Label
    Friend WithEvents ShapeHost As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents SeparatorLine As Microsoft.VisualBasic.PowerPacks.LineShape

    ''' <summary>
    ''' Public Const, so other assemblies copy this value into their own code when they compile;
    ''' changing it means recompiling every project that uses it.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSManager-Main-frmPermissionsModifier"

#Region "Declaration"
#Region "Bool"
    ''' <summary>
    ''' These three flags start False, so a freshly constructed form reports no initialization, no
    ''' pending changes and no update in progress until code sets them.
    ''' </summary>
    Private _isInitialized As Boolean = False
    Private _hasChanges As Boolean = False
    Private _isUpdating As Boolean = False
#End Region

    Private _permissionInfo As NTFSManagerCommon.PermissionManagerinfo

#Region "List"
    ''' <summary>
    ''' Each list is created at declaration, so none of them is Nothing once the form exists, and
    ''' Add or Count can be called without a null check.
    ''' </summary>
    Private _pendingAccounts As List(Of String) = New List(Of String)
    Private _pendingAllowRights As List(Of String) = New List(Of String)
    Private _pendingDenyRights As List(Of String) = New List(Of String)
    Private _basicRightsList As List(Of String) = New List(Of String)
    Private _advancedRightsList As List(Of String) = New List(Of String)
#End Region

#Region "String"
    ''' <summary>
    ''' These two start as Nothing, unlike the String.Empty fields further down. VB's = operator
    ''' treats Nothing and "" as equal, but an Is Nothing test is True only for these two.
    ''' </summary>
    Private _currentFolderPath As String = Nothing
    Private _popupFolderPath As String = Nothing
#End Region

    Private _workerThread As Thread
    ''' <summary>
    ''' Keys are Int16, so an Integer key must fit in -32768..32767 and be narrowed explicitly under
    ''' Option Strict.
    ''' </summary>
    Private _rightsNames As Dictionary(Of Int16, String) = New Dictionary(Of Int16, String)

#Region "Object"
    ''' <summary>
    ''' Typed as Object, so any member access on these is late bound and is only checked at run
    ''' time.
    ''' </summary>
    Private _savedState As Object = Nothing
    Private _selectedItem As Object = Nothing
#End Region

    Private _importFilePath As String = Nothing

#Region "Node"
    ''' <summary>
    ''' Holds a reference to one TreeNode. It is not created here and stays Nothing until assigned.
    ''' </summary>
    Private RootNode As TreeNode
#End Region

    Private _folderPath As String = String.Empty
    Private _targetDomain As String = String.Empty
    Private _computerName As String = String.Empty
    Private _accountName As String = String.Empty
    Private _selectedNodePath As String = String.Empty

    ''' <summary>
    ''' Built by a field initializer, so this object already exists when the constructor's
    ''' InitializeComponent call runs. WithEvents lets Handles clauses on this class receive its
    ''' events.
    ''' </summary>
    Private WithEvents statusupdater As ProcessStatusUpdater = New ProcessStatusUpdater(False)

    ''' <summary>
    ''' Neither progress dialog controller is created here; both stay Nothing until assigned, and
    ''' WithEvents rewires their handlers on each assignment.
    ''' </summary>
    Friend WithEvents _processingDialog As ReportScheduling.ProgressDialogController
    Friend WithEvents _updateDialogForm As ReportScheduling.ProgressDialogController

    Private _ownerName As String = String.Empty
    Private _ownerSid As String = String.Empty
    Private _currentUncPath As String = String.Empty
    Private _objectPath As String
    Private _lastError As String
    Private _searchText As String
    Private _savedResult As Object = Nothing
    Private _pendingText As String = String.Empty
    ''' <summary>
    ''' The separator defaults to a comma; code that joins or splits text on it sees a comma unless
    ''' this field is changed first.
    ''' </summary>
    Private _listSeparator As String = ","
    Private _evalWarningShown As Boolean = False

#Region "declaration for Regitry values "
    ''' <summary>
    ''' The message ends with a space, so any text appended directly after it is already separated.
    ''' </summary>
    Public Const NO_REPORT As String = "No saved search(s) found. "
    ''' <summary>
    ''' Holds only a subkey path with no hive, so it must be opened under a root such as
    ''' Registry.LocalMachine or Registry.CurrentUser. The Uninstall key is where Windows lists
    ''' installed programs.
    ''' </summary>
    Public Const DEFAULT_REGISTRY_PATH As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"
    Private _registryPath As String = String.Empty
    Private _registryFolders As String = String.Empty
    ''' <summary>
    ''' Created empty at declaration, like the name list below, so it is never Nothing while the
    ''' form is alive.
    ''' </summary>
    Private _indexList As List(Of Integer) = New List(Of Integer)
    Private _selectedNames As List(Of String) = New List(Of String)
    Private _fallbackFolderPath As String = String.Empty
    Private _selectedSid As String
    Private _userSid As SecurityIdentifier
    Private _selectedRowIndex As Integer
    ''' <summary>
    ''' Both dictionaries map an integer key to a string, and both start empty. Adding a key that is
    ''' already present throws ArgumentException, while assigning through the indexer overwrites the
    ''' old value.
    ''' </summary>
    Private _rowNames As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
    Private _columnNames As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
    Private _retryCount As Integer
    Private _inheritanceText As String
    Private _isSearching As Boolean
    Private _searchResults As List(Of String) = New List(Of String)
    Private _isLicensed As Boolean
#End Region

    ''' <summary>
    ''' Public Const, so callers in other assemblies copy the literal 25 at compile time and do not
    ''' see a change here until they are rebuilt.
    ''' </summary>
    Public Const EvalRestrictionvalue As Integer = 25

#Region "Declaration For Generate Report"
    ''' <summary>
    ''' Selection info used for generating the report
    ''' </summary>
    Public Property BRSelectionInfoObject As NTFSManagerCommon.PermissionManagerinfo = New NTFSManagerCommon.PermissionManagerinfo()
#End Region

    ''' <summary>
    ''' BasicFlag (1), AdvancedFlag (8) and ExtraFlag (16) are distinct single bits, so they can be
    ''' combined with Or and tested one at a time with And. DefaultFlag also equals 1, so any test
    ''' for it matches BasicFlag too.
    ''' </summary>
    Private Const BasicFlag As Integer = 1
    Private Const AdvancedFlag As Integer = 8
    Private Const ExtraFlag As Integer = 16
    Private Const DefaultFlag As Integer = 1
    Private Const NoneValue As Integer = 0

    Private _isBasicMode As Boolean
    Private _ignoreKeyboardInput As Boolean
    Private _allowInheritance As Boolean
    Private _applyToChildren As Boolean
    Private _isAccountAdded As Boolean
    ''' <summary>
    ''' Declared as Short, so the count tops out at 32767 and an increment beyond that raises
    ''' OverflowException under VB's default checked arithmetic.
    ''' </summary>
    Private _checkedNodeCount As Short
    Private _isRefreshing As Boolean
    Private _isConfirmed As Boolean

    'Collection for storing modifier report info
    Public gobjReportInfo As SearchInfo = New SearchInfo

    Private _isSelectingFolder As Boolean
    Private _isSharedFolder As Boolean
    Private _folderInfo As NTFSManagerCommon.ReportHostInputOptionEnum
    Private _folderPath2 As String
    Private _rightsInfo As NTFSManagerCommon.ScanProfileTypeEnum
    ''' <summary>
    ''' Not created here, so it is Nothing until something assigns it. A VB Collection is indexed
    ''' from 1, not 0.
    ''' </summary>
    Public colSharedFoldersInfo As Collection
    Private _isClosing As Boolean = False
    Private _searchKeyword As String = String.Empty
    Private _domainFilter As String = String.Empty
    Private _isPopulated As Boolean = False
#End Region

#Region "API Declarations"
    ''' <summary>
    ''' Auto resolves to the Unicode ConvertSidToStringSidW on NT-based Windows. The string that
    ''' comes back through ptrSid is allocated by the system and must be released with LocalFree
    ''' after it has been read, for example through Marshal.PtrToStringAuto.
    ''' </summary>
    Public Declare Auto Function ConvertSidToStringSid Lib "advapi32.dll" (ByVal pSID As IntPtr, ByRef ptrSid As IntPtr) As Boolean

    ''' <summary>
    ''' cbSid and cchReferencedDomainName are passed ByRef because the API reads them as buffer
    ''' sizes and writes back the sizes it needs. A call with buffers that are too small fails and
    ''' reports those sizes, so a second call can succeed. peUse receives the kind of account that
    ''' was found.
    ''' </summary>
    Private Declare Auto Function LookupAccountName Lib "advapi32.dll" (ByVal lpSystemName As String, ByVal lpAccountName As String, ByVal psid As IntPtr, ByRef cbSid As Integer, ByVal lpReferencedDomainName As String, ByRef cchReferencedDomainName As Integer, ByRef peUse As Integer) As Boolean

    ''' <summary>
    ''' The alias binds this declaration to the ANSI LookupAccountSidA export, so account and domain
    ''' names come back in the system code page, not UTF-16. The SID is passed as its raw byte form.
    ''' </summary>
    Public Declare Function LookupAccountSid Lib "advapi32.dll" Alias "LookupAccountSidA" (ByVal systemName As String, ByVal psid() As Byte, ByVal accountName As String, ByRef cbAccount As Integer, ByVal domainName As String, ByRef cbDomainName As Integer, ByRef use As Integer) As Boolean

    ''' <summary>
    ''' Returns a Win32 error code, where zero means the connection succeeded, instead of a Boolean.
    ''' Auto selects WNetAddConnection3W. The NETRESOURCE structure is passed ByRef as a struct, so
    ''' its layout must match the native definition.
    ''' </summary>
    Private Declare Auto Function WNetAddConnection3 Lib "mpr.dll" (ByVal hwndOwner As IntPtr, _
    <MarshalAs(UnmanagedType.Struct)> ByRef lpNetResource As NTFSManagerCommon.Utilities.NETRESOURCE, ByVal lpPassword As String, _
    ByVal lpUserName As String, ByVal dwFlags As Integer) As Integer

    ''' <summary>
    ''' Returns a Win32 error code with zero for success. When bForce is True, the connection is
    ''' removed even if files or jobs on it are still open.
    ''' </summary>
    Private Declare Auto Function WNetCancelConnection2 Lib "mpr.dll" (ByVal lpName As String, _
    ByVal dwFlags As Integer, ByVal bForce As Boolean) As Integer
#End Region

    ''' <summary>
    ''' InitializeComponent must run before any other code touches a control field, because until it
    ''' runs every control reference is Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base Form is disposed even if releasing the component
        ' container throws.
        Try
            ' Components are released only when disposing is True. A False value means a finalizer
            ' is running, and other managed objects may already be finalized, so they must not be
            ' touched.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' The base call releases the window handle and the child controls, so it must run last
            ' and must run in both the disposing and the finalizer case.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
