' Holds the settings for a single user profile operation and passes them along unchanged: the
' selected servers, the selected accounts, the operation mode, the profile type, the account-kind
' flags and several paths. No member validates or transforms a value except the two mode
' properties, which convert between enums and numbers. The dictionary properties return the stored
' instances, so any change a caller makes to them is shared with every other holder of this
' object. The profile supplied through ProfileObject sits in a public field, so it can be read
' directly even though its property is write-only.
Imports System.DirectoryServices.ActiveDirectory
Imports System.Collections.Generic
Imports System.DirectoryServices
Imports System.Windows.Forms
Imports Pelvera.NTFSManager.Analyser
Namespace NTFSManagerDomainScanner
Public Class UserProfileInfo
    Private _errorLogFileName As String
    Private _sAppPath As String
    Public mobjUserProfile As UserProfile
    Private objUserProfileInfo As UserProfileInfo
    ''' <summary>
    ''' This starts as an empty dictionary, so the getter returns Nothing only if a caller has
    ''' assigned Nothing through the setter.
    ''' </summary>
    Private _slctedServers As New Dictionary(Of String, String)
    ''' <summary>
    ''' Each key maps to a list of strings, and this class places no rule on what the keys or lists
    ''' contain.
    ''' </summary>
    Private _SelectedUserAccounts As New Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' String fields start as String.Empty, so their getters return an empty string rather than
    ''' Nothing until they are set.
    ''' </summary>
    Private _sProfileName As String = String.Empty
    ''' <summary>
    ''' With no assignment this holds 0, which is Modes.Create.
    ''' </summary>
    Private _sMode As Modes
    Private lstvSiteNames As Windows.Forms.ListView
    ''' <summary>
    ''' With no assignment this holds 0, which is ProfileType.Server.
    ''' </summary>
    Private _ProfileType As ProfileType
    Private _IsUserAccount As Boolean
    Private _IsLocalGroup As Boolean
    Private _IsGlobalGroup As Boolean
    Private _ScanProfileName As String = String.Empty
    Private _sProductVersion As String = String.Empty
    Private _sDbPath As String = String.Empty
    Public Enum Modes
        Create
        Edit
        Delete
    End Enum
    Public Enum ProfileType
        Server
        ScanProfile
    End Enum
    Public Property SelectedServers() As Dictionary(Of String, String)
        Get
            Return _slctedServers
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _slctedServers = value
        End Set
    End Property
    Public Property AppPath() As String
        Get
            Return _sAppPath
        End Get
        Set(ByVal value As String)
            _sAppPath = value
        End Set
    End Property
    ''' <summary>
    ''' Holds value of the error log
    ''' </summary>
    Public Property ErrorLogFileName() As String
        Get
            Return _errorLogFileName
        End Get
        Set(ByVal value As String)
            _errorLogFileName = value
        End Set
    End Property
    ''' <summary>
    ''' This property has no getter, so code reads the stored profile through mobjUserProfile.
    ''' </summary>
    Public WriteOnly Property ProfileObject() As UserProfile
        Set(ByVal value As UserProfile)
            mobjUserProfile = value
        End Set
    End Property
    Public Property ProfileName() As String
        Get
            Return _sProfileName
        End Get
        Set(ByVal value As String)
            _sProfileName = value
        End Set
    End Property
    Public Property SelectedUserAccounts() As Dictionary(Of String, List(Of String))
        Get
            Return _SelectedUserAccounts
        End Get
        Set(ByVal value As Dictionary(Of String, List(Of String)))
            _SelectedUserAccounts = value
        End Set
    End Property
    ''' <summary>
    ''' The getter turns the enum into its number as a string, so Edit becomes "1". The setter
    ''' parses the string back into a number, so "2" gives Delete. A non-numeric string throws an
    ''' InvalidCastException, and a number with no matching member, such as "7", is stored without
    ''' any check.
    ''' </summary>
    Public Property OperationMode() As String
        Get
            Return CStr(CInt(_sMode))
        End Get
        Set(ByVal value As String)
            _sMode = CType(CInt(value), Modes)
        End Set
    End Property
    ''' <summary>
    ''' This exposes the enum as an integer, where 1 means ScanProfile, and any other integer is
    ''' stored without a range check.
    ''' </summary>
    Public Property ScanProfileMode() As Integer
        Get
            Return _ProfileType
        End Get
        Set(ByVal value As Integer)
            _ProfileType = CType(value, ProfileType)
        End Set
    End Property
    Public Property IsUserAccount() As Boolean
        Get
            Return _IsUserAccount
        End Get
        Set(ByVal value As Boolean)
            _IsUserAccount = value
        End Set
    End Property
    Public Property IsLocalGroup() As Boolean
        Get
            Return _IsLocalGroup
        End Get
        Set(ByVal value As Boolean)
            _IsLocalGroup = value
        End Set
    End Property
    Public Property IsGlobalGroup() As Boolean
        Get
            Return _IsGlobalGroup
        End Get
        Set(ByVal value As Boolean)
            _IsGlobalGroup = value
        End Set
    End Property
    Public Property SelectedScanProfileName() As String
        Get
            Return _ScanProfileName
        End Get
        Set(ByVal value As String)
            _ScanProfileName = value
        End Set
    End Property
    Public Property ProductVersion() As String
        Get
            Return _sProductVersion
        End Get
        Set(ByVal value As String)
            _sProductVersion = value
        End Set
    End Property
    Public Property DatabasePath() As String
        Get
            Return _sDbPath
        End Get
        Set(ByVal value As String)
            _sDbPath = value
        End Set
    End Property
End Class
End Namespace
