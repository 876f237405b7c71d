''' <summary>
''' Holds a server name, domain, user name, password and IsLocal flag as plain properties with no
''' validation. Every string starts as an empty string and IsLocal starts False, so unset fields
''' read as "" rather than Nothing.
''' </summary>
Public Class DomainUserNameandPasswordInfo
    Private m_ServerName As String = String.Empty
    Private m_DomainName As String = String.Empty
    Private m_UserName As String = String.Empty
    ''' <summary>
    ''' The password is kept as plain text in a String and returned unchanged by the getter.
    ''' </summary>
    Private m_Password As String = String.Empty
    Private m_IsLocal As Boolean = False

    Public Property IsLocal() As Boolean
        Get
            Return m_IsLocal
        End Get
        Set(ByVal Value As Boolean)
            m_IsLocal = Value
        End Set
    End Property
    Public Property ServerName() As String
        Get
            Return m_ServerName
        End Get
        Set(ByVal Value As String)
            m_ServerName = Value
        End Set
    End Property
    Public Property DomainName() As String
        Get
            Return m_DomainName
        End Get
        Set(ByVal Value As String)
            m_DomainName = Value
        End Set
    End Property
    Public Property UserName() As String
        Get
            Return m_UserName
        End Get
        Set(ByVal Value As String)
            m_UserName = Value
        End Set
    End Property
    Public Property Password() As String
        Get
            Return m_Password
        End Get
        Set(ByVal Value As String)
            m_Password = Value
        End Set
    End Property
End Class
