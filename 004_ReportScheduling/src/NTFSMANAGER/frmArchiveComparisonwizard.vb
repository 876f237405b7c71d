' Declares the controls and working state of a Windows Forms dialog that steps a user through
' choosing items to compare and deciding how the result is output. The Friend WithEvents fields
' hold panels, split containers, tree views, list views, radio buttons, navigation buttons, an
' export group and a summary rich text box. The private fields below them keep the current step,
' the chosen archives, reports, times and servers, and the export settings. The constructor builds
' the controls through InitializeComponent, and Dispose releases the component container before
' handing off to the base form.
Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmArchiveComparisonwizard
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each control is declared Friend WithEvents, so handler methods anywhere in this partial
    ''' class can attach to it with a Handles clause, and other code in the same assembly can reach
    ''' it directly.
    ''' </summary>
    Friend WithEvents pnlBanner As System.Windows.Forms.Panel
    Friend WithEvents lblStepDescription As System.Windows.Forms.Label
    Friend WithEvents lblStep As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdFinish As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents cmdBack As System.Windows.Forms.Button
    Friend WithEvents pnlCategorySelection As System.Windows.Forms.Panel
    Friend WithEvents optByreport As System.Windows.Forms.RadioButton
    Friend WithEvents optByDate As System.Windows.Forms.RadioButton
    Friend WithEvents pnlRefSelByArchives As System.Windows.Forms.Panel
    Friend WithEvents spcont2RefSelection As System.Windows.Forms.SplitContainer
    Friend WithEvents trvRefNameSelByArchives As System.Windows.Forms.TreeView
    Friend WithEvents pnlExportSettings As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents spcontComparebyArchive As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlCompSelByArchives As System.Windows.Forms.Panel
    Friend WithEvents trvArchiveNameCompSelByArchives As System.Windows.Forms.TreeView
    Friend WithEvents optShowresults As System.Windows.Forms.RadioButton
    Friend WithEvents optExportresults As System.Windows.Forms.RadioButton
    Friend WithEvents gbExport As System.Windows.Forms.GroupBox
    Friend WithEvents cmdExportBrowse As System.Windows.Forms.Button
    Friend WithEvents txtExportpath As System.Windows.Forms.TextBox
    Friend WithEvents lblformat As System.Windows.Forms.Label
    Friend WithEvents lblExportFormat As System.Windows.Forms.Label
    Friend WithEvents lblExportPath As System.Windows.Forms.Label
    Friend WithEvents SummaryPanel As System.Windows.Forms.Panel
    Friend WithEvents SummaryRichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents imgTreeImages As System.Windows.Forms.ImageList
    Friend WithEvents PnlRepSelByReports As System.Windows.Forms.Panel
    Friend WithEvents SpCon4RepSeleByReports As System.Windows.Forms.SplitContainer
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents CboRepSelByreports As System.Windows.Forms.ComboBox
    Friend WithEvents trvRepSelByreports As System.Windows.Forms.TreeView
    Friend WithEvents PnlServerSelByreports As System.Windows.Forms.Panel
    Friend WithEvents SpCon5ServerSelByreports As System.Windows.Forms.SplitContainer
    Friend WithEvents trvSerSettingsByreports As System.Windows.Forms.TreeView
    Friend WithEvents ToolStrip4 As System.Windows.Forms.ToolStrip
    Friend WithEvents CloseToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents dgServerSelByreports As System.Windows.Forms.DataGridView
    Friend WithEvents ReportName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pnlRefServerTimeSelByreports As System.Windows.Forms.Panel
    Friend WithEvents spconRefServerTimeSelByreports As System.Windows.Forms.SplitContainer
    Friend WithEvents trvRefServerTimeSelByreports As System.Windows.Forms.TreeView
    Friend WithEvents cmdRemoveRefServerTimeByreports As System.Windows.Forms.Button
    Friend WithEvents cmdAddRefServerTimeByreports As System.Windows.Forms.Button
    Friend WithEvents pnlCompTimeSelection As System.Windows.Forms.Panel
    Friend WithEvents spconCompTimeSelectByreports As System.Windows.Forms.SplitContainer
    Friend WithEvents cmdAddComparedTimeByreports As System.Windows.Forms.Button
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents trvCompTimeSelection As System.Windows.Forms.TreeView
    Friend WithEvents spCon3ByArchives As System.Windows.Forms.SplitContainer
    Friend WithEvents lstRefArchiveNameSelectionByArchives As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents trvReportlistRefSeleByArchives As System.Windows.Forms.TreeView
    Friend WithEvents ToolStripReports As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents TlbutHide As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolstripShowReport As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolstripShow As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents spcontComparebyArchiveSeleItems As System.Windows.Forms.SplitContainer
    Friend WithEvents ChkSelallCompSelByArchives As System.Windows.Forms.CheckBox
    Friend WithEvents lstvArchiveNameCompSelByArchives As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStrip3 As System.Windows.Forms.ToolStrip
    Friend WithEvents trvReportListCompSelByArchives As System.Windows.Forms.TreeView
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox

    ''' <summary>
    ''' Because this is a Public Const, other code can read it through the type name without
    ''' creating the form.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSMANAGER-Main--frmArchiveComparisonwizard"
    ''' <summary>
    ''' The step counter starts at 1, and the two bounds below start at 5 and 7; nothing in this
    ''' code changes any of them.
    ''' </summary>
    Private _currentStep As Integer = 1
    Private _lastStep As Integer = 5
    Private _stepCount As Integer = 7
    ''' <summary>
    ''' Every list is created at declaration and starts empty, so none of them is Nothing after
    ''' construction and items can be added without a null check.
    ''' </summary>
    Private _selectedArchives As New List(Of String)
    Private _selectedReports As New List(Of String)
    Private _reportNames As New List(Of String)
    Private _selectedTimes As New List(Of String)
    ''' <summary>
    ''' String fields start as String.Empty rather than Nothing, so string members can be called on
    ''' them before any selection has been made.
    ''' </summary>
    Private _referenceArchive As String = String.Empty
    Private _serverName As String = String.Empty
    Private _comparedArchives As New List(Of String)
    Private _compArchiveNames As New List(Of String)
    Private _compReportNames As New List(Of String)
    Private _exportFolder As String = String.Empty
    Private _exportFormat As String = String.Empty
    Private _comparedReports As New List(Of String)
    ''' <summary>
    ''' This controller is created along with the form, so it exists for the whole lifetime of the
    ''' wizard instance.
    ''' </summary>
    Private _progressWizard As New ReportScheduling.ProgressDialogController
    Private _statusText As String = String.Empty
    Private _refServerTimes As New List(Of String)
    ''' <summary>
    ''' Both helper forms are instantiated when the wizard is constructed rather than when they are
    ''' first shown, and WithEvents lets this class handle their events through Handles clauses.
    ''' </summary>
    Private WithEvents objProgressDlg As New frmServerSelection
    Private WithEvents objtimeperiodselection As New frmTimePeriodSelectionByreports
    ''' <summary>
    ''' Both of these flags start False.
    ''' </summary>
    Private _isExporting As Boolean = False
    Private _compTimes As New List(Of String)
    Private _compServers As New List(Of String)
    Private _isCancelled As Boolean = False
    ''' <summary>
    ''' The dictionary starts empty. As with any Dictionary, keys are unique: calling Add with a key
    ''' that is already present throws, while assigning through the indexer replaces the stored
    ''' value.
    ''' </summary>
    Private _resultsByKey As New Dictionary(Of String, String)

    ''' <summary>
    ''' In Visual Basic the field initializers above run before this constructor body, so the lists,
    ''' the progress controller and the two helper forms already exist when InitializeComponent
    ''' creates and lays out the controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True for an explicit Dispose call and False when reached from finalization,
        ' so the container is disposed only in the first case, and it is skipped if it was never
        ' assigned.
        Try
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' This call sits in Finally so the base form still releases its own resources even if
            ' disposing the container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
End Namespace
