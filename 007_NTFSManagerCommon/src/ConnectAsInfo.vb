' Stores one connection's domain, host, user name, password, connection ID, status, cancel flag
' and last error, all behind private properties. Callers reach them only through GetInfo and
' SetInfo, which pick a property by a ConnectionManager.ConMGRPropertyEnum value.
' ConnectionManager keeps these objects in a Collection keyed by the lower-cased connection ID and
' reads them back through GetInfo. The two error properties are read-once: getting either one
' resets it. Option Strict Off lets SetInfo assign its Object argument to typed properties, with
' the conversion done at run time.
Option Strict Off
Option Explicit On 

Imports NTFSManagerCommon.ConnectionManager

<System.Runtime.InteropServices.ProgId("ConnectAsInfo_NET.ConnectAsInfo")> _
Public Class ConnectAsInfo
    Private m_ConnectionStatus As ConnectionManager.ConMGRConnectionStatusEnum
    Private m_strDomain As String
    Private m_strHostName As String
    Private m_strUserName As String
    Private m_strPassword As String
    Private m_bLoginCanceled As Boolean
    ''' <summary>
    ''' ConnectionManager.AddConnection reads this value, lower-cases it and uses it as the
    ''' Collection key, so it must be set before the object is added.
    ''' </summary>
    Private m_strConnectionID As String
    Private m_lLastError As Integer
    Private m_strLastErrorDescription As String

    ''' <summary>
    ''' Reading this value clears it to vbNullString, so a second read returns nothing until SetInfo
    ''' stores a new description.
    ''' </summary>
    Private Property ConnectionErrorDescription() As String
        Get
            ConnectionErrorDescription = m_strLastErrorDescription
            m_strLastErrorDescription = vbNullString
        End Get
        Set(ByVal Value As String)
            m_strLastErrorDescription = Value
        End Set
    End Property
    ''' <summary>
    ''' Reading this value resets it to 0. For example, after storing 5, the first GetInfo returns 5
    ''' and the next returns 0.
    ''' </summary>
    Private Property LastConnectionError() As Integer
        Get
            LastConnectionError = m_lLastError
            m_lLastError = 0
        End Get
        Set(ByVal Value As Integer)
            m_lLastError = Value
        End Set
    End Property
    Private Property LoginCanceled() As Boolean
        Get
            LoginCanceled = m_bLoginCanceled
        End Get
        Set(ByVal Value As Boolean)
            m_bLoginCanceled = Value
        End Set
    End Property
    Private Property Domain() As String
        Get
            Domain = m_strDomain
        End Get
        Set(ByVal Value As String)
            m_strDomain = Value
        End Set
    End Property
    Private Property HostName() As String
        Get
            HostName = m_strHostName
        End Get
        Set(ByVal Value As String)
            m_strHostName = Value
        End Set
    End Property
    Private Property UserName() As String
        Get
            UserName = m_strUserName
        End Get
        Set(ByVal Value As String)
            m_strUserName = Value
        End Set
    End Property
    Private Property Password() As String
        Get
            Password = m_strPassword
        End Get
        Set(ByVal Value As String)
            m_strPassword = Value
        End Set
    End Property
    Private Property ConnectionID() As String
        Get
            ConnectionID = m_strConnectionID
        End Get
        Set(ByVal Value As String)
            m_strConnectionID = Value
        End Set
    End Property
    Private Property ConnectionStatus() As ConnectionManager.ConMGRConnectionStatusEnum
        Get
            ConnectionStatus = m_ConnectionStatus
        End Get
        Set(ByVal Value As ConnectionManager.ConMGRConnectionStatusEnum)
            m_ConnectionStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' Property values with no matching Case fall through and return Nothing. PropertyName is ByRef
    ''' but is never assigned here.
    ''' </summary>
    Public Function GetInfo(ByRef PropertyName As ConnectionManager.ConMGRPropertyEnum) As Object
        Dim retValue As Object
        retValue = Nothing
        '-----------------------------------------------------------
        Select Case PropertyName
            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyDomainName
                retValue = Domain

            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyHostName
                retValue = HostName

            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyUserName
                retValue = UserName

            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyPassword
                retValue = Password

            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyConnectionStatus
                retValue = ConnectionStatus

            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyLoginCanceled
                retValue = LoginCanceled

            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyConnectionID
                retValue = ConnectionID

            ' Reading through this branch consumes the stored error, because the property getter
            ' resets it.
            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyLastConnectionError
                retValue = LastConnectionError

            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyLastConnectionErrorDesc
                retValue = ConnectionErrorDescription
        End Select
        '-----------------------------------------------------------
        GetInfo = retValue
    End Function

    ''' <summary>
    ''' Each value is converted at run time to the target property's type. A value that cannot be
    ''' converted, such as "abc" for LastConnectionError, raises an error, and property values with
    ''' no matching Case are ignored.
    ''' </summary>
    Public Sub SetInfo(ByRef PropertyName As ConnectionManager.ConMGRPropertyEnum, ByRef varPropValue As Object)

        Select Case PropertyName
            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyDomainName
                Domain = varPropValue

            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyHostName
                HostName = varPropValue

            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyUserName
                UserName = varPropValue

            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyPassword
                Password = varPropValue

            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyConnectionStatus
                ' An Integer such as 1 converts to ConMGRConnectionStatusConnected, which matches
                ' the enum's numeric values.
                ConnectionStatus = varPropValue

            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyLoginCanceled
                LoginCanceled = varPropValue

            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyConnectionID
                ConnectionID = varPropValue

            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyLastConnectionError
                LastConnectionError = varPropValue

            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyLastConnectionErrorDesc
                ConnectionErrorDescription = varPropValue
        End Select
    End Sub

    ''' <summary>
    ''' The two last-error fields are not set here and keep their defaults of 0 and Nothing. Status
    ''' starts as NotConnected, not Unknown.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        m_strDomain = vbNullString
        m_strHostName = vbNullString
        m_strUserName = vbNullString
        m_strPassword = vbNullString
        m_bLoginCanceled = False
        m_strConnectionID = vbNullString
        m_ConnectionStatus = ConnectionManager.ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected
    End Sub
    ''' <summary>
    ''' Runs the initializer so that every new instance starts with the same defaults.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

End Class
