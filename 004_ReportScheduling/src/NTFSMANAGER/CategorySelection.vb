' A wizard page on the framework's FormView that tells the wizard, through IWizardViewTransition,
' which navigation buttons to enable. It offers Next and Cancel but neither Back nor Finish, which
' suits a page the user cannot step back from and must pass through to go on.
Namespace NTFSMANAGER
Public Class CategorySelection
    Inherits Pelvera.Windows.Application.UI.FormView
    Implements Pelvera.Windows.Application.UI.IWizardViewTransition

    Public Sub New(ByVal viewname As String)

        ' This call is required by the Windows Form Designer.
        MyBase.New(viewname)
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
    ''' <summary>
    ''' Parameterless constructor for callers that give no view name; InitializeComponent still runs
    ''' after the base constructor, as in the named overload.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        MyBase.New()
        InitializeComponent()


    End Sub

#Region "Implements Pelvera.Windows.Application.UI.IWizardViewTransition"

    Public ReadOnly Property SupportsBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsBack
        Get
            ' False keeps Back disabled, so this page cannot return to an earlier one.
            Return False
        End Get

    End Property

    Public ReadOnly Property SupportsCancel() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsCancel
        Get
            Return True
        End Get

    End Property

    Public ReadOnly Property SupportsFinish() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsFinish
        Get
            Return False
        End Get

    End Property

    Public ReadOnly Property SupportsNext() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsNext
        Get
            Return True
        End Get

    End Property

    ReadOnly Property ValidateOnBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.ValidateOnBack
        Get

        End Get
    End Property

#End Region

End Class
End Namespace
