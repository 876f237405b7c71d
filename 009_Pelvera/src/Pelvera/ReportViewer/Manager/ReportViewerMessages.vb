' Supplies the ReportViewer control's interface strings through IReportViewerMessages. The class
' holds no fields, and each getter returns a constant. ProgressText returns a full sentence, and
' every other member returns the literal "?". As a result, any button, menu item, tooltip, prompt
' or value label the viewer takes from this object shows "?". Changing a caption means editing
' only that property's Return line.
Imports Microsoft.Reporting.WinForms

Namespace Pelvera.ReportViewer.Manager

''' <summary>
''' Implementing the interface requires a property for every member it declares. A member added to
''' the interface would need a matching property here before this class compiles.
''' </summary>
Friend Class ReportViewerMessages
    Implements IReportViewerMessages

    ''' <summary>
    ''' The toolbar back button's tooltip. Like nearly every member below, it returns "?" instead of
    ''' descriptive text.
    ''' </summary>
    Public ReadOnly Property BackButtonToolTip() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.BackButtonToolTip
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property BackMenuItemText() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.BackMenuItemText
        Get
            Return "?"
        End Get
    End Property

    ''' <summary>
    ''' Text for the option that lets the user re-enter data source credentials; it also shows as
    ''' "?".
    ''' </summary>
    Public ReadOnly Property ChangeCredentialsText() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.ChangeCredentialsText
        Get
            Return "?"
        End Get
    End Property

    ''' <summary>
    ''' Tooltip of the box where a page number is typed.
    ''' </summary>
    Public ReadOnly Property CurrentPageTextBoxToolTip() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.CurrentPageTextBoxToolTip
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property DocumentMapButtonToolTip() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.DocumentMapButtonToolTip
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property DocumentMapMenuItemText() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.DocumentMapMenuItemText
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property ExportButtonToolTip() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.ExportButtonToolTip
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property ExportMenuItemText() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.ExportMenuItemText
        Get
            Return "?"
        End Get
    End Property

    ''' <summary>
    ''' Label for the False choice of a Boolean parameter. TrueValueText also returns "?", so the
    ''' two choices carry identical labels and can be told apart only by position.
    ''' </summary>
    Public ReadOnly Property FalseValueText() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.FalseValueText
        Get
            Return "?"
        End Get
    End Property

    ''' <summary>
    ''' Caption of the find button. FindNextButtonText also returns "?", so the two search buttons
    ''' show the same caption.
    ''' </summary>
    Public ReadOnly Property FindButtonText() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.FindButtonText
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property FindButtonToolTip() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.FindButtonToolTip
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property FindNextButtonText() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.FindNextButtonText
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property FindNextButtonToolTip() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.FindNextButtonToolTip
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property FirstPageButtonToolTip() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.FirstPageButtonToolTip
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property LastPageButtonToolTip() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.LastPageButtonToolTip
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property NextPageButtonToolTip() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.NextPageButtonToolTip
        Get
            Return "?"
        End Get
    End Property

    ''' <summary>
    ''' Message shown when a search has no further matches. TextNotFound returns the same "?", so
    ''' both search outcomes read alike.
    ''' </summary>
    Public ReadOnly Property NoMoreMatches() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.NoMoreMatches
        Get
            Return "?"
        End Get
    End Property

    ''' <summary>
    ''' Caption of a parameter's null checkbox; NullValueText below returns the same "?".
    ''' </summary>
    Public ReadOnly Property NullCheckBoxText() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.NullCheckBoxText
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property NullCheckBoxToolTip() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.NullCheckBoxToolTip
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property NullValueText() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.NullValueText
        Get
            Return "?"
        End Get
    End Property

    ''' <summary>
    ''' Text placed between the current page number and the total page count.
    ''' </summary>
    Public ReadOnly Property PageOf() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.PageOf
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property PageSetupButtonToolTip() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.PageSetupButtonToolTip
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property PageSetupMenuItemText() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.PageSetupMenuItemText
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property ParameterAreaButtonToolTip() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.ParameterAreaButtonToolTip
        Get
            Return "?"
        End Get
    End Property

    ''' <summary>
    ''' Label for the password field of a credential prompt. UserNamePrompt also returns "?", so
    ''' both fields carry the same label.
    ''' </summary>
    Public ReadOnly Property PasswordPrompt() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.PasswordPrompt
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property PreviousPageButtonToolTip() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.PreviousPageButtonToolTip
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property PrintButtonToolTip() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.PrintButtonToolTip
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property PrintLayoutButtonToolTip() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.PrintLayoutButtonToolTip
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property PrintLayoutMenuItemText() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.PrintLayoutMenuItemText
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property PrintMenuItemText() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.PrintMenuItemText
        Get
            Return "?"
        End Get
    End Property

    ''' <summary>
    ''' The only member with a full sentence. It is the text shown while the report is being
    ''' processed.
    ''' </summary>
    Public ReadOnly Property ProgressText() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.ProgressText
        Get
            Return "Report is being generated!"
        End Get
    End Property

    Public ReadOnly Property RefreshButtonToolTip() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.RefreshButtonToolTip
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property RefreshMenuItemText() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.RefreshMenuItemText
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property SearchTextBoxToolTip() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.SearchTextBoxToolTip
        Get
            Return "?"
        End Get
    End Property

    ''' <summary>
    ''' Caption of the entry that selects every value of a multi-value parameter. SelectAValue
    ''' returns the same "?".
    ''' </summary>
    Public ReadOnly Property SelectAll() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.SelectAll
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property SelectAValue() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.SelectAValue
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property StopButtonToolTip() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.StopButtonToolTip
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property StopMenuItemText() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.StopMenuItemText
        Get
            Return "?"
        End Get
    End Property

    ''' <summary>
    ''' Shown when the searched text does not occur in the report.
    ''' </summary>
    Public ReadOnly Property TextNotFound() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.TextNotFound
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property TotalPagesToolTip() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.TotalPagesToolTip
        Get
            Return "?"
        End Get
    End Property

    ''' <summary>
    ''' Pairs with FalseValueText; both Boolean choices read "?".
    ''' </summary>
    Public ReadOnly Property TrueValueText() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.TrueValueText
        Get
            Return "?"
        End Get
    End Property

    ''' <summary>
    ''' Pairs with PasswordPrompt; both credential labels read "?".
    ''' </summary>
    Public ReadOnly Property UserNamePrompt() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.UserNamePrompt
        Get
            Return "?"
        End Get
    End Property

    ''' <summary>
    ''' Caption of the button that runs the report with the chosen parameters.
    ''' </summary>
    Public ReadOnly Property ViewReportButtonText() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.ViewReportButtonText
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property ViewReportButtonToolTip() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.ViewReportButtonToolTip
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property ZoomControlToolTip() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.ZoomControlToolTip
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property ZoomMenuItemText() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.ZoomMenuItemText
        Get
            Return "?"
        End Get
    End Property

    ''' <summary>
    ''' Zoom list entry for fitting the page width. ZoomToWholePage also returns "?", so these two
    ''' entries look the same.
    ''' </summary>
    Public ReadOnly Property ZoomToPageWidth() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.ZoomToPageWidth
        Get
            Return "?"
        End Get
    End Property

    Public ReadOnly Property ZoomToWholePage() As String Implements Microsoft.Reporting.WinForms.IReportViewerMessages.ZoomToWholePage
        Get
            Return "?"
        End Get
    End Property

End Class

End Namespace
