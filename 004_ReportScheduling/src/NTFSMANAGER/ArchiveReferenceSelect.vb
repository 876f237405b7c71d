' A wizard page built on the framework's FormView that tells the wizard, through
' IWizardViewTransition, which navigation buttons it allows. Back, Cancel and Next are offered but
' Finish is not, so the wizard cannot end on this page and has to move on to a later one.
Imports Pelvera.Windows.Application

Namespace NTFSMANAGER
Public Class ArchiveReferenceSelect
    Inherits Pelvera.Windows.Application.UI.FormView
    Implements Pelvera.Windows.Application.UI.IWizardViewTransition

    ''' <summary>
    ''' The view name goes to the base FormView before InitializeComponent builds the controls, so
    ''' the base view is set up before any control exists.
    ''' </summary>
    Public Sub New(ByVal viewname As String)

        ' This call is required by the Windows Form Designer.
        MyBase.New(viewname)
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

#Region "Implements Pelvera.Windows.Application.UI.IWizardViewTransition"

    Public ReadOnly Property SupportsBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsBack
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsCancel() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsCancel
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsFinish() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsFinish
        Get
            ' False keeps Finish unavailable while this page is shown.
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
