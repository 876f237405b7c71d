' AppServices: the uninstall wizard's My -- Application is the one UninstallWizardApplication
' that Main runs, Computer is My.Computer.
Namespace UninstallWizard

    Friend NotInheritable Class AppServices

        Private Shared ReadOnly _application As New UninstallWizardApplication

        Friend Shared ReadOnly Property Application() As UninstallWizardApplication
            Get
                Return _application
            End Get
        End Property

        Friend Shared ReadOnly Property Computer() As Microsoft.VisualBasic.Devices.Computer
            Get
                Return My.Computer
            End Get
        End Property

    End Class

End Namespace
