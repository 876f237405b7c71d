' Declares the controls, constants and state fields of a Windows Forms wizard window, together
' with the logic that releases its resources. The controls are held as WithEvents fields so that
' event handlers can be bound to them with Handles clauses. The constants hold a help-lookup key,
' hint text and a public report identifier. The private fields record wizard steps, counts, sort
' settings, flags, paths and selections. Dispose releases the designer component container before
' handing off to the base Form.
Imports Pelvera.Win32
Imports Pelvera.Permissions
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.Win32
Imports Pelvera.Common.Utilities

Imports System.Management
Imports VB = Microsoft.VisualBasic

Imports System.IO

Imports Constants = Pelvera.Win32.FileOperations.Constants
Imports Pelvera.Win32.Common
Imports Pelvera.Win32.FileOperations
Imports pelvera.win32.common.commonutilities
Imports Constants1 = Pelvera.Win32.Constants

Imports NTFSMANAGER.Commonfunctions
Imports Pelvera.Windows.Application
Imports C = Pelvera.Win32.FileOperations.Constants


Imports W = Pelvera.Win32.FileOperations.FileOperation

Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmPowerSearchWizard
	Inherits System.Windows.Forms.Form

	'Required by the Windows Form Designer
	Private _components As System.ComponentModel.IContainer

	''' <summary>
	''' Each control is declared WithEvents, so a Handles clause can bind to its events; assigning a
	''' new instance to one of these fields moves those bindings to the new control.
	''' </summary>
	Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
	Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
	Friend WithEvents lblDescription As System.Windows.Forms.Label
	Friend WithEvents Sep2 As System.Windows.Forms.TableLayoutPanel
	Friend WithEvents AddServer As System.Windows.Forms.Button
	''' <summary>
	''' Three separate ToolTip components are declared (ToolTip1, ToolTip2 and info), and each keeps
	''' its own text per control, so text set through one does not appear through another.
	''' </summary>
	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
	Friend WithEvents chkFiles As System.Windows.Forms.CheckBox
	Friend WithEvents pnlPermissions As System.Windows.Forms.Panel
	Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
	Friend WithEvents chkAllow As System.Windows.Forms.CheckBox
	Friend WithEvents chkDeny As System.Windows.Forms.CheckBox
	Friend WithEvents chkAllowInherited As System.Windows.Forms.CheckBox
	Friend WithEvents chkDenyInherited As System.Windows.Forms.CheckBox
	Friend WithEvents chkExactPerms As System.Windows.Forms.CheckBox
	Friend WithEvents pnlReportName As System.Windows.Forms.Panel
	Friend WithEvents txtReportDecription As System.Windows.Forms.TextBox
	Friend WithEvents txtReportName As System.Windows.Forms.TextBox
	Friend WithEvents Label10 As System.Windows.Forms.Label
	Friend WithEvents Label11 As System.Windows.Forms.Label
	Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
	Friend WithEvents trvAdvancedPermissions As System.Windows.Forms.TreeView
	Friend WithEvents cboSavedUserProfiiles As System.Windows.Forms.ComboBox
	Friend WithEvents cmdLoadDomainAccounts As System.Windows.Forms.Button
	Friend WithEvents cmdUserAcctInfo As System.Windows.Forms.Button
	Friend WithEvents cmdAdUserAccounts As System.Windows.Forms.Button
	Friend WithEvents txtSpecifyAccountName As System.Windows.Forms.TextBox
	Friend WithEvents cmdLoadLocalAccounts As System.Windows.Forms.Button
	Friend WithEvents cmdRemoveAccounts As System.Windows.Forms.Button
	Friend WithEvents cmdBrowse As System.Windows.Forms.Button
	Friend WithEvents trvBasicPermissions As System.Windows.Forms.TreeView
	Friend WithEvents optAdvPermission As System.Windows.Forms.RadioButton
	Friend WithEvents optBasicPermission As System.Windows.Forms.RadioButton
	Friend WithEvents optShowExplicit As System.Windows.Forms.RadioButton
	Friend WithEvents optShowInherited As System.Windows.Forms.RadioButton
	Friend WithEvents optShowBoth As System.Windows.Forms.RadioButton
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Friend WithEvents Button1 As System.Windows.Forms.Button
	Friend WithEvents Label5 As System.Windows.Forms.Label
	Friend WithEvents Label7 As System.Windows.Forms.Label
	Friend WithEvents lblSpecifyAccountName As System.Windows.Forms.Label
	Friend WithEvents info As System.Windows.Forms.ToolTip
	Friend WithEvents cmdShareProfileInfo As System.Windows.Forms.Button
	Friend WithEvents cboSavedShareProfiles As System.Windows.Forms.ComboBox

	''' <summary>
	''' Kept as a literal constant, so any lookup that matches on this key must use the identical
	''' string.
	''' </summary>
	Private Const FormHelpKey As String = "NTFSMANAGER-Main-frmPowerSearchWizard"
	Private Const AllDomainsHint As String = "You can either generate the report across domains by selecting All Domains or for a specific domain"
	''' <summary>
	''' Public, unlike the other constants, and Const members are implicitly Shared, so code outside
	''' the form can read this identifier without creating a form instance.
	''' </summary>
	Public Const REPORT_ID As String = "Report255"

	''' <summary>
	''' These counters and positions are Short (Int16), so they hold only values from -32768 to
	''' 32767; under Visual Basic's default overflow checking, assigning a value beyond that range
	''' throws an OverflowException.
	''' </summary>
	Dim _currentStep As Short
	Dim _currentStep2 As Short
	Dim _isInitialized2 As Boolean
	Dim _isNavigating As Boolean
	Dim _selectedServerCount As Short
	Dim _selectedFolderCount As Short
	Dim _accountCount As Short
	Dim _pageCount As Short
	Dim _maxRows As Short
	Dim _sortColumn As Short
	Dim _sortOrder As Short
	Dim _sortAscending As Boolean
	Dim _isSearching As Boolean
	Dim _isDirty As Boolean
	Dim _isInitialized As Boolean

	Private Const SharesSource As String = "shares"
	Private Const DomainControllerKey As String = "dc"
	''' <summary>
	''' Typed Short to match the step fields above, so comparing or assigning it to them needs no
	''' conversion.
	''' </summary>
	Private Const InitialStep As Short = 1

	Private Const SelectServerHint As String = "Select one or more server(s) to enumerate the shared folders and a server to view all the user/group accounts available."
	''' <summary>
	''' Uses the Visual Basic Collection, whose items are indexed from 1 rather than 0 and may
	''' optionally carry string keys; it is created as the form is constructed.
	''' </summary>
	Private _collectedFolders As New Collection
	Dim _selectedServer As String
	Dim _reportProfile As NTFSManagerCommon.ObjectTypeEnum
	Dim _showParentPermissionWarning As Boolean
	Dim _importFilePath As String
	Dim _selectedDomain As String
	Dim _reportFolder As String
	Dim _outputPath As String
	Dim _isInputFromActionPane As Boolean
	Dim _isAdvancedMode As Boolean
	Dim _builtinReportSelection As BuiltinReportSelectionInfo
	Dim _hasUnsavedChanges As Boolean

	Private Const FolderHelpText As String = "Enter the full path of a Share or Shared Folder. Click Add From to load the list of shares, Import to import a list of UNC folder paths from a text file. Select a folder in the list below and Click Edit Folder Options to modify the default properties for scanning each folder."

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		' The Try/Finally ensures MyBase.Dispose still runs even if disposing the container
		' throws, so the base form always performs its own cleanup.
		Try
			' The container is disposed only on an explicit Dispose call, where disposing is True;
			' on the finalizer path other managed objects may already be finalized, so they are
			' left alone. The Nothing check covers a form whose container was never created.
			If disposing AndAlso _components IsNot Nothing Then
				_components.Dispose()
			End If
		Finally
			' Passing the same flag through lets the base Form apply the same distinction between
			' explicit disposal and finalization.
			MyBase.Dispose(disposing)
		End Try
	End Sub

End Class

End Namespace
