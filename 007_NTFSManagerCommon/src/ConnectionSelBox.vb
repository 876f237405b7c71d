''' <summary>
''' Two data holders carry a user's connection choices: user name, domain or domain-controller name,
''' operation mode, and flags including Connect. ConnectionSelInfo adds the domain fields and the
''' SelectDomain and EnterDomainName flags, while ForestConnectSelInfo holds only the DC name, user
''' name, StoreApplet, OperationMode and Connect. Neither class has logic: each property reads and
''' writes its own field with no checks.
''' </summary>
Public Class ConnectionSelInfo
    ''' <summary>
    ''' UserName starts as an empty string, but DomainName and DCName start as Nothing, so callers
    ''' comparing these fields must handle both cases.
    ''' </summary>
    Private m_UserName As String = String.Empty
    Private m_SelectDomain As Boolean
    Private m_EnterDomainName As Boolean
    Private m_StoreApplet As Boolean
    ''' <summary>
    ''' The setter stores any integer unchanged; no range or meaning is enforced here.
    ''' </summary>
    Private m_OperationMode As Integer
    ''' <summary>
    ''' Backing field for Connect. It starts False, so an instance reports no connection chosen
    ''' until Connect is set.
    ''' </summary>
    Private m_ConnectionSeleted As Boolean = False
    Private m_DomainName As String
    Private m_DCName As String

    Public Property DCName() As String
        Get
            Return m_DCName
        End Get
        Set(ByVal Value As String)
            m_DCName = Value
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
    Public Property SelectDomain() As Boolean
        Get
            Return m_SelectDomain
        End Get
        Set(ByVal Value As Boolean)
            m_SelectDomain = Value
        End Set
    End Property
    Public Property EnterDomainName() As Boolean
        Get
            Return m_EnterDomainName
        End Get
        Set(ByVal Value As Boolean)
            m_EnterDomainName = Value
        End Set
    End Property

    Public Property StoreApplet() As Boolean
        Get
            Return m_StoreApplet
        End Get
        Set(ByVal Value As Boolean)
            m_StoreApplet = Value
        End Set
    End Property

    Public Property OperationMode() As Integer
        Get
            Return m_OperationMode
        End Get
        Set(ByVal Value As Integer)
            m_OperationMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes m_ConnectionSeleted; the property name and the field name differ.
    ''' </summary>
    Public Property Connect() As Boolean
        Get
            Return m_ConnectionSeleted
        End Get
        Set(ByVal Value As Boolean)
            m_ConnectionSeleted = Value
        End Set
    End Property
End Class


''' <summary>
''' Unlike ConnectionSelInfo, DCName starts as an empty string, and there are no domain-name or
''' domain-selection members.
''' </summary>
Public Class ForestConnectSelInfo
    Private m_DCName As String = String.Empty
    Private m_StoreApplet As Boolean
    Private m_OperationMode As Integer
    Private m_UserName As String = String.Empty
    Private m_ConnectionSeleted As Boolean = False

    Public Property DCName() As String
        Get
            Return m_DCName
        End Get
        Set(ByVal Value As String)
            m_DCName = Value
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

    Public Property StoreApplet() As Boolean
        Get
            Return m_StoreApplet
        End Get
        Set(ByVal Value As Boolean)
            m_StoreApplet = Value
        End Set
    End Property

    Public Property OperationMode() As Integer
        Get
            Return m_OperationMode
        End Get
        Set(ByVal Value As Integer)
            m_OperationMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by m_ConnectionSeleted, which starts False, the same as in ConnectionSelInfo.
    ''' </summary>
    Public Property Connect() As Boolean
        Get
            Return m_ConnectionSeleted
        End Get
        Set(ByVal Value As Boolean)
            m_ConnectionSeleted = Value
        End Set
    End Property
End Class
