' Declares the designer side of a wizard form: its child controls, its step, index, sort and mode
' state, its hint and tag text constants, and its disposal. A shared list holds weak references to
' registered objects, so the list does not keep them alive. When that list fills, dead entries are
' swept out before the new one is added. Dispose releases the designer component container and
' then always calls the base form's Dispose.
Imports Pelvera.Windows.Management
Imports Pelvera.Windows.Application.UI
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports Pelvera.NTFSManager.DomainScanner
Imports Pelvera.NTFSManager.Analyser
Imports Pelvera.DirectoryServices
Imports Pelvera.NTFSManager.Common
Imports Pelvera.Windows.Application

Namespace NTFSMANAGER

	<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
	Partial Public Class frmBRWizardForPermission
		Inherits System.Windows.Forms.Form

#Region "Controls"

		'Required by the Windows Form Designer
		Private _components As System.ComponentModel.IContainer

		''' <summary>
		''' Each control is declared WithEvents, so handlers written with Handles clauses attach to
		''' whatever instance is assigned to the field.
		''' </summary>
		Friend WithEvents Sep1 As TableLayoutPanel
		Friend WithEvents PictureBox1 As PictureBox
		Friend WithEvents PictureBox2 As PictureBox
		Friend WithEvents lblDescription As Label
		Friend WithEvents Sep2 As TableLayoutPanel
		Friend WithEvents AddServer As Button
		Friend WithEvents optProfComputer As RadioButton
		Friend WithEvents optSelectServer As RadioButton
		Friend WithEvents cmdEditProfile As Button
		Friend WithEvents cmdNewProfile As Button
		Friend WithEvents cboSavedProfiles As ComboBox
		Friend WithEvents cmdInfoHelp As Button
		Friend WithEvents cmdSpecifyAccountName As Button
		Friend WithEvents txtSpecifyAccountName As TextBox
		Friend WithEvents lblSpecifyAccountName As Label
		Friend WithEvents chkUsethisEnum As CheckBox
		Friend WithEvents ToolTip1 As ToolTip
		Friend WithEvents cmdEditAccountProf As Button
		Friend WithEvents cmdNewAccountProf As Button
		Friend WithEvents cboSavedAccProfile As ComboBox
		Friend WithEvents optProfUserGroup As RadioButton
		Friend WithEvents Label4 As Label
		Friend WithEvents Label2 As Label
		Friend WithEvents ToolTip2 As ToolTip
		Friend WithEvents cmdAddDomain As Button
		Friend WithEvents tsAdd As ToolStrip
		Friend WithEvents tsbAddDomain As ToolStripButton
		Friend WithEvents cmdBrowse As Button
		Friend WithEvents Label5 As Label
		Friend WithEvents ComboBox1 As ComboBox
		Friend WithEvents grpDescription As GroupBox
		Friend WithEvents txtDescription As TextBox
		Friend WithEvents cmdRemove As Button
		Friend WithEvents Label7 As Label
		Friend WithEvents cboSavedUserProfiiles As ComboBox
		Friend WithEvents Label8 As Label
		Friend WithEvents cmdReset As Button
		Friend WithEvents Button1 As Button
		Friend WithEvents info As ToolTip

#End Region

#Region "Variables"

#Region "Constants"

		Private Const _contextId As String = "NTFSMANAGER-Main-frmBRWizardForPermission"
		Private Const _domainScopeHelpText As String = "You can either generate the report across domains by selecting All Domains or for a specific domain"

#End Region

		''' <summary>
		''' Step counters and list indexes are Short, so any arithmetic mixing them with Integer
		''' values needs narrowing back to Short.
		''' </summary>
		Private _totalSteps As Short
		Private _currentStep As Short
		Private _isInitialLoad As Boolean
		Private _ignoreNextClick As Boolean
		Private _folderIndex As Short
		Private _reportIndex As Short
		Private _profileIndex As Short
		Private _domainIndex As Short
		Private _groupIndex As Short
		Private _sortColumn As Short
		Private _sortOrder As Short
		Private _isUpdatingChecks As Boolean
		Private _isSearching As Boolean
		Private _isBuildingReport As Boolean

		Private Const _sharesTag As String = "shares"
		Private Const _domainControllerTag As String = "dc"

		Private Const _initialStepIndex As Short = 1

		Private Const _serverSelectionHint As String = _
						"Select one or more server(s) to enumerate the shared folders and a server to view all the user/group accounts available."

#Region "Object Variables"

		Private _sharedFolderCollection As Collection
		Private _currentDomain As String
		Private _reportObjectType As NTFSManagerCommon.ObjectTypeEnum
		Private _hideIdenticalPending As Boolean
		Private _currentProfileName As String

		'processing screen instance

		Private _accountName As String
		Private _folderPath As String
		Private _serverName As String
		Private _isServerMode As Boolean
		Private _isAccountMode As Boolean
		Private _reportSelection As BuiltinReportSelectionInfo
		Private _isShowingAccounts As Boolean
		Private Const _folderEntryHint As String = "Enter the full path of a Share or Shared Folder. Click Add From to load the list of shares, Import to import a list of UNC folder paths from a text file. Select a folder in the list below and Click Edit Folder Options to modify the default properties for scanning each folder."
		'objStatusUpdater variable to access the BackgroundStatusUpdater Methods
#End Region

#End Region

#Region "WEAK EVENT WORKAROUND"
		''' <summary>
		''' The list is Shared, so one list serves every instance of this form. It stores
		''' WeakReference wrappers rather than the objects, so an entry never prevents its target
		''' from being collected.
		''' </summary>
		Private Shared _weakEventHandlers As List(Of WeakReference) = New List(Of WeakReference)

		<DebuggerNonUserCode()> _
		Private Shared Sub AddWeakEventHandler(ByVal value As Object)
			' Locking the shared list serializes concurrent adds and the cleanup pass, which
			' rewrites indexes in place.
			SyncLock _weakEventHandlers
				' Cleanup runs only when the next Add would force the backing array to grow, so
				' its cost is spread across many adds.
				If _weakEventHandlers.Count = _weakEventHandlers.Capacity Then
					'Cleanup listeners no longer referenced
					Dim n As Integer = 0
					' Compacts in place with a separate write index n. For example, entries alive,
					' dead, alive copy index 2 into index 1, leaving n = 2.
					For i As Integer = 0 To _weakEventHandlers.Count - 1
						Dim q As WeakReference = _weakEventHandlers(i)
						If q.IsAlive Then
							If i <> n Then _weakEventHandlers(n) = _weakEventHandlers(i)
							n += 1
						End If
					Next
					' Removes the stale tail past the last kept entry. If every entry is dead, n
					' is 0 and the list is emptied.
					_weakEventHandlers.RemoveRange(n, _weakEventHandlers.Count - n)
					' Shrinking capacity to the live count makes the list full again. The list
					' then grows and must refill before the next sweep, so one live entry at
					' capacity 4 leaves capacity 1, which the following Add doubles to 2.
					_weakEventHandlers.Capacity = _weakEventHandlers.Count
				End If
				_weakEventHandlers.Add(New WeakReference(value))
			End SyncLock
		End Sub
#End Region

		'Form overrides dispose to clean up the component list.
		<DebuggerNonUserCode()> _
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			' The Finally guarantees the base form's Dispose runs even if disposing the components
			' throws.
			Try
				' When disposing is False, the call comes from finalization, and the managed
				' components are not touched.
				If disposing AndAlso _components IsNot Nothing Then
					_components.Dispose()
				End If
			Finally
				MyBase.Dispose(disposing)
			End Try
		End Sub

	End Class

End Namespace
