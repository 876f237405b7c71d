' Declares the controls of a Windows Forms dialog and three properties that carry values in and
' out of it. The controls are numeric up-downs, date pickers, radio buttons, grids, trees, combo
' boxes and buttons. Every field is declared WithEvents, so a handler written with a Handles
' clause follows whichever instance the field holds at the time. The properties pass straight
' through to backing fields with no checks, so outside code can read or replace the form's values
' before or after the dialog runs.
Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Some fields are Public and others Friend, but the class itself is Friend, so all of them are
    ''' reachable only from code in the same assembly.
    ''' </summary>
    Public WithEvents WeeksIntervalUpDown As System.Windows.Forms.NumericUpDown
    Public WithEvents UDMin As System.Windows.Forms.NumericUpDown
    Public WithEvents UDDay As System.Windows.Forms.NumericUpDown
    Public WithEvents UDMonthDay As System.Windows.Forms.NumericUpDown
    Public WithEvents OptExportType5 As System.Windows.Forms.RadioButton
    Public WithEvents OptExportType4 As System.Windows.Forms.RadioButton
    Public WithEvents DtpOnce As System.Windows.Forms.DateTimePicker
    Public WithEvents dtpStartTime As System.Windows.Forms.DateTimePicker
    ''' <summary>
    ''' Each grid has its own pair of text-column fields, so the columns can be referenced directly
    ''' without looking them up by name in the grid's Columns collection.
    ''' </summary>
    Public WithEvents grdDomains As System.Windows.Forms.DataGridView
    Friend WithEvents DomainColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DomainStatusColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents grdServers As System.Windows.Forms.DataGridView
    Friend WithEvents ServerColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ServerStatusColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents grdSummary As System.Windows.Forms.DataGridView
    Friend WithEvents SummaryColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SummaryCountColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ShowDetailsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ReportTypeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ReportTitleLabel As System.Windows.Forms.Label
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents SelectAllCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents RunButton As System.Windows.Forms.Button
    Friend WithEvents ExportButton As System.Windows.Forms.Button
    Friend WithEvents NotesTextBox As System.Windows.Forms.RichTextBox
    Public WithEvents tvwReports As System.Windows.Forms.TreeView
    Friend WithEvents OptFilterAll As System.Windows.Forms.RadioButton
    Friend WithEvents OptFilterActive As System.Windows.Forms.RadioButton
    Friend WithEvents SortOrderComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents RefreshButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents ElapsedLabel As System.Windows.Forms.Label
    Friend WithEvents SearchTextBox As System.Windows.Forms.TextBox
    Friend WithEvents IncludeDisabledCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend WithEvents HintLabel As System.Windows.Forms.Label
    Friend WithEvents CopyButton As System.Windows.Forms.Button
    Friend WithEvents PrintButton As System.Windows.Forms.Button
    Friend WithEvents ExportFormatComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents OptFilterFailed As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' If a different ToolTip is assigned to this field, its events detach from the old instance
    ''' and attach to the new one, because the field is declared WithEvents.
    ''' </summary>
    Friend WithEvents HelpToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents FooterLabel As System.Windows.Forms.Label
    Public WithEvents chkIncludeMembership As System.Windows.Forms.CheckBox
    Public WithEvents chkIncludeSid As System.Windows.Forms.CheckBox
    Friend WithEvents ClearButton As System.Windows.Forms.Button
    Friend WithEvents DetailTreeView As System.Windows.Forms.TreeView
    Friend WithEvents OpenButton As System.Windows.Forms.Button
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents DomainComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ApplyButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents ProgressLabel As System.Windows.Forms.Label
    Friend WithEvents ServerLabel As System.Windows.Forms.Label
    Friend WithEvents DateLabel As System.Windows.Forms.Label
    Friend WithEvents StatusToolTip As System.Windows.Forms.ToolTip

    ''' <summary>
    ''' This field initializer runs when the form is constructed, before any constructor body code,
    ''' so the updater already exists when the form's other code first uses it.
    ''' </summary>
    Private WithEvents objStatusUpdater As Pelvera.Windows.Application.UI.ProcessStatusUpdater = New Pelvera.Windows.Application.UI.ProcessStatusUpdater(True)

    ''' <summary>
    ''' Stores the value in _progressValue as given, with no range check, so zero, negative and very
    ''' large integers are all kept unchanged.
    ''' </summary>
    Public Property DCOption() As Integer
        Get
            Return _progressValue
        End Get
        Set(ByVal value As Integer)
            _progressValue = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the same dictionary object that was stored, not a copy, so a caller that
    ''' adds or removes entries changes the form's state. Setting Nothing is accepted, and later
    ''' reads then return Nothing.
    ''' </summary>
    Public Property SelectedDC() As Dictionary(Of String, String)
        Get
            Return _reportNames
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _reportNames = value
        End Set
    End Property

    ''' <summary>
    ''' Works like SelectedDC but uses _criteriaValues. If one dictionary is assigned to both
    ''' properties, a change made through either property also appears in the other.
    ''' </summary>
    Public Property SelectedWk() As Dictionary(Of String, String)
        Get
            Return _criteriaValues
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _criteriaValues = value
        End Set
    End Property

End Class
End Namespace
