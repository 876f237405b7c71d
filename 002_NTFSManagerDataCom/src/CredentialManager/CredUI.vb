' Wraps the Windows credential UI and network connection calls so callers can prompt for
' credentials, split a user name into user and domain, confirm or reject credentials for a target,
' and connect to a remote server. The shared wrappers give the native function empty 100-character
' StringBuilder buffers, copy their contents back through ByRef parameters, and return the native
' code unchanged. ShowConnectionDialog first probes the server's remote registry through
' IsRegistryAccessAllowed. Only when that probe fails does it fall back to an interactive
' WNetAddConnection3 call, and a nonzero result from that call is turned into an exception that
' its own handler answers by cancelling the connection.
Option Strict On
Option Explicit On
Option Infer On




Imports System.Runtime.InteropServices
Imports System.Text
Imports NTFSManagerDataCom.Connectivity
Imports System.DirectoryServices
Imports System.ComponentModel
Imports Microsoft.Win32

Namespace CredentialManager
Public Class CredUI


#Region "win32API Calls"
    ''' <summary>
    ''' ExactSpelling binds straight to the W entry point. The maxUserName and maxPassword values
    ''' tell the native code how many characters it may write into the StringBuilder buffers.
    ''' </summary>
    <DllImport("credui", EntryPoint:="CredUIPromptForCredentialsW", CharSet:=CharSet.Unicode, SetLastError:=True, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function CredUIPromptForCredentials(ByRef credInfo As CREDUI_INFO, _
    ByVal targetName As String, _
    ByVal reserved1 As IntPtr, _
    ByVal iError As Integer, _
    ByVal userName As StringBuilder, _
    ByVal maxUserName As Integer, _
    ByVal password As StringBuilder, _
    ByVal maxPassword As Integer, _
    ByRef iSave As Integer, _
    ByVal flags As CREDUI_FLAGS) As CredUIReturnCodes
    End Function
    <DllImport("credui", EntryPoint:="CredUIParseUserNameW", CharSet:=CharSet.Unicode, SetLastError:=True, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function CredUIParseUserName(ByVal userName As String, _
    ByVal user As StringBuilder, _
    ByVal userMaxChars As Integer, _
    ByVal domain As StringBuilder, _
    ByVal domainMaxChars As Integer) As CredUIReturnCodes
    End Function
    <DllImport("credui", EntryPoint:="CredUIConfirmCredentialsW", CharSet:=CharSet.Unicode, SetLastError:=True, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function CredUIConfirmCredentials(ByVal targetName As String, ByVal confirm As Boolean) As CredUIReturnCodes
    End Function
    <DllImport("Gdi32", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
    End Function
    ''' <summary>
    ''' This version takes the private NetworkResource rather than Connectivity.NETRESOURCE.
    ''' CharSet.Auto and the LPTStr fields make the strings marshal as Unicode on NT-based Windows.
    ''' </summary>
    <DllImport("mpr.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function WNetAddConnection3(ByVal hwndOwner As IntPtr, _
                                            <MarshalAs(UnmanagedType.Struct)> ByRef lpNetResource As NetworkResource, _
                                            ByVal lpPassword As String, _
                                            ByVal lpUsername As String, _
                                            ByVal dwFlags As Integer) As Integer
    End Function
    <DllImport("mpr.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function WNetCancelConnection2(ByVal lpName As String, _
                                                  ByVal dwFlags As Integer, _
                                                  ByVal fForce As Boolean) As Integer
    End Function
    Public Shared Function PromptForCredentials(ByRef creditUI As CREDUI_INFO, ByVal targetName As String, ByVal netError As Integer, ByRef userName As String, ByRef password As String, ByRef save As Boolean, ByVal flags As CREDUI_FLAGS) As CredUIReturnCodes

        Dim usernameBuf As New StringBuilder(CREDUI_MAX_USERNAME_LENGTH)
        Dim passwordBuf As New StringBuilder(CREDUI_MAX_PASSWORD_LENGTH)
        ' Converts True to 1 and False to 0. After the call, any nonzero value the dialog writes
        ' back becomes True.
        Dim iSave As Integer = Convert.ToInt32(save)
        ' cbSize must hold the structure's unmanaged size. Because creditUI is ByRef, the caller
        ' also sees this value.
        creditUI.cbSize = Marshal.SizeOf(creditUI)
        Dim returnValue As CredUIReturnCodes
        returnValue = CredUIPromptForCredentials(creditUI, targetName, IntPtr.Zero, netError, usernameBuf, CREDUI_MAX_USERNAME_LENGTH, passwordBuf, CREDUI_MAX_PASSWORD_LENGTH, iSave, flags)
        save = Convert.ToBoolean(iSave)
        ' Both outputs are copied whatever code is returned, so callers should check the return
        ' value before using them.
        userName = usernameBuf.ToString()
        password = passwordBuf.ToString()

        Return returnValue

    End Function
    Public Shared Function ParseUserName(ByVal userName As String, _
                    ByRef userPart As String, ByRef domainPart As String) As CredUIReturnCodes
        Dim user As New StringBuilder(CREDUI_MAX_USERNAME_LENGTH)
        Dim domain As New StringBuilder(CREDUI_MAX_DOMAIN_TARGET_LENGTH)
        Dim returnValue As CredUIReturnCodes

        returnValue = CredUIParseUserName(userName, user, CREDUI_MAX_USERNAME_LENGTH, domain, CREDUI_MAX_DOMAIN_TARGET_LENGTH)

        userPart = user.ToString()
        domainPart = domain.ToString()

        Return returnValue
    End Function

    Public Shared Function ConfirmCredentials(ByVal target As String, ByVal confirm As Boolean) As CredUIReturnCodes
        Return CredUIConfirmCredentials(target, confirm)
    End Function

    ''' <summary>
    ''' Returns True either when the registry probe succeeds or when the connection call returns
    ''' zero. The handle is widened to IntPtr and becomes the owner window of any dialog.
    ''' </summary>
    Public Function ShowConnectionDialog(ByVal handle As Integer, ByVal Servername As String) As Boolean
        Dim netrsc As New NetworkResource
        Dim result As Integer
        ShowConnectionDialog = False
        Dim ServerName_P As String = String.Empty
        Try


            ' A server name of "srv01" becomes "\\srv01", which names the server itself rather
            ' than a share.
            ServerName_P = "\\" + Servername
            netrsc.dwType = NETRESOURCEType.RESOURCETYPE_DISK
            netrsc.lpRemoteName = ServerName_P

            Dim regpath As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"
            ' A successful read-only open of the remote registry is taken to mean the current
            ' credentials already reach the server, so no prompt is shown.
            Dim SampleCreds As Boolean = IsRegistryAccessAllowed(Servername, regpath)
            If SampleCreds Then
                ShowConnectionDialog = True
                Return ShowConnectionDialog
            End If
            ' No local name is set, so no drive letter is mapped. With no user or password and
            ' CONNECT_INTERACTIVE Or CONNECT_PROMPT (&H18), the system asks the user for
            ' credentials.
            result = WNetAddConnection3(New IntPtr(handle), netrsc, _
                                        Nothing, _
                                        Nothing, _
                                        CONNECT_INTERACTIVE Or CONNECT_PROMPT)
            ' A nonzero result throws here and jumps to the Catch block.
            MessageBox(result)
            Return True


        Catch ex As Exception
            ' Forces removal of any partial connection to the server, then reports failure. The
            ' cancel result is not checked.
            result = WNetCancelConnection2(ServerName_P, 0, True)
            Return False


        End Try

    End Function

    ''' <summary>
    ''' Shows no message: a nonzero Win32 code becomes a Win32Exception carrying the system text for
    ''' that code. For example, 1223 (ERROR_CANCELLED), returned when the user dismisses the dialog,
    ''' ends with ShowConnectionDialog returning False.
    ''' </summary>
    Private Sub MessageBox(ByVal result As Integer)
        If result = 0 Then
            Return
        Else
            Throw New Win32Exception(result)
        End If
    End Sub

    ''' <summary>
    ''' Opens HKEY_LOCAL_MACHINE on the remote host. Success means the base key opened without an
    ''' exception, even when the subkey is missing and regOpen stays Nothing.
    ''' </summary>
    Public Function IsRegistryAccessAllowed(ByVal strHostName As String, ByVal Registrypath As String) As Boolean
        Dim regOpen As RegistryKey
        Dim resvalue As Boolean = False
        Dim isAllowed As Boolean
        Try
            Using baseKey As RegistryKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, strHostName)
                regOpen = baseKey.OpenSubKey(Registrypath, False)
                If regOpen IsNot Nothing Then regOpen.Close()
            End Using
            ' Reached only when no exception occurred.
            resvalue = True
            isAllowed = resvalue
        Catch ex As Exception
            Dim intErr As Long = Err.Number
            Dim strErr As String = Err.Description
            ' 5 matches ERROR_ACCESS_DENIED.
            If Err.Number = 5 Then
                strErr = "Access is Denied for" + Space(1) + strHostName
            Else
                strErr = strErr & strHostName
            End If
            resvalue = False
        End Try
        ' isAllowed keeps its default of False when the Try block fails.
        Return isAllowed

    End Function

#End Region

#Region "enum"
    ''' <summary>
    ''' Mirrors NETRESOURCE field for field in the same order, so the native call reads the fields
    ''' at the offsets it expects.
    ''' </summary>
    Private Structure NetworkResource
        Public dwScope As Integer
        Public dwType As Integer
        Public dwDisplayType As Integer
        Public dwUsage As Integer
        <MarshalAs(UnmanagedType.LPTStr)> _
         Public lpLocalName As String
        <MarshalAs(UnmanagedType.LPTStr)> _
         Public lpRemoteName As String
        <MarshalAs(UnmanagedType.LPTStr)> _
         Public lpComment As String
        <MarshalAs(UnmanagedType.LPTStr)> _
         Public lpProvider As String
    End Structure
#End Region


  
    ''' <summary>
    ''' Each value is used both as a StringBuilder capacity and as the maximum length passed to
    ''' native code, so names and passwords are bounded at 100 characters.
    ''' </summary>
    Const CREDUI_MAX_DOMAIN_TARGET_LENGTH As Integer = 100
    Const CREDUI_MAX_USERNAME_LENGTH As Integer = 100
    Const CREDUI_MAX_PASSWORD_LENGTH As Integer = 100
    ''' <summary>
    ''' These local copies take precedence over Connectivity's same-named constants for unqualified
    ''' use in this class. CONNECT_PROMPT is defined only here.
    ''' </summary>
    Const CONNECT_UPDATE_PROFILE As Integer = &H1
    Const CONNECT_INTERACTIVE As Integer = &H8
    Const CONNECT_PROMPT As Integer = &H10
    Const NO_ERROR As Integer = 0

End Class
End Namespace
