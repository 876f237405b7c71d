' Declares the state and control fields for a Windows Forms form, together with its Dispose
' override; its behaviour lives in the other parts of this partial class. The fields cover step
' counters, selection indexes, report output settings and hint text, and each starts at its type's
' default (0, False or Nothing) until other code assigns it. Dispose is the only logic here: it
' tears down the components container before the base form. Option Strict Off lets code in this
' file use late binding and implicit narrowing conversions, so type errors in them surface only at
' run time.
Option Strict Off
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.IO
Imports Pelvera.Windows.Application.UI
Imports NTFSLibrary
Imports NTFSManagerCommon
Imports System.Security.AccessControl
Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmGrantPermissionWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These are compile-time constants, so their values are copied into any code that uses them.
    ''' REPORT_ID is Public, so code outside this class can use it without an instance, and changing
    ''' it means recompiling that code too.
    ''' </summary>
    Private Const MainFormTag As String = "NTFSMANAGER-Main-frmGrantPermissionWizard"
    Private Const ReportScopeHint As String = "You can either generate the report across domains by selecting All Domains or for a specific domain"
    Public Const REPORT_ID As String = "Report255"

    ''' <summary>
    ''' Short holds at most 32767. CurrentStep and LastStep both start at 0, below FirstStep (1),
    ''' until they are assigned.
    ''' </summary>
    Private LastStep As Short
    Private CurrentStep As Short
    ''' <summary>
    ''' Both flags start False. No code shown here sets or reads them.
    ''' </summary>
    Private _isConstructed As Boolean
    Private _suppressCheckToggle As Boolean
    ''' <summary>
    ''' These Short indexes all start at 0 until assigned, and 0 is also a valid position in a
    ''' zero-based list.
    ''' </summary>
    Private mintuserIndex As Short
    Private mintSelectedUserIndex As Short
    Private mintMaxLenPermission As Short
    Private mintAddSliderDomainSelectedInitialIndex As Short
    Private mintAddSliderDomainCOnfigProgress As Short
    Private mintRemoveAccountsDomainIndex As Short
    Private mintSelectedDomainIndex As Short
    Private mblnAllSelected As Boolean
    Private mblnLoadRemoveAccountsInitialCheck As Boolean
    Private _searchInProgress As Boolean
    Private _treeRefreshPending As Boolean
    Private FolderIndex As Integer
    Private AccountName As String
    Private _isEvaluationVersion As Boolean
    ''' <summary>
    ''' Fixed key strings kept as constants so that every lookup uses the same spelling.
    ''' </summary>
    Private Const SharesKey As String = "shares"
    Private Const DomainKey As String = "dc"
    Private Const FirstStep As Short = 1
    Private Const ServerSelectionHint As String = "Select one or more server(s) to enumerate the shared folders and a server to view all the user/group accounts available."
    ''' <summary>
    ''' Because the field is WithEvents, any Handles clause for it follows whichever instance the
    ''' field holds. Assigning a new object moves those handlers to it, and assigning Nothing
    ''' detaches them.
    ''' </summary>
    Friend WithEvents StatusUpdater As ProcessStatusUpdater
    ''' <summary>
    ''' A VB Collection indexes from 1, not 0. The field stays Nothing until some code creates the
    ''' collection.
    ''' </summary>
    Private _sharedFolders As Collection
    Private SelectedServer As String
    ''' <summary>
    ''' Until assigned, this holds the enum value 0, whichever member that is.
    ''' </summary>
    Private mobjTopDSO As NTFSManagerCommon.ObjectTypeEnum
    Private _includeInheritedFiles As Boolean
    Private _importFilePath As String
    ''' <summary>
    ''' Like StatusUpdater, its handlers attach to whatever instance is currently assigned.
    ''' </summary>
    Friend WithEvents ProcessingDialog As ReportScheduling.ProgressDialogController
    ''' <summary>
    ''' Report output settings: a path, a formats string, saved details, and two flags. All are
    ''' empty or False by default.
    ''' </summary>
    Private mstrReportPath As String
    Private mstrFormats As String
    Private mstrReportSavedDetails As String
    Private mblnSaveReportdetailsToFile As Boolean
    Private mblnViewReport As Boolean
    Private PermissionInfo As NTFSManagerCommon.PermissionManagerinfo
    Private mblnAllDenyPermissions As Boolean
    Private Const FolderPathHint As String = "Enter the full path of a shared folder/file. Click Add From to load the list of shares, Import to import a list of UNC folder paths from a text file."
    Private mstrSelectedProfile As String

    ''' <summary>
    ''' Auto-implemented and Public, so the code that creates the form can set them. By default they
    ''' are Nothing and False.
    ''' </summary>
    Public Property Modifysharename As String
    Public Property IsLoadfromModify As Boolean

    ''' <summary>
    ''' The components container is released only when disposing is True, meaning the call came
    ''' through Dispose() rather than finalization, when managed objects may already be gone. Base
    ''' disposal sits in Finally, so the form's own cleanup still runs if the container throws.
    ''' DebuggerNonUserCode makes the debugger step over this method.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' Components placed in this container are disposed by Dispose above. If it is Nothing, that
    ''' step is skipped.
    ''' </summary>
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each control field is WithEvents, so handlers declared with Handles attach when a control is
    ''' assigned to the field.
    ''' </summary>
    Friend WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    ''' <summary>
    ''' Shadows hides the base Form.CancelButton property. Code in this class that names
    ''' CancelButton gets this Button field. Assigning the field does not set the form's cancel
    ''' button, so the Esc key stays tied to whatever the base property holds.
    ''' </summary>
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents SeparatorLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FoldersPanel As System.Windows.Forms.Panel
    Friend WithEvents ImportFolderPathButton As System.Windows.Forms.Button
    Friend WithEvents FolderPathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents AddFolderButton As System.Windows.Forms.Button
    Friend WithEvents FoldersListView As System.Windows.Forms.ListView
    Friend WithEvents FolderLabel As System.Windows.Forms.Label
    Friend WithEvents BannerLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' PrimaryToolTip, SecondaryToolTip, InfoToolTip and TertiaryToolTip are separate ToolTip
    ''' objects, each with its own per-control text and timing.
    ''' </summary>
    Friend WithEvents PrimaryToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents SecondaryToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ReportNamePanel As System.Windows.Forms.Panel
    Friend WithEvents ReportDescriptionTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ReportNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ReportDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents ReportNameLabel As System.Windows.Forms.Label
    Friend WithEvents ContentLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents AccountsPanel As System.Windows.Forms.Panel
    Friend WithEvents SavedUserProfilesComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents UserAccountInfoButton As System.Windows.Forms.Button
    Friend WithEvents AdUserAccountsButton As System.Windows.Forms.Button
    Friend WithEvents AccountNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SelectedAccountsListView As System.Windows.Forms.ListView
    Friend WithEvents AccountsListView As System.Windows.Forms.ListView
    Friend WithEvents AccountLabel As System.Windows.Forms.Label
    Friend WithEvents LoadLocalAccountsButton As System.Windows.Forms.Button
    Friend WithEvents RemoveAccountsButton As System.Windows.Forms.Button
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents RemoveButton As System.Windows.Forms.Button
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents ActionButton As System.Windows.Forms.Button
    Friend WithEvents SelectionLabel As System.Windows.Forms.Label
    Friend WithEvents RulesLabel As System.Windows.Forms.Label
    Friend WithEvents AccountNameLabel As System.Windows.Forms.Label
    Friend WithEvents InfoToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ApplyRulesPanel As System.Windows.Forms.Panel
    Friend WithEvents ShowExistingChildPermissionsButton As System.Windows.Forms.Button
    Friend WithEvents RemoveExplicitCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents PermissionsPanel As System.Windows.Forms.Panel
    Friend WithEvents PermissionsLabel As System.Windows.Forms.Label
    Friend WithEvents ImmediateDirectoryCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents RightsOptionComboBox As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' The GroupBox and the radio buttons below it share a container. Radio buttons inside one
    ''' container are mutually exclusive, so checking one unchecks its siblings.
    ''' </summary>
    Friend WithEvents RightsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents PermissionsTreeView As System.Windows.Forms.TreeView
    Friend WithEvents RemoveAllAccountRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents DenyInheritanceRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents AllowInheritanceRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ApplyRuleRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents InheritanceGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents DenyRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents AllowRadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents ReplaceAllAccountInfoButton As System.Windows.Forms.Button
    Friend WithEvents ViewChildExplicitButton As System.Windows.Forms.Button
    Friend WithEvents RemoveChildExplicitButton As System.Windows.Forms.Button
    Friend WithEvents AllowInheritButton As System.Windows.Forms.Button
    Friend WithEvents TertiaryToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents AddFolderInfoButton As System.Windows.Forms.Button
    Friend WithEvents ImportInfoButton As System.Windows.Forms.Button
    Friend WithEvents ShareProfileInfoButton As System.Windows.Forms.Button
    Friend WithEvents ShareProfileLabel As System.Windows.Forms.Label
    Friend WithEvents SavedShareProfilesComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ProfilesLabel As System.Windows.Forms.Label
    Friend WithEvents ExistingRuleLabel As System.Windows.Forms.Label
    Friend WithEvents ExistingAccountRulePanel As System.Windows.Forms.Panel
    Friend WithEvents AddPermissionButton As System.Windows.Forms.Button
    Friend WithEvents ReplaceExistingAccountButton As System.Windows.Forms.Button
    Friend WithEvents ResetAccountRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents AddAccountRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents DenyInheritancePanel As System.Windows.Forms.Panel
    Friend WithEvents RemoveInheritButton As System.Windows.Forms.Button
    Friend WithEvents CopyInheritButton As System.Windows.Forms.Button
    Friend WithEvents RemoveInheritanceRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents CopyInheritanceRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ShowReportPanel As System.Windows.Forms.Panel
    Friend WithEvents ShowReportLabel As System.Windows.Forms.Label
    Friend WithEvents SummaryRichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents InheritanceRuleCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents AdvancedRulePanel As System.Windows.Forms.Panel
    ''' <summary>
    ''' Its type comes from this project's own NTFSMANAGER namespace rather than
    ''' System.Windows.Forms, so its members are not the standard TreeView's.
    ''' </summary>
    Friend WithEvents PermissionsCheckTreeView As NTFSMANAGER.Treeviewandcheckbox
    Friend WithEvents IncludeDescendantsInfoButton As System.Windows.Forms.Button
    ''' <summary>
    ''' This checkbox is the last control field, and its name does not follow the naming pattern of
    ''' the other checkboxes.
    ''' </summary>
    Friend WithEvents ChkIncludeDescendants As System.Windows.Forms.CheckBox

End Class
End Namespace
