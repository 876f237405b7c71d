' Provides the wizard page where the run ends: a FormView whose IWizardViewTransition answers
' allow Back, Finish and Cancel but turn Next off.
Imports Pelvera.Windows.Application.UI
Namespace NTFSMANAGER
Public Class Summary
    Inherits FormView
    Implements IWizardViewTransition


    ''' <summary>
    ''' As in ExportSettings, the name goes to the FormView base first and the designer controls are
    ''' created after it.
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

    ''' <summary>
    ''' Next is off and Finish is on, so from this view the user can only finish, step back or
    ''' cancel.
    ''' </summary>
    ReadOnly Property SupportsNext() As Boolean Implements IWizardViewTransition.SupportsNext
        Get
            Return False
        End Get
    End Property

    ReadOnly Property SupportsFinish() As Boolean Implements IWizardViewTransition.SupportsFinish
        Get
            Return True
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
