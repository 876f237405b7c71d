' Written for the start path: MainForm's constructor, which builds the designer's form
' (MainForm.InitializeComponent.Designer's InitializeComponent), and its Load: the report
' tree gets the built-in reports (PopulateReportTree) and the action pane opens as the saved
' settings (ShowActionPane / AutoHideMode, read by DomainTreeHelpers.GetActionPaneSetting) say, and
' with no child window open the report items are disabled (SetDataAvailable); then the configuration
' wizard opens as the start sets out (IsFirstTimeLoad, the saved "Show at startup").
Namespace ReportScheduling
Partial Friend Class MainForm

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strShowActionPane As String = "", strAutoHideMode As String = "", strShowWizard As String = ""
        Try
            PopulateReportTree()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MainForm_Load")
        End Try
        DomainTreeHelpers.GetActionPaneSetting(strShowActionPane, strAutoHideMode)
        _isAutoHide = (strAutoHideMode = "Y")
        pbAutoHide.Image = IIf(_isAutoHide, pbHideON.Image, pbHideOFF.Image)
        mnuActionPane.Checked = (strShowActionPane <> "N")
        fraActionPane.Visible = mnuActionPane.Checked
        ToggleActionPaneVisibility(mnuActionPane, System.EventArgs.Empty)
        SetDataAvailable(False)
        ' A first start (no settings yet, or a SQL back end without its login) opens the database
        ' settings; otherwise the startup wizard shows as its saved "Show at startup" says.
        If IsFirstTimeLoad Then
            DomainTreeHelpers.InitializeDatabaseSettings()
        ElseIf DomainTreeHelpers.GetStartupWizardSetting(strShowWizard) AndAlso strShowWizard = "Y" Then
            Dim wizard As New NTFSMANAGER.frmStartupWizard(True)
            wizard.ShowDialog()
        End If
    End Sub

End Class
End Namespace
