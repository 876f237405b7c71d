' Declares the controls and private state of a tabbed Windows Forms dialog with Back, Next and
' Cancel buttons, along with its constructor and its disposal. Field initializers run before the
' constructor calls InitializeComponent. This means the status updater, the dictionaries, the
' lists and the extra list views already exist before any control is built or any handler wired to
' a control can fire. Dispose releases the components container first and then hands off to the
' base Form.
Imports VB = Microsoft.VisualBasic
Imports Pelvera.NTFSManager.Common
Imports Pelvera.NTFSManager.HTMLReports
Imports Pelvera.Windows.Application.UI
Imports Pelvera.Common.Utilities
Imports Microsoft.VisualBasic.Compatibility
Imports Pelvera.NTFSManager.DomainScanner
Imports Pelvera.NTFSManager.Analyser
Imports Pelvera.NTFSManager.ShareManager
Imports Pelvera.NTFSManager.Email
Imports Pelvera.NTFSManager.NTFSPermissionManager
Imports Pelvera.NTFSManager.Lib
Imports System.Security.AccessControl

Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each control below is declared WithEvents. Any method with a Handles clause naming one of
    ''' them is attached when InitializeComponent assigns that control, and it is detached again if
    ''' the field is later reassigned.
    ''' </summary>
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents lstFolderPath As System.Windows.Forms.ListView
    Friend WithEvents FolderPath As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents txtSourceFolderPath As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnRemoveTarget As System.Windows.Forms.Button
    Friend WithEvents lstTargetFolderPath As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnAddTarget As System.Windows.Forms.Button
    Friend WithEvents txtTargetFolderPath As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents lstSelectAccounts As System.Windows.Forms.ListView
    Friend WithEvents AccountName As System.Windows.Forms.ColumnHeader
    Friend WithEvents AccessType As System.Windows.Forms.ColumnHeader
    Friend WithEvents Security As System.Windows.Forms.ColumnHeader
    Friend WithEvents IsInherited As System.Windows.Forms.ColumnHeader
    Friend WithEvents ApplyTo As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents chkReplaceChild As System.Windows.Forms.CheckBox
    Friend WithEvents chkInheritanceRule As System.Windows.Forms.CheckBox
    Friend WithEvents rdoRemove As System.Windows.Forms.RadioButton
    Friend WithEvents rdoAddSelected As System.Windows.Forms.RadioButton
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage7 As System.Windows.Forms.TabPage
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TabPage8 As System.Windows.Forms.TabPage
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents btnAddFrom As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents btnTargetImport As System.Windows.Forms.Button
    Friend WithEvents btnTargetAddFrom As System.Windows.Forms.Button
    Friend WithEvents txtTempDesc As System.Windows.Forms.TextBox
    Friend WithEvents txtTempName As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents chkSelectAll As System.Windows.Forms.CheckBox
    Friend WithEvents cmbScanProfile As System.Windows.Forms.ComboBox
    Friend WithEvents cmbScanProfileTarget As System.Windows.Forms.ComboBox
    Friend WithEvents btnAddSourcefolderinfo As System.Windows.Forms.Button
    Friend WithEvents btnAddTargetfolderinfo As System.Windows.Forms.Button
    Friend WithEvents cmdShareProfileInfo As System.Windows.Forms.Button
    Friend WithEvents cmbShareProfileInformation As System.Windows.Forms.Button
    Friend WithEvents btnimportinfo As System.Windows.Forms.Button
    Friend WithEvents btnInfoImport As System.Windows.Forms.Button
    Friend WithEvents cmdReplaceAllAccinfo As System.Windows.Forms.Button
    Friend WithEvents cmdremovechildexplicit As System.Windows.Forms.Button
    Friend WithEvents SummaryRichTextBox As System.Windows.Forms.RichTextBox
    ''' <summary>
    ''' Each ToolTip is a separate component with its own delay and display settings, so text set
    ''' for a control on one tooltip does not appear through another.
    ''' </summary>
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents info As System.Windows.Forms.ToolTip
    Friend WithEvents cmdviewchildExplicit As System.Windows.Forms.Button
    Friend WithEvents btnShowExistChildpermissions As System.Windows.Forms.Button
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip3 As System.Windows.Forms.ToolTip
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents PnlexistingAccountRule As System.Windows.Forms.Panel
    Friend WithEvents cmdAddpermission As System.Windows.Forms.Button
    Friend WithEvents cmdReplaceexistAcc As System.Windows.Forms.Button
    Friend WithEvents rdoReplace As System.Windows.Forms.RadioButton
    Friend WithEvents rdoAdd As System.Windows.Forms.RadioButton
    Friend WithEvents pnlAdvancedrule As System.Windows.Forms.Panel
    Friend WithEvents rdoAllowInheritance As System.Windows.Forms.RadioButton
    Friend WithEvents rdoBlockInheritance As System.Windows.Forms.RadioButton
    Friend WithEvents pnlDenyInheritance As System.Windows.Forms.Panel
    Friend WithEvents cmdRemoveinherit As System.Windows.Forms.Button
    Friend WithEvents rdoRemoveInheritance As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCopyInheritance As System.Windows.Forms.RadioButton
    Friend WithEvents cmdCopyinherit As System.Windows.Forms.Button
    Friend WithEvents cmdAllowinherit As System.Windows.Forms.Button
    Friend WithEvents chkSelectInheritOnly As System.Windows.Forms.CheckBox
    Friend WithEvents chkSelectExplicitOnly As System.Windows.Forms.CheckBox
    Friend WithEvents btnInfoSelectInheritPermissions As System.Windows.Forms.Button
    Friend WithEvents btnInfoSelectExplicitOnly As System.Windows.Forms.Button
    Friend WithEvents ChkIncludeDescendants As System.Windows.Forms.CheckBox
    Friend WithEvents btnIncludeDescendantsInfo As System.Windows.Forms.Button

#Region "Private Variables"

    ''' <summary>
    ''' Both strings are compile-time constants, so they are substituted at each use and cannot
    ''' differ between form instances.
    ''' </summary>
    Private Const HelpTopicKey As String = "NTFSMANAGER-Main-frmCopyPermissionWizard"
    Private Const DOMAIN_REPORT_MSG As String = "You can either generate the report across domains by selecting All Domains or for a specific domain"
#End Region

    ''' <summary>
    ''' The explicit False initializers match the Boolean default, so flags without one, such as
    ''' _isBusy and _isLoadingAccounts, also start False.
    ''' </summary>
    Private _initialized As Boolean = False
    ''' <summary>
    ''' _currentStep is a Short, so it starts at 0 and cannot exceed 32767.
    ''' </summary>
    Private _currentStep As Short
    Private _isBusy As Boolean
    Private _hasChanges As Boolean = False
    ''' <summary>
    ''' SearchCollection is a Visual Basic Collection, which indexes from 1 rather than 0, and it
    ''' stays Nothing until it is assigned.
    ''' </summary>
    Private SearchCollection As Collection
    Private _isUpdating As Boolean = False
    Private _isReportMode As Boolean = False
    ''' <summary>
    ''' _searchInfo is created along with the form instance, so it is not Nothing at construction
    ''' time.
    ''' </summary>
    Private _searchInfo As New SearchInfo
    Private _permissionManagerInfo As NTFSManagerCommon.PermissionManagerinfo
    Private _isLoadingAccounts As Boolean
    Private _isProcessing As Boolean = False
    Private ReportPath As String = String.Empty
    Private _targetFolder As String = String.Empty
    Private _reportFileName As String = String.Empty
    ''' <summary>
    ''' _activeListView has no initializer and starts as Nothing. PrimaryListView and
    ''' SecondaryListView, by contrast, each get their own new ListView when the form is
    ''' constructed.
    ''' </summary>
    Private _activeListView As ListView
    Private PrimaryListView As New ListView
    Private SecondaryListView As New ListView
    Private _profileComboBox As ComboBox
    Private _importFilePath As String
    Private _checkedCount As Integer
    Private _targetFolderCount As Integer
    Private _currentItemIndex As Integer
    Private _targetIndex As Integer
    Private _currentItemName As String
    Private _selectedTargetPath As String
    Private _rightsText As String
    Private _selectedItem As ListViewItem
    ''' <summary>
    ''' _currentRights uses the FileSystemRights flags enum and starts at zero, which matches no
    ''' single named right. Individual rights combine bitwise into one value.
    ''' </summary>
    Private _currentRights As FileSystemRights
    Private _explicitEntryCount As Integer
    Private _accountCount As Integer
    Private _explicitCheckedCount As Integer
    Private _explicitCount As Integer
    Private _isSummaryShown As Boolean
    ''' <summary>
    ''' The updater is built with the False argument during field initialization, before
    ''' InitializeComponent runs. Because the field is WithEvents, handlers declared with Handles
    ''' objStatusUpdater are bound as soon as the object is assigned, and they follow any
    ''' replacement object.
    ''' </summary>
    Private WithEvents objStatusUpdater As New ProcessStatusUpdater(False)
    Private _stepTitles As New System.Collections.Generic.Dictionary(Of Integer, String)
    Private IsDirty As Boolean
    ''' <summary>
    ''' Both account maps start empty rather than Nothing, so lookups and ContainsKey calls succeed
    ''' before any data is loaded. Dictionary.Add throws on a duplicate key, whereas assigning
    ''' through the indexer overwrites the existing value.
    ''' </summary>
    Private _sourceAccountMap As New Dictionary(Of String, String)
    Private _targetAccountMap As New Dictionary(Of String, String)
    Private _hasSelectedAccounts As Boolean = False
    Private _isFinished As Boolean = False
    Private _isValidated As Boolean
    Private _isDirty As Boolean = False
    Private _pageIndex As Integer = 0
    ''' <summary>
    ''' _pendingFolders starts as an empty list, so Count is 0 and iterating it does nothing until
    ''' folders are added.
    ''' </summary>
    Private _pendingFolders As New List(Of String)
    ''' <summary>
    ''' _permissionsListView, _aceTypesList and _applyOnList start as Nothing.
    ''' _childPermissionsListView, by contrast, gets its own ListView at construction.
    ''' </summary>
    Private _permissionsListView As ListView
    Private _childPermissionsListView As New ListView
    Private _aceTypesList As ListView
    Private _applyOnList As ListView
    ''' <summary>
    ''' _copyIndex and _processedCount start at 0 like the other Integer counters above.
    ''' </summary>
    Private _copyIndex As Integer
    Private _processedCount As Integer

    ''' <summary>
    ''' Calling InitializeComponent here creates and lays out every control declared above. Any code
    ''' in the constructor that touches a control must come after this call, because the fields are
    ''' Nothing until then.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Form disposal run even if disposing the components
        ' container throws.
        Try
            ' A False disposing argument means the call comes from finalization, so managed
            ' components are skipped. The Nothing check covers a form whose container was never
            ' created.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
