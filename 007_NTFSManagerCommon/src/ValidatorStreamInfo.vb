''' <summary>
''' Class to Hold stream information
''' </summary>
''' <remarks></remarks>
Public Class ValidatorStreamInfo
    ''' <summary>
    ''' stores StreamWriter object
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private mOpenStream As IO.StreamWriter

    ''' <summary>
    ''' This class only carries the writers. It never opens, flushes or disposes them, so whoever
    ''' assigns a stream must close it.
    ''' </summary>
    Public Property OpenStream() As IO.StreamWriter
        Get
            Return mOpenStream
        End Get
        Set(ByVal value As IO.StreamWriter)
            mOpenStream = value
        End Set
    End Property

    ''' <summary>
    ''' stores StreamWriter object
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private mOpenValidatorStream As IO.StreamWriter
    Public Property OpenValidatorStream() As IO.StreamWriter
        Get
            Return mOpenValidatorStream
        End Get
        Set(ByVal value As IO.StreamWriter)
            mOpenValidatorStream = value
        End Set
    End Property
    ''' <summary>
    ''' stores StreamWriter object
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private _OpenTaskUpdaterStream As IO.StreamWriter
    ''' <summary>
    ''' Can be Nothing, as can the other writers, until assigned.
    ''' </summary>
    Public Property OpenTaskUpdaterStream() As IO.StreamWriter
        Get
            Return _OpenTaskUpdaterStream
        End Get
        Set(ByVal value As IO.StreamWriter)
            _OpenTaskUpdaterStream = value
        End Set
    End Property
    ''' <summary>
    ''' Holds task start time
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private _TaskStartTime As String
    ''' <summary>
    ''' Kept as text with no format enforced. Any comparison or parsing depends on whoever writes
    ''' the value.
    ''' </summary>
    Public Property TaskStartTime() As String
        Get
            Return _TaskStartTime
        End Get
        Set(ByVal value As String)
            _TaskStartTime = value
        End Set
    End Property
    ''' <summary>
    ''' Holds task end time
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private _TaskEndTime As String
    ''' <summary>
    ''' Follows the same text rule as TaskStartTime. Nothing checks that it comes after the start
    ''' time.
    ''' </summary>
    Public Property TaskEndTime() As String
        Get
            Return _TaskEndTime
        End Get
        Set(ByVal value As String)
            _TaskEndTime = value
        End Set
    End Property


End Class
