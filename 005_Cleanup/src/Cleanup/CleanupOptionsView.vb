' Shows a wizard page with two check boxes for cleanup and uninstall, and turns the user's choice
' into values on a shared CleanupSettings object. Validate blocks moving on until at least one box
' is checked. Save then copies the choice into the settings. The navigation properties enable
' Back, Next and Finish from the navigator's previous and next view names.
Imports Pelvera.Windows.Application.Logging
Imports Pelvera.Windows.Application.UI
Imports NTFSManagerTaskCleaner
Namespace Cleanup
Friend Class CleanupOptionsView
    Inherits FormView
    Implements IWizardViewTransition

    ''' <summary>
    ''' Passed in by the creator of the view, so the values Save writes are read back through that
    ''' same object.
    ''' </summary>
    Dim _cleanupSettings As CleanupSettings
    Friend Sub New(ByVal Name As String, ByVal cleanupSettings As CleanupSettings)
        MyBase.New(Name)
        _cleanupSettings = cleanupSettings
        InitializeComponent()
    End Sub


    Public ReadOnly Property SupportsCancel() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsCancel
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsFinish() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsFinish
        Get
            ' Finish is offered only when there is no next view, which is the inverse of
            ' SupportsNext, so exactly one of the two is true.
            Return (Me.Navigator.NextViewName = String.Empty)
        End Get
    End Property

    Public ReadOnly Property SupportsBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsBack
        Get
            Return (Not (Me.Navigator.PreviousViewName = String.Empty))
        End Get
    End Property

    Public ReadOnly Property SupportsNext() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsNext
        Get
            Return (Not (Me.Navigator.NextViewName = String.Empty))
        End Get
    End Property

    ''' <summary>
    ''' Returning False means going back does not require this page to pass Validate.
    ''' </summary>
    Public ReadOnly Property ValidateOnBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.ValidateOnBack
        Get
            Return False
        End Get
    End Property

    Public Overrides Function Validate() As Boolean
        ' Either box alone is enough to pass, and the page fails only when both are unchecked.
        If CleanupOption.Checked = False And UninstallOption.Checked = False Then
            MessageBox.Show("Select at least one cleanup option to proceed", "NTFS Security Auditor Uninstall Wizard", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        Return True
    End Function

    Public Overrides Sub Save()
        Try

            ' Scheduled-task and worker-file cleanup both follow the single CleanupOption box,
            ' while stored profiles are always left in place.
            _cleanupSettings.CleanupScheduleTasks = CleanupOption.Checked
            _cleanupSettings.CleanupStoredProfiles = False
            _cleanupSettings.CleanupWorkerFiles = CleanupOption.Checked
            _cleanupSettings.UninstallProduct = True
        Catch ex As Exception
            ' The exception is logged and not rethrown, and the Finally block still runs the base
            ' Save.
            ErrorLog.ActiveErrorLogWriter.WriteToLog("CleanupOptionsView", "Save", ex.Message)
        Finally
            MyBase.Save()
        End Try
    End Sub


    ''' <summary>
    ''' Picking either option marks the view dirty, so the navigator saves the choice.
    ''' </summary>
    Private Sub UninstallOption_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UninstallOption.CheckedChanged, CleanupOption.CheckedChanged
        IsDirty = True
    End Sub

End Class
End Namespace
