' Stands in for PowerShell's runspaces (System.Management.Automation and .Runspaces). PowerShell is a host
' program that is not here: a pipeline takes its scripts and commands but runs none, returns no objects and
' says it had errors, so the caller's own error path reports the job as not done.

Namespace System.Management.Automation

    Public Class PSObject

        Private ReadOnly m_BaseObject As Object

        Public Sub New(ByVal obj As Object)
            m_BaseObject = obj
        End Sub

        Public Overrides Function ToString() As String
            If m_BaseObject Is Nothing Then Return String.Empty
            Return m_BaseObject.ToString()
        End Function

    End Class

End Namespace

Namespace System.Management.Automation.Runspaces

    Public NotInheritable Class RunspaceFactory

        Private Sub New()
        End Sub

        Public Shared Function CreateRunspace() As Runspace
            Return New Runspace()
        End Function

    End Class

    Public Enum RunspaceState
        BeforeOpen
        Opened
        Closed
    End Enum

    Public Class Runspace

        Private m_State As RunspaceState = RunspaceState.BeforeOpen
        Private ReadOnly m_SessionState As New SessionStateProxy()

        Friend Sub New()
        End Sub

        Public ReadOnly Property SessionStateProxy() As SessionStateProxy
            Get
                Return m_SessionState
            End Get
        End Property

        Public Sub Open()
            m_State = RunspaceState.Opened
        End Sub

        Public Sub Close()
            m_State = RunspaceState.Closed
        End Sub

        Public Function CreatePipeline() As Pipeline
            If m_State <> RunspaceState.Opened Then Throw New InvalidOperationException("The runspace is not open.")
            Return New Pipeline()
        End Function

    End Class

    Public Class SessionStateProxy

        Private ReadOnly m_Variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public Sub SetVariable(ByVal name As String, ByVal value As Object)
            m_Variables(name) = value
        End Sub

    End Class

    Public Class Command

        Public ReadOnly Property CommandText As String
        Public ReadOnly Property IsScript As Boolean

        Public Sub New(ByVal command As String, ByVal isScript As Boolean)
            CommandText = command
            Me.IsScript = isScript
        End Sub

        Public Overrides Function ToString() As String
            Return CommandText
        End Function

    End Class

    Public Class CommandCollection
        Inherits Collection(Of Command)

        Public Overloads Sub Add(ByVal command As String)
            Add(New Command(command, False))
        End Sub

        Public Sub AddScript(ByVal scriptContents As String)
            Add(New Command(scriptContents, True))
        End Sub

    End Class

    Public Class Pipeline

        Private ReadOnly m_Commands As New CommandCollection()
        Private m_HadErrors As Boolean

        Friend Sub New()
        End Sub

        Public ReadOnly Property Commands() As CommandCollection
            Get
                Return m_Commands
            End Get
        End Property

        ''' <summary>True after Invoke when any command was given: none of them could run here.</summary>
        Public ReadOnly Property HadErrors() As Boolean
            Get
                Return m_HadErrors
            End Get
        End Property

        Public Function Invoke() As Collection(Of PSObject)
            m_HadErrors = m_Commands.Count > 0
            Return New Collection(Of PSObject)()
        End Function

    End Class

End Namespace
