' Declares the controls and settings of a multi-step Windows Forms wizard whose steps are tab
' pages identified by their caption text, from "1" to "4". Callers configure the form through its
' properties before showing it, in particular handing in a permission information object through
' the write-only ManagerSelectionInfoObject property. Back and forward movement reads the current
' tab's caption as a number and converts it to a zero-based tab index. Cancelling records the
' cancellation on that same shared object, so the caller can read it after the form closes.
Imports Pelvera.Windows.Application.UI
Imports Pelvera.Windows.Application.Threading
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports Pelvera.NTFSManager.Common
Imports Pelvera.NTFSManager.Analyser
Imports System.Activities

Namespace NTFSMANAGER
Partial Public Class frmApplyCAP
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Control fields are declared WithEvents so that Handles clauses in this class can attach to
    ''' their events.
    ''' </summary>
    Friend WithEvents PrimaryToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents SecondaryToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents TertiaryToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents HelpToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents StepTabs As System.Windows.Forms.TabControl
    Friend WithEvents StepOnePage As System.Windows.Forms.TabPage
    Friend WithEvents StepTwoPage As System.Windows.Forms.TabPage
    Friend WithEvents StepThreePage As System.Windows.Forms.TabPage
    Friend WithEvents StepOneButton As System.Windows.Forms.Button
    Friend WithEvents StepOneLabel As System.Windows.Forms.Label
    Friend WithEvents StepTwoButton As System.Windows.Forms.Button
    Friend WithEvents StepTwoLabel As System.Windows.Forms.Label
    Friend WithEvents PageNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SelectionComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents StepThreeButton As System.Windows.Forms.Button
    Friend WithEvents ItemListView As System.Windows.Forms.ListView
    Friend WithEvents ItemColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents StepFourButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents BackButton As System.Windows.Forms.Button
    Friend WithEvents NextButton As System.Windows.Forms.Button
    Friend WithEvents MainTabControl As System.Windows.Forms.TabControl
    Friend WithEvents StepFourPage As System.Windows.Forms.TabPage
    Friend WithEvents PathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents NameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents DetailColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents TypeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents CaptionLabel As System.Windows.Forms.Label
    Friend WithEvents StepFivePage As System.Windows.Forms.TabPage
    Friend WithEvents DescriptionRichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Private WithEvents lblDescrip As System.Windows.Forms.Label
    Private WithEvents lblStep As System.Windows.Forms.Label
    Friend WithEvents HelpLinkLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents NoteLabel As System.Windows.Forms.Label
    Friend WithEvents EnableCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ShapeFrame As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents BorderRectangle As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Friend WithEvents SubtitleLabel As System.Windows.Forms.Label
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents ResultListView As System.Windows.Forms.ListView
    Friend WithEvents NameColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents SizeColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents DateColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents CountLabel As System.Windows.Forms.Label
    Friend WithEvents TreeView As System.Windows.Forms.TreeView
    Friend WithEvents SeparatorLabel As System.Windows.Forms.Label
    Friend WithEvents DividerLine As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents OptionsButton As System.Windows.Forms.Button
    Friend WithEvents HelpButton As System.Windows.Forms.Button
    Friend WithEvents ExportButton As System.Windows.Forms.Button
    Friend WithEvents ExtraTextBox As System.Windows.Forms.TextBox
    Friend WithEvents NotesTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OptionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents RefreshButton As System.Windows.Forms.Button
    Friend WithEvents ReloadButton As System.Windows.Forms.Button

    ''' <summary>
    ''' The progress dialog and status updater are kept WithEvents so handlers can subscribe to
    ''' their events; the updater is created along with the form instance.
    ''' </summary>
    Private WithEvents mobjProcessingDialog As ReportScheduling.ProgressDialogController
    Private WithEvents objStatusUpdater As New ProcessStatusUpdater(False)

    ''' <summary>
    ''' Assigned only through ManagerSelectionInfoObject, and stays Nothing until a caller sets it.
    ''' </summary>
    Dim _permissionInfo As NTFSManagerCommon.PermissionManagerinfo
    Private _isInputFromProgram As Boolean

    ''' <summary>
    ''' InArgument comes from Windows Workflow Foundation, so the policy name is carried as a
    ''' workflow argument rather than a plain string.
    ''' </summary>
    Public Property CentralAccessPolicy As InArgument(Of String)
    Public Property AssignedDomainController As String
    Public WriteOnly Property ManagerSelectionInfoObject As NTFSManagerCommon.PermissionManagerinfo
        Set(ByVal value As NTFSManagerCommon.PermissionManagerinfo)
            ' Keeps a reference to the caller's object, so changes this form makes to it, such as
            ' the cancel flag, are visible to the caller.
            _permissionInfo = value
        End Set
    End Property
    Public Property IsInputFromActionPane As Boolean
    Public Property TempReportName As String
    Public Property IsSearchLoaded As Boolean
    Public Property SearchReportName As String
    ''' <summary>
    ''' Typed as Object so any value can be assigned. The setter converts with CBool, so Nothing
    ''' becomes False, a string such as "True" is parsed, and an unconvertible value throws
    ''' InvalidCastException. The getter returns the stored Boolean boxed.
    ''' </summary>
    Public Property IsInputFromProgram As Object
        Get
            Return _isInputFromProgram
        End Get
        Set(ByVal value As Object)
            _isInputFromProgram = CBool(value)
        End Set
    End Property
    ''' <summary>
    ''' Returns True unless the selected tab's caption is "1", the first step.
    ''' </summary>
    Public Function cangoback() As Boolean
        If StepTabs.SelectedTab.Text = "1" Then Return False Else Return True
    End Function
    ''' <summary>
    ''' Forward movement stops at the tab captioned "4"; any other caption allows moving on.
    ''' </summary>
    Public Function cangofront() As Boolean
        If StepTabs.SelectedTab.Text = "4" Then Return False Else Return True
    End Function
    Public Function gofront() As Boolean
        If (cangofront()) Then
            ' The caption is converted with CInt, so a non-numeric caption throws
            ' InvalidCastException.
            Dim tabNumber As Integer = CInt(StepTabs.SelectedTab.Text)
            ' Captions are one-based while SelectTab takes a zero-based index, so the next step's
            ' index equals the current caption. For example, from tab "2" at index 1, 2 + 1 - 1 =
            ' 2 selects tab "3".
            StepTabs.SelectTab(tabNumber + 1 - 1)
        End If
    End Function
    Public Function goback() As Boolean
        If (cangoback()) Then
            Dim tabNumber As Integer = CInt(StepTabs.SelectedTab.Text)
            ' The previous step's index is the caption minus two. For example, from tab "3" at
            ' index 2, 3 - 1 - 1 = 1 selects tab "2".
            StepTabs.SelectTab(tabNumber - 1 - 1)
        End If
    End Function
    Private Sub HandleBackClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackButton.Click
        goback()
        ' Restores the Next caption after moving back; the ampersand makes N the Alt access key.
        NextButton.Text = "&Next"
    End Sub
    Private Sub HandleCancelClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        ' ManagerSelectionInfoObject must have been set before this runs, otherwise this line
        ' raises NullReferenceException. The flag is set before closing so the caller still sees
        ' the cancellation once the form is gone.
        _permissionInfo.IsDialogCancelled = True
        Me.Close()
    End Sub
End Class
End Namespace
