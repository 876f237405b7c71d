' Sets up an export wizard that adds an account-selection step to the base navigator's views. The
' profile info given to the constructor is stored, and CreateFormView passes it into the form
' built for that step.
Imports Pelvera.Windows.Application.UI
Imports System.Windows.Forms

Namespace NTFSManagerDomainScanner
Public Class ExportWizardNavigator
    Inherits NavigatorBase

    Private m_KeyFieldName As String
    Private m_TableName As String
    Private m_UserProfile As UserProfile
    Private m_UserProfInfo As UserProfileInfo
    Public Sub New(ByVal containerPanel As Panel, ByVal objUserInfo As UserProfileInfo)
        MyBase.New(containerPanel)
        Me.IsWelcomeViewAttached = True
        UserProfInfoObject = objUserInfo
    End Sub

    Public Property UserProfInfoObject() As UserProfileInfo
        Get
            Return m_UserProfInfo
        End Get
        Set(ByVal value As UserProfileInfo)

            m_UserProfInfo = value
        End Set
    End Property
#Region " Overriding functions "

    ''' <summary>
    ''' Turns a view name into a new form. Any name other than "AccountSelection" returns Nothing.
    ''' </summary>
    Protected Overrides Function CreateFormView(ByVal viewName As String) As FormView
        Dim view As FormView = Nothing
        Select Case viewName
            Case "AccountSelection"
                view = New AccountSelection(viewName, UserProfInfoObject)

        End Select
        Return view
    End Function

    Protected Overloads Overrides Sub Initialize()
        MyBase.Initialize()
        ' This name must match the Case label in CreateFormView, or this step gets no form.
        MyBase.Views.AddLast("AccountSelection")

    End Sub

#End Region


End Class
End Namespace
