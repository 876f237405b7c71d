' A Windows Forms dialog's designer half: it declares the form's controls and a set of private
' state fields, and supplies the constructor and the Dispose override. The constructor builds the
' base Form and then calls InitializeComponent. Dispose releases the _components container before
' handing off to the base class. Option Strict Off permits late binding and implicit narrowing
' conversions throughout the class.
Option Strict Off
Option Explicit On

Namespace ReportScheduling
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class AccountSelectionForm
	Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
	''' <summary>
	''' The base Form is constructed first, then InitializeComponent runs, so the control fields
	''' declared below can be used once the constructor returns.
	''' </summary>
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		' Disposing is True only for an explicit Dispose call, so owned managed components are
		' released only then and not during finalization.
		If Disposing Then
			' _components can be Nothing when no container-owned components were created; this
			' check keeps Dispose from failing in that case.
			If Not _components Is Nothing Then
				_components.Dispose()
			End If
		End If
		' The base call runs whichever branch was taken, so the Form's own resources are always
		' released.
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private _components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	''' <summary>
	''' Because these fields are declared WithEvents, Handles clauses can bind to them, and
	''' assigning a new control to a field moves those handlers to it.
	''' </summary>
	Public WithEvents Frame11 As System.Windows.Forms.GroupBox
	Public WithEvents cmdRefresh As System.Windows.Forms.Button
	Public WithEvents cmdClose As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents Frame10 As System.Windows.Forms.GroupBox
	Public WithEvents cmdPreview As System.Windows.Forms.Button
	Public WithEvents cmdExport As System.Windows.Forms.Button
	Public WithEvents ImgListTvw As System.Windows.Forms.ImageList
	Public WithEvents cmdImportFolderUNCPathFromFile As System.Windows.Forms.Button
	Public WithEvents chkHideIdenticalPermissions As System.Windows.Forms.CheckBox
	Public WithEvents chkSelectAllFolders As System.Windows.Forms.CheckBox
	Public WithEvents cmdEditFolderSettings As System.Windows.Forms.Button
	Public WithEvents txtFolderPath As System.Windows.Forms.TextBox
	Public WithEvents cmdAddFolder As System.Windows.Forms.Button
	Public WithEvents lvwFolders As System.Windows.Forms.ListView
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents frFolders As System.Windows.Forms.Panel
	Public WithEvents txtCurrentlyProcessedFolderName As System.Windows.Forms.TextBox
	Public WithEvents txtStatus As System.Windows.Forms.TextBox
	Public WithEvents lblStatus As System.Windows.Forms.Label
	Public WithEvents frStatus As System.Windows.Forms.Panel
	Public WithEvents frSettings As System.Windows.Forms.Panel
	Public WithEvents tvwInput As System.Windows.Forms.TreeView
	Public WithEvents txtTitle As System.Windows.Forms.TextBox
	Public WithEvents lblTitle As System.Windows.Forms.Label
	Public WithEvents frInput As System.Windows.Forms.Panel
	Public WithEvents cmdRemove As System.Windows.Forms.Button
	Public WithEvents Frame2 As System.Windows.Forms.Panel
	Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
#End Region 

	Private Const _wizardSettingsKey As String = "NTFSMANAGER-Main-BuiltinReportWizard"

	Private _reportName As String
	Private _selectedDomain As String
	Private _reportPath As String
	Const _domainHelpText As String = "You can either generate the report across domains by selecting All Domains or for a specific domain"
	''' <summary>
	''' Short fields hold values from -32768 to 32767 and start at 0, Boolean fields start False,
	''' and String fields start as Nothing.
	''' </summary>
	Private _currentStep As Short
	Private _currentStep2 As Short
	Private _isLoaded As Boolean
	Private _isValid As Boolean
	Private _checkedCount As Short
	Private _checkedCriteria1Count As Short
	Private _checkedAccountCount As Short
	Private _domainCheckedCount As Short
	Private _minSelection As Short
	Private _columnWidth As Short
	Private _savedSharedCount As Short
	Private _isOnlyDomainReport As Boolean
	Private _isDirty As Boolean
	Private _collectFlag As Boolean

	Const _sharesKeyword As String = "shares"
	Const _domainControllerKeyword As String = "dc"
	''' <summary>
	''' _defaultScope is typed Short and has the value 1.
	''' </summary>
	Const _defaultScope As Short = 1
	Const _serverHelpText As String = "Select one or more server(s) to enumerate the shared folders and a server to view all the user/group accounts available."
	''' <summary>
	''' A Microsoft.VisualBasic.Collection indexes from 1, and this field stays Nothing until a
	''' collection is created and assigned.
	''' </summary>
	Private _folderOptions As Collection
	Private _lastSelectedName As String
	''' <summary>
	''' Until it is assigned, this enum field holds the value 0.
	''' </summary>
	Private _reportObjectType As NTFSManagerCommon.ObjectTypeEnum
	Private _isProcessing As Boolean
	Private _currentFolder As String
	Private _selectedAccount As String
	Private _selectedGroup As String
	Private _selectedShare As String

End Class
End Namespace
