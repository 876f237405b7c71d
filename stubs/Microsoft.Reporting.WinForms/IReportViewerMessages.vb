' Stands in for the Report Viewer's IReportViewerMessages: the texts a host can give the viewer's toolbar,
' menus and prompts (009 implements it).
Namespace Microsoft.Reporting.WinForms

    Public Interface IReportViewerMessages
        ReadOnly Property BackButtonToolTip() As String
        ReadOnly Property BackMenuItemText() As String
        ReadOnly Property ChangeCredentialsText() As String
        ReadOnly Property CurrentPageTextBoxToolTip() As String
        ReadOnly Property DocumentMapButtonToolTip() As String
        ReadOnly Property DocumentMapMenuItemText() As String
        ReadOnly Property ExportButtonToolTip() As String
        ReadOnly Property ExportMenuItemText() As String
        ReadOnly Property FalseValueText() As String
        ReadOnly Property FindButtonText() As String
        ReadOnly Property FindButtonToolTip() As String
        ReadOnly Property FindNextButtonText() As String
        ReadOnly Property FindNextButtonToolTip() As String
        ReadOnly Property FirstPageButtonToolTip() As String
        ReadOnly Property LastPageButtonToolTip() As String
        ReadOnly Property NextPageButtonToolTip() As String
        ReadOnly Property NoMoreMatches() As String
        ReadOnly Property NullCheckBoxText() As String
        ReadOnly Property NullCheckBoxToolTip() As String
        ReadOnly Property NullValueText() As String
        ReadOnly Property PageOf() As String
        ReadOnly Property PageSetupButtonToolTip() As String
        ReadOnly Property PageSetupMenuItemText() As String
        ReadOnly Property ParameterAreaButtonToolTip() As String
        ReadOnly Property PasswordPrompt() As String
        ReadOnly Property PreviousPageButtonToolTip() As String
        ReadOnly Property PrintButtonToolTip() As String
        ReadOnly Property PrintLayoutButtonToolTip() As String
        ReadOnly Property PrintLayoutMenuItemText() As String
        ReadOnly Property PrintMenuItemText() As String
        ReadOnly Property ProgressText() As String
        ReadOnly Property RefreshButtonToolTip() As String
        ReadOnly Property RefreshMenuItemText() As String
        ReadOnly Property SearchTextBoxToolTip() As String
        ReadOnly Property SelectAll() As String
        ReadOnly Property SelectAValue() As String
        ReadOnly Property StopButtonToolTip() As String
        ReadOnly Property StopMenuItemText() As String
        ReadOnly Property TextNotFound() As String
        ReadOnly Property TotalPagesToolTip() As String
        ReadOnly Property TrueValueText() As String
        ReadOnly Property UserNamePrompt() As String
        ReadOnly Property ViewReportButtonText() As String
        ReadOnly Property ViewReportButtonToolTip() As String
        ReadOnly Property ZoomControlToolTip() As String
        ReadOnly Property ZoomMenuItemText() As String
        ReadOnly Property ZoomToPageWidth() As String
        ReadOnly Property ZoomToWholePage() As String
    End Interface

End Namespace
