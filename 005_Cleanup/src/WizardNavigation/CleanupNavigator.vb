' Drives the cleanup wizard's pages. It registers three named views and builds each one by name on
' demand, all sharing one CleanupSettings. The process view is kept in a field so DoCleanup can
' start it. That view also receives the wizard's IFinishable, which lets it call Finish.
Imports Pelvera.Windows.Application.UI
Imports Pelvera.Windows.Application.Logging
Imports NTFSManagerTaskCleaner
Imports Cleanup
Imports Wizard

Namespace WizardNavigation
Friend Class CleanupNavigator
    Inherits NavigatorBase

    Private settings As CleanupSettings
    Private uninstallView As CleanupWizardView
    Private wizardClose As IFinishable

    Sub New(ByVal containerPanel As System.Windows.Forms.Panel, ByVal settings As CleanupSettings, ByVal wizardClose As IFinishable)
        MyBase.New(containerPanel)
        MyBase.IsWelcomeViewAttached = True
        Me.settings = settings
        Me.wizardClose = wizardClose
    End Sub

    Protected Overrides Sub Initialize()
        ' These names must match the Case labels in CreateFormView.
        Views.AddLast("Welcome")
        Views.AddLast("CleanupOptions")
        Views.AddLast("CleanupProcess")
    End Sub

    Protected Overrides Function CreateFormView(ByVal viewName As String) As Pelvera.Windows.Application.UI.FormView
        Dim view As FormView = Nothing

        ' An unrecognised name returns Nothing.
        Select Case viewName
            Case "Welcome"
                view = New WelcomeView(viewName, settings)
            Case "CleanupOptions"
                view = New CleanupOptionsView(viewName, settings)
            Case "CleanupProcess"
                ' DoCleanup relies on this field, which is filled only when this view is built.
                Me.uninstallView = New CleanupWizardView(viewName, settings, wizardClose)
                view = Me.uninstallView
        End Select
        Return view 'returning the view
    End Function

    Public Sub DoCleanup()
        Try
            ' Exceptions from Start are logged here and not passed to the caller.
            Me.uninstallView.Start()
        Catch ex As Exception
            ErrorLog.ActiveErrorLogWriter.WriteToLog("DefaultNavigator", "DoCleanup", ex.Message)
        End Try
    End Sub

End Class
End Namespace
