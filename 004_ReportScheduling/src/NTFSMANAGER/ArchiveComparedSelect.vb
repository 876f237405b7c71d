' A wizard step view that tells the hosting wizard which navigation buttons apply while it is
' shown. Cancel, Back and Next are offered and Finish is not, so this step always sits between
' others rather than ending the wizard.
Imports System.Windows.Forms
Namespace NTFSMANAGER
Public Class ArchiveComparedSelect
    Implements Pelvera.Windows.Application.UI.IWizardViewTransition

    Public ReadOnly Property SupportsCancel() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsCancel
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Returning False means the user cannot complete the wizard from this step and must move on
    ''' with Next.
    ''' </summary>
    Public ReadOnly Property SupportsFinish() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsFinish
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property ValidateOnBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.ValidateOnBack
        Get
        End Get
    End Property
   
    Public ReadOnly Property SupportsBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsBack
        Get
            Return True
        End Get
    End Property
    Public ReadOnly Property SupportsNext() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsNext
        Get
            Return True
        End Get
    End Property
    Public Sub New(ByVal viewname As String)
        ' Visual Basic requires the base constructor call to come first, so the view name reaches
        ' the base class before InitializeComponent builds the controls.
        MyBase.New(viewname)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
End Namespace
