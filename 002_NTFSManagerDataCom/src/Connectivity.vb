''' <summary>
''' Gathers the Win32 network-connection vocabulary used when attaching to a remote share:
''' connection flag bits that can be OR-ed together, the numeric error codes the networking calls
''' return, ANSI declarations of the two Mpr.dll add-connection functions, and the NETRESOURCE
''' layout with enums for its scope, type, display type and usage fields. The class has no logic of
''' its own. A caller fills a NETRESOURCE, passes it by reference with a password, user name and
''' flags, and compares the integer result with the error constants, where zero means success.
''' CredUI imports this class and takes its disk resource type from NETRESOURCEType, but declares
''' its own Unicode-aware resource structure and connection call.
''' </summary>
Public Class Connectivity

    Public Const CONNECT_UPDATE_PROFILE As Integer = &H1
    Public Const CONNECT_INTERACTIVE As Integer = &H8
    Public Const ERROR_ACCESS_DENIED As Integer = 5
    Public Const ERROR_ALREADY_ASSIGNED As Integer = 85
    Public Const ERROR_BAD_DEV_TYPE As Integer = 66
    Public Const ERROR_BAD_DEVICE As Integer = 1200
    Public Const ERROR_BAD_NET_NAME As Integer = 67
    Public Const ERROR_BAD_PROFILE As Integer = 1206
    Public Const ERROR_BAD_PROVIDER As Integer = 1204
    Public Const ERROR_BUSY As Integer = 170
    Public Const ERROR_CANCELLED As Integer = 1223
    Public Const ERROR_CANNOT_OPEN_PROFILE As Integer = 1205
    Public Const ERROR_DEVICE_ALREADY_REMEMBERED As Integer = 1202
    Public Const ERROR_EXTENDED_ERROR As Integer = 1208
    Public Const ERROR_INVALID_PASSWORD As Integer = 86
    Public Const ERROR_NO_NET_OR_BAD_PATH As Integer = 1203
    Public Const ERROR_ALREADY_CONNECTED As Integer = 1219
    Public Const NO_ERROR As Integer = 0

    Private result As Long

    Public Declare Ansi Function WNetAddConnection2 Lib "Mpr.dll" Alias "WNetAddConnection2A" ( _
        ByRef lpNetResource As NETRESOURCE, _
        ByVal lpPassword As String, _
        ByVal lpUserName As String, _
        ByVal dwFlags As Integer) As Integer

    Public Declare Ansi Function WNetAddConnection3 Lib "Mpr.dll" Alias "WNetAddConnection3A" ( _
        ByVal hwndOwner As Integer, _
        ByRef lpNetResource As NETRESOURCE, _
        ByVal lpPassword As String, _
        ByVal lpUserName As String, _
        ByVal dwFlags As Integer) As Integer

    Public Structure NETRESOURCE
        Public dwScope As Integer
        Public dwType As Integer
        Public dwDisplayType As Integer
        Public dwUsage As Integer
        Public lpLocalName As String
        Public lpRemoteName As String
        Public lpComment As String
        Public lpProvider As String
    End Structure

    Public Enum NETRESOURCEDisplayType As Integer
        RESOURCEDISPLAYTYPE_GENERIC = 0
        RESOURCEDISPLAYTYPE_DOMAIN = 1
        RESOURCEDISPLAYTYPE_SERVER = 2
        RESOURCEDISPLAYTYPE_SHARE = 3
    End Enum

    Public Enum NETRESOURCEScope As Integer
        RESOURCE_CONNECTED = 1
        RESOURCE_GLOBALNET = 2
        RESOURCE_REMEMBERED = 3
    End Enum

    Public Enum NETRESOURCEType As Integer
        RESOURCETYPE_ANY = 0
        RESOURCETYPE_DISK = 1
        RESOURCETYPE_PRINT = 2
    End Enum

    Public Enum NETRESOURCEUsage As Integer
        RESOURCEUSAGE_CONNECTABLE = 1
        RESOURCEUSAGE_CONTAINER = 2
    End Enum

End Class
