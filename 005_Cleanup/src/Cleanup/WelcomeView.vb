' Provides a wizard page that keeps the cleanup settings it is given and reports to the wizard
' host which buttons to enable. Back, Next and Finish are worked out from the navigator's
' neighbouring view names, so Finish is offered only on the last page.
Namespace Cleanup
Friend Class WelcomeView
    Inherits Pelvera.Windows.Application.UI.FormView
    Implements Pelvera.Windows.Application.UI.IWizardViewTransition

    Private cleanupSettings As NTFSManagerTaskCleaner.CleanupSettings


    Friend Sub New(ByVal viewName As String, ByVal settings As NTFSManagerTaskCleaner.CleanupSettings)
        MyBase.New(viewName)
        cleanupSettings = settings
        InitializeComponent()

    End Sub

    Public ReadOnly Property SupportsCancel() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsCancel
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsFinish() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsFinish
        Get
            ' An empty next view name marks the last page; for example, a one-page wizard gets
            ' Finish but no Next.
            Return Me.Navigator.NextViewName = String.Empty
        End Get
    End Property

    Public ReadOnly Property SupportsBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsBack
        Get
            Return Me.Navigator.PreviousViewName <> String.Empty
        End Get
    End Property

    Public ReadOnly Property SupportsNext() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsNext
        Get
            Return Me.Navigator.NextViewName <> String.Empty
        End Get
    End Property

    Public ReadOnly Property ValidateOnBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.ValidateOnBack
        Get
            ' Going back does not run this page's validation.
            Return False
        End Get
    End Property

End Class
End Namespace
