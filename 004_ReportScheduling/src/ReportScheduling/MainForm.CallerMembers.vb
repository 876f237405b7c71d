' Written for the build: MainForm members its callers use and no piece declares (SetFiltered beside
' SetCustomized, the printer flag StartupHelpers sets, the active-child activation, and the three
' components MainForm.InitializeComponent.Designer creates).
Namespace ReportScheduling
Partial Friend Class MainForm

    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents dlgOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents mnuContectMenu As System.Windows.Forms.ContextMenuStrip

    ''' <summary>
    ''' Set by StartupHelpers' printer check at start-up.
    ''' </summary>
    Public ISPrinterAvailable As Boolean

    ''' <summary>
    ''' Shows the "Filtered" status label for a filtered child, as SetCustomized does for "Customized".
    ''' </summary>
    Public Sub SetFiltered(ByVal ABFilteredFlag As Boolean)
        filterStatus.Visible = ABFilteredFlag
    End Sub

    Private Sub SetActiveWindow()
        ActiveMdiChild.Activate()
    End Sub

End Class
End Namespace
