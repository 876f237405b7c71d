' Declares the controls and working state of a Windows Forms dialog whose hint texts cover picking
' domains, servers or a scan profile for reports and applying one domain list to several reports.
' Construction builds the controls through InitializeComponent, and Dispose releases the component
' container before handing off to the base form.
#Region "Imports directives"
Option Strict Off
Option Explicit On


#End Region

Namespace ReportScheduling
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class ShareSelectionForm
    Inherits System.Windows.Forms.Form

#Region "Declarations"

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' The controls are Public WithEvents so that methods with Handles clauses can attach to their
    ''' events and other code can reach them directly.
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

    Const HelpTopicKey As String = "NTFSMANAGER-Main-frmEnterpriseWithShare"
    ''' <summary>
    ''' These hints explain choosing domains and using Apply To, choosing a domain, servers or a
    ''' scan profile as the scan scope, and choosing a server to view its users and groups.
    ''' </summary>
    Const DomainSelectionHint As String = "Select one or more domains. Click on the Apply To button in order to apply the same list of domains for all the selected Reports."
    Const ScanScopeHint As String = "To generate the report for all servers in a domain, select the domain, or select a set of servers to restrict the domain scan. Or you may select a Scan Profile."
    Const ServerSelectionHint As String = "Select a server to view available users and groups."

    Private _isLoaded As Boolean
    Private _isApplying As Boolean
    Private _ignoreCheckChange As Boolean
    Private _ignoreNextClick As Boolean
    Private _isSelectionChanging As Boolean
    ''' <summary>
    ''' A Short count holds values only up to 32767.
    ''' </summary>
    Private _checkedNodeCount As Short
    Private _domainTrustWarningShown As Boolean
    Private _hasSelectedHostNode As Boolean
    Public gobjReportInfo As NTFSMANAGER.SearchInfo
    Private _allowDomainSelection As Boolean
    Private _checkAllShares As Boolean
    Private _hostInputOption As NTFSManagerCommon.ReportHostInputOptionEnum
    Private _profileName As String
    Private _scanOptions As NTFSManagerCommon.ScanProfileTypeEnum
    Public colSharedFoldersInfo As Collection

    Private _isSearching As Boolean = False
    ''' <summary>
    ''' Field initializers run before the constructor body, so _searchInfo already holds an instance
    ''' when InitializeComponent executes.
    ''' </summary>
    Private _searchInfo As NTFSMANAGER.SearchInfo = New NTFSMANAGER.SearchInfo()
    Private _currentPath As String = String.Empty
    Private _statusText As String = String.Empty
    Private _hasSharedFolders As Boolean = False
    Private _currentShare As SharedFolderOptions
    Private _shareList As System.Windows.Forms.ListView

#End Region

    ''' <summary>
    ''' DebuggerNonUserCode makes the debugger step over this designer-managed constructor.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Disposing is True only for an explicit Dispose call, so managed components are touched
        ' only on that path and not during finalization.
        If Disposing Then
            ' The container may never have been created, so it is checked for Nothing first.
            If Not (_components Is Nothing) Then
                _components.Dispose()
            End If
        End If
        ' The base call always runs, even when the container is Nothing, so the form releases its
        ' own resources.
        MyBase.Dispose(Disposing)
    End Sub

End Class
End Namespace
