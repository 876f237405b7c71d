' Partial Windows Forms dialog class that declares the controls for choosing domains, servers,
' shares and scan profiles, along with the form's private state. The controls are two-choice scan
' option radio buttons, three tree views, a profile combo box and action buttons. The constructor
' creates the controls through InitializeComponent, and Dispose releases the component container
' before handing off to the base form.
Imports NTFSManagerCommon
Imports NTFSManagerAnalyser

Namespace ShareSelection
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class ComputerTreeForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _componentContainer As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' Because these fields are WithEvents, assigning a control to one attaches every
    ''' Handles-clause handler for it, and reassigning the field detaches those handlers from the
    ''' previous control.
    ''' </summary>
    Public WithEvents cmdEditProfile As System.Windows.Forms.Button
    Public WithEvents optScanOption1 As System.Windows.Forms.RadioButton
    Public WithEvents cboScanProfiles As System.Windows.Forms.ComboBox
    Public WithEvents cmdNewProfile As System.Windows.Forms.Button
    Public WithEvents tvwEnterprise As System.Windows.Forms.TreeView
    Public WithEvents optScanOption0 As System.Windows.Forms.RadioButton
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents cmdApplyTo As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents FraSeparator As System.Windows.Forms.GroupBox
    Public WithEvents tvwSelected As System.Windows.Forms.TreeView
    Public WithEvents tvwApplyToReports As System.Windows.Forms.TreeView
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton

#Region "Variables"
    Private Const ScanFormKey As String = "NTFSMANAGER-Main-frmEnterpriseWithShare"
    Private Const ApplyToHelpText As String = "Select one or more domains. Click on the Apply To button in order to apply the same list of domains for all the selected Reports."
    Private Const ScanHelpText As String = "To generate the report for all servers in a domain, select the domain, or select a set of servers to restrict the domain scan. Or you may select a Scan Profile."

    Private Const ServerSelectionHint As String = "Select a server to view available users and groups."
    Private Const ShareSelectionHelpText As String = "View and select Shares and Folders available from computers displayed below."

    Private _formActivated As Boolean
    Private _isLoading As Boolean

    Private _checkboxClicked As Boolean
    Private _afterCheckPending As Boolean
    Private _isNodeChecked As Boolean
    ''' <summary>
    ''' Declared as Short, so this count cannot go above 32767 without an overflow.
    ''' </summary>
    Private _checkedNodeCount As Short
    Private _hasSelectedDomain As Boolean
    Private _hasSelectedHost As Boolean

    Public gobjReportInfo As NTFSMANAGER.SearchInfo

    Private _domainSelectionAllowed As Boolean
    Private _isScanRunning As Boolean

    Private _hostInputOption As NTFSManagerCommon.mVariables.ReportHostInputOptionEnum
    Private _scanProfileName As String

    Private _scanProfileType As NTFSManagerCommon.mVariables.ScanProfileTypeEnum

    Public colSharedFoldersInfo As Collection

    Private _hasChanges As Boolean = False
    ''' <summary>
    ''' Initialized inline, so this field is never Nothing before code replaces it, unlike
    ''' gobjReportInfo, which starts as Nothing.
    ''' </summary>
    Private _currentSearch As NTFSMANAGER.SearchInfo = New NTFSMANAGER.SearchInfo()

    Private _selectedProfileName As String = String.Empty
    Private _selectedServerName As String = String.Empty

    Private _isProfileEdited As Boolean = False

    Private _currentSharedFolder As SharedFolderInfo
    Private _sharedFolderList As ListView
    ''' <summary>
    ''' Field initializers such as this one run before the constructor body, which means the handler
    ''' exists before any control is created.
    ''' </summary>
    Private _dataHandler As New DataHandler
#End Region

    ''' <summary>
    ''' InitializeComponent must run first, because until it does every control field is Nothing.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Components are released only on an explicit Dispose (Disposing True), not on the
        ' finalizer path. The null check covers a container that was never created.
        If Disposing AndAlso _componentContainer IsNot Nothing Then
            _componentContainer.Dispose()
        End If
        ' The base form's Dispose runs in every case, so the form's own resources are freed even
        ' when there is no container.
        MyBase.Dispose(Disposing)
    End Sub
End Class
End Namespace
