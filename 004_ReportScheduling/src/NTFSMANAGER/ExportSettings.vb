' Provides a wizard page built on FormView that tells the wizard host, through
' IWizardViewTransition, which navigation buttons to offer. Back, Next and Cancel are on and
' Finish is off, so the wizard moves on from this page rather than ending here.
Imports Pelvera.Windows.Application.UI
Namespace NTFSMANAGER
Public Class ExportSettings
    Inherits FormView
    Implements IWizardViewTransition


    ''' <summary>
    ''' The view name goes to the FormView base before InitializeComponent builds the designer
    ''' controls.
    ''' </summary>
    Public Sub New(ByVal viewname As String)
        MyBase.New(viewname)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub


#Region "Implements IWizardViewTransition"

    ReadOnly Property SupportsBack() As Boolean Implements IWizardViewTransition.SupportsBack
        Get
            Return True
        End Get
    End Property

    ReadOnly Property SupportsNext() As Boolean Implements IWizardViewTransition.SupportsNext
        Get
            Return True
        End Get
    End Property

    ReadOnly Property SupportsFinish() As Boolean Implements IWizardViewTransition.SupportsFinish
        Get
            Return False
        End Get
    End Property

    ReadOnly Property SupportsCancel() As Boolean Implements IWizardViewTransition.SupportsCancel
        Get
            Return True
        End Get
    End Property

    ReadOnly Property ValidateOnBack() As Boolean Implements IWizardViewTransition.ValidateOnBack
        Get

        End Get
    End Property
#End Region
End Class
End Namespace
