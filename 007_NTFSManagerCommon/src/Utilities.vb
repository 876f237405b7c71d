Imports System
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Security.Permissions
Imports System.Security.AccessControl
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.DirectoryServices
''' <summary>
''' Class to hold the share domain wrapper
''' </summary>
''' <remarks></remarks>
Public Class ShareDomainWrapper
      ''' <summary>
    ''' Holds the Domain name of the shared folder
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Private mDomainName As String

    
    Public Property DomainName() As String
        Get
            Return mDomainName
        End Get
        Set(ByVal value As String)
            mDomainName = value
        End Set
    End Property
 ''' <summary>
    ''' Holds the Share path of the shared folder
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private mSharePath As String
    Public Property SharePath() As String
        Get
            Return mSharePath
        End Get
        Set(ByVal value As String)
            mSharePath = value
        End Set
    End Property

End Class
''' <summary>
''' Provides utility methods
''' </summary>
''' <remarks></remarks>
Public Class Utilities
    ''' <summary>
    ''' Passed to WriteToLog as the source module of each logged error.
    ''' </summary>
    Private ModuleName As String = "NTFSManagerCommon.Utilities"

    ''' <summary>
    ''' Win API to obtain workstation information
    ''' </summary>
    ''' <param name="LpServerName"></param>
    ''' <param name="Level"></param>
    ''' <param name="Lpbuf"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Declare Unicode Function NetWkstaGetInfo Lib "netapi32.dll" (ByVal LpServerName As String, _
        ByVal Level As Integer, ByRef Lpbuf As IntPtr) As Integer

    ''' <summary>
    ''' Win API to free the buffer allocated by the network API.
    ''' </summary>
    ''' <param name="lpByte"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Declare Unicode Function NetApiBufferFree Lib "netapi32.dll" _
        (ByVal lpByte As IntPtr) As Long

    ''' <summary>
    ''' The NETRESOURCE structure holds network resource information
    ''' </summary>
    ''' <remarks></remarks>
    <StructLayoutAttribute(LayoutKind.Sequential)> _
        Public Structure NETRESOURCE
        ''' <summary>
        ''' The field order and types must match the Win32 NETRESOURCE layout. LPTStr marshals as
        ''' Unicode on Windows NT platforms, which matches the wide entry point that Declare Auto
        ''' binds to.
        ''' </summary>
        Public dwScope As ResourceScope
        Public dwType As ResourceType
        Public dwDisplayType As ResourceDisplayType
        Public dwUsage As ResourceUsage
        <MarshalAs(UnmanagedType.LPTStr)> Public lpLocalName As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpRemoteName As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpComment As String
        <MarshalAs(UnmanagedType.LPTStr)> Public pProvider As String
    End Structure

    ''' <summary>
    '''  This structure is used to hide the underlying data structure returned 
    '''  from the NetWkstaGetInfo API call
    ''' </summary>
    ''' <remarks></remarks>
    Private Structure wkstaInfo
        Public wki100_platform_id As Integer
        ''' <summary>
        ''' The fields follow WKSTA_INFO_100, the structure returned for level 100. Reordering them
        ''' breaks PtrToStructure.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPWStr)> Public wki100_computername As String
        <MarshalAs(UnmanagedType.LPWStr)> Public wki100_langroup As String
        Public wki100_ver_major As Integer
        Public wki100_ver_minor As Integer
    End Structure

  
    Public Enum ResourceDisplayType
        RESOURCEDISPLAYTYPE_GENERIC = 0
        RESOURCEDISPLAYTYPE_DOMAIN = 1
        RESOURCEDISPLAYTYPE_SERVER = 2
        RESOURCEDISPLAYTYPE_SHARE = 3
        RESOURCEDISPLAYTYPE_FILE = 4
        RESOURCEDISPLAYTYPE_GROUP = 5
        RESOURCEDISPLAYTYPE_NETWORK = 6
        RESOURCEDISPLAYTYPE_ROOT = 7
        RESOURCEDISPLAYTYPE_SHAREADMIN = 8
        RESOURCEDISPLAYTYPE_DIRECTORY = 9
        RESOURCEDISPLAYTYPE_TREE = 10
        RESOURCEDISPLAYTYPE_NDSCONTAINER = 11
    End Enum


    Public Enum ResourceScope
        RESOURCE_CONNECTED = 1
        RESOURCE_GLOBALNET = 2
        RESOURCE_REMEMBERED = 3
        RESOURCE_RECENT = 4
        RESOURCE_CONTEXT = 5
    End Enum

 
    Public Enum ResourceType
        RESOURCETYPE_ANY = 0
        RESOURCETYPE_DISK = 1
        RESOURCETYPE_PRINT = 2
        RESOURCETYPE_RESERVED = 3
    End Enum


    Public Enum ResourceUsage
        RESOURCEUSAGE_CONNECTABLE = &H1
        RESOURCEUSAGE_CONTAINER = &H2
        RESOURCEUSAGE_NOLOCALDEVICE = &H4
        RESOURCEUSAGE_SIBLING = &H8
        RESOURCEUSAGE_ATTACHED = &H10
        ''' <summary>
        ''' &amp;H13 is CONNECTABLE (1), CONTAINER (2) and ATTACHED (&amp;H10) combined.
        ''' </summary>
        RESOURCEUSAGE_ALL = &H13
    End Enum

    ''' <summary>
    ''' Win API to connect to remote computer
    ''' </summary>
    ''' <param name="hwndOwner"></param>
    ''' <param name="lpNetResource"></param>
    ''' <param name="lpPassword"></param>
    ''' <param name="lpUserName"></param>
    ''' <param name="dwFlags"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Declare Auto Function WNetAddConnection3 Lib "mpr.dll" (ByVal hwndOwner As IntPtr, _
        ByRef lpNetResource As NETRESOURCE, ByVal lpPassword As String, _
        ByVal lpUserName As String, ByVal dwFlags As Integer) As Integer

    ''' <summary>
    ''' Win API to cancel the connection with remote computer
    ''' </summary>
    ''' <param name="lpName"></param>
    ''' <param name="dwFlags"></param>
    ''' <param name="fForce"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Declare Auto Function WNetCancelConnection2 Lib "mpr.dll" (ByVal lpName As String, ByVal dwFlags As Integer, ByVal fForce As Boolean) As Integer

    ''' <summary>
    ''' Gets the net bios name.
    ''' </summary>
    ''' <param name="ServerName">Name of the server.</param>
    ''' <param name="UserName">Name of the user.</param>
    ''' <param name="Password">The password.</param>
    ''' <param name="DomainName">Name of the domain.</param>
    ''' <param name="DCName">Name of the DC.</param>
    ''' <param name="ErrorMessage">The error message.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNetBiosName(ByVal ServerName As String, ByRef UserName As String, ByRef Password As String, ByRef DomainName As String, ByRef DCName As String, ByRef ErrorMessage As String) As Boolean
        Dim bl As Boolean = False
        Dim tWkstaInfo100 As wkstaInfo
        Dim retVal As Integer
        Dim connectResult As Integer
        Try
            Dim p As IntPtr = IntPtr.Zero
            ' Win32 error 5 is access denied. In that case one logon to the server's IPC$ share is
            ' tried with the given credentials, and the query is repeated once.
            retVal = NetWkstaGetInfo(ServerName, 100, p)
            If retVal = 5 Then
                ' connectResult is never examined. Whether the logon worked shows only through the
                ' second query's return value.
                ConnectToServer(ServerName, UserName, Password, connectResult)
                retVal = NetWkstaGetInfo(ServerName, 100, p)
            End If
            If retVal <> 0 Then ' NERR_Success
                ' Win32Exception turns the error code into the system's message text. ErrorMessage
                ' is set only on this path, not when an exception is caught.
                Dim myex As New Win32Exception(retVal)
                ErrorMessage = myex.Message
                WriteToLog(Err.Number, "Error occurred while binding to the computer: " + ServerName + "-" + myex.Message, ModuleName, "GetNetBiosName")
                myex = Nothing
                bl = False
            Else
                If retVal = 0 Then
                    tWkstaInfo100 = CType(Marshal.PtrToStructure(p, GetType(wkstaInfo)), wkstaInfo)
                    ' DomainName receives the remote LAN group, a domain or workgroup name, and
                    ' DCName receives the remote computer name. UserName and Password are never
                    ' changed.
                    DomainName = tWkstaInfo100.wki100_langroup
                    DCName = tWkstaInfo100.wki100_computername
                    bl = True

                End If
            End If

            tWkstaInfo100 = Nothing
            ' The strings were copied into managed strings by PtrToStructure, so the buffer can be
            ' freed after they are read. Freeing it earlier would leave nothing valid to read.
            If IntPtr.Zero <> p Then

                NetApiBufferFree(p)
                p = Nothing
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, ModuleName, "GetNetBiosName")

            bl = False
        End Try
        ' True only when a level 100 query succeeded and its fields were read.
        Return bl
    End Function

    ''' <summary>
    ''' Connects to server.
    ''' </summary>
    ''' <param name="sServerName">Name of the s server.</param>
    ''' <param name="sUserName">Name of the s user.</param>
    ''' <param name="sPassword">The s password.</param>
    ''' <param name="returnValue">The return value.</param>
    ''' <remarks></remarks>
    Private Sub ConnectToServer(ByVal sServerName As String, ByVal sUserName As String, ByVal sPassword As String, ByRef returnValue As Integer)
        Try
            Dim nr As NETRESOURCE

            'initialise a NETRESOURCE structure.
            nr = New NETRESOURCE

            Dim ipcPath As String = ""

            'assuming that the name of the server has already been dermined, open a connection to the IPC$ tree of the remote server   
            ipcPath = "\\" & sServerName & "\IPC$"
            ' Any existing connection to the same IPC$ name is dropped first. Because fForce is
            ' False, it is not dropped while files are open on it. This result is overwritten by
            ' the add call below.
            returnValue = WNetCancelConnection2(ipcPath, 0, False)

            'initialise the NETRESOURCE structure   
            nr.dwScope = ResourceScope.RESOURCE_GLOBALNET
            nr.dwType = ResourceType.RESOURCETYPE_ANY
            nr.dwDisplayType = ResourceDisplayType.RESOURCEDISPLAYTYPE_SERVER
            nr.dwUsage = ResourceUsage.RESOURCEUSAGE_CONNECTABLE
            nr.lpLocalName = Nothing
            nr.lpRemoteName = ipcPath
            nr.pProvider = Nothing

            'can now invoke WnetAddConnection3
            returnValue = WNetAddConnection3(0, nr, sPassword, sUserName, 0)
        Catch ex As Exception
            ' Win32 results are zero or positive, so -1 marks a managed exception rather than an
            ' API error.
            returnValue = -1
        End Try
    End Sub

    ''' <summary>
    ''' Cancels the net connection.
    ''' </summary>
    ''' <param name="serverName">Name of the server.</param>
    ''' <param name="returnValue">The return value.</param>
    ''' <remarks></remarks>
    Private Sub CancelNetConnection(ByVal serverName As String, ByRef returnValue As Integer)
        Try
            Dim ipcPath As String = ""
            'assuming that the name of the server has already been dermined, cancel the connection to the IPC$ tree of the remote server
            ipcPath = "\\" & serverName & "\IPC$"
            ' A zero return means the connection was removed. Any other value is a Win32 error
            ' code.
            returnValue = WNetCancelConnection2(ipcPath, 0, False)
        Catch ex As Exception
            returnValue = -1
        End Try
    End Sub

End Class
