Imports System.Runtime.InteropServices
Namespace CredentialManager
''' <summary>
''' These are bit flags combined with Or for the credential prompt. Each value is a fixed bit of the
''' native API, so changing a number changes how the prompt behaves.
''' </summary>
<Flags()> _
Public Enum CREDUI_FLAGS
    INCORRECT_PASSWORD = &H1                        ' Indicating Incorrect Password was typed in and  Credential manager GUI is reinvoked based on this flag
    DO_NOT_PERSIST = &H2                            ' Do not enable the persist check box as like Windows XP Native CredUI. Not Credential Manager. 
    REQUEST_ADMINISTRATOR = &H4                     ' Popup Credential Manager UI with the Administrator name and do not let the User change to something else, The admin name box is read only.
    EXCLUDE_CERTIFICATES = &H8                      ' Do not include certificates in the Certificate Drop down, Used in Smartcard 
    REQUIRE_CERTIFICATE = &H10                      ' Only display the certificates in Certificate dropdown, Used in Smartcard 
    SHOW_SAVE_CHECK_BOX = &H40                      ' Show the Save Credential Checkbox. 
    ALWAYS_SHOW_UI = &H80                           ' Popup the Credential Manager UI irrespective of whether the credentials are found in the Windows Credential Manager.
    REQUIRE_SMARTCARD = &H100                       ' Only display the Smart card tab in PIN Entry the UI. Sharing this Property with Smartcard
    PASSWORD_ONLY_OK = &H200                        ' Only password is entered and key selection is not required as in case of Smartcard
    VALIDATE_USERNAME = &H400                       ' Unable to understand why this flag is in used or managed by API.Possibly to validate if the Username is valid
    COMPLETE_USERNAME = &H800                       ' Login accepts down-level logons. Thus, it must accept "DomainName\UserName" as a valid user name 
    PERSIST = &H1000                                ' The first time CredUIPromptForCredentials is called from a process, the credentials used to satisfy the request are saved in a safe location. Subsequent calls to CredUIPromptForCredentials made from processes owned by the same user automatically satisfy an authentication request using the credentials until a log-off occurs.
    SERVER_CREDENTIAL = &H4000                      ' Not clear but the genuine explanantion is For certificate–based credentials, this flag only indicates whether this mode is supported. To indicate that you want to use certificate credentials (smart card) you must also specify the REQUIRE_SMARTCARD (0x00000100) or REQUIRE_CERTIFICATE (0x00000010) option. If these options are specified and the credential does not exist, no UI will be displayed and the function fails with ERROR_NO_SUCH_LOGON_SESSION.
    EXPECT_CONFIRMATION = &H20000                   ' Does Not managed now but possibly to alert the user if the password is going to expire(Not Yet Implemented)
    GENERIC_CREDENTIALS = &H40000                   ' Use to package and unpackage the generic user name and passwords.
    USERNAME_TARGET_CREDENTIALS = &H80000           ' Used when you know the UserName but you have to get the password from the user.Replaced by GENERIC_CREDENTIALS
    KEEP_USERNAME = &H100000                        ' After collecting UserName and Password Do not display it because It is already known by the application
End Enum

''' <summary>
''' Sequential native layout passed to the credential prompt: field order must stay as it is, and
''' strings marshal as Unicode pointers. cbSize must be set to Marshal.SizeOf of this structure
''' before the call.
''' </summary>
<StructLayout(LayoutKind.Sequential)> _
Public Structure CREDUI_INFO
    Public cbSize As Integer
    ''' <summary>
    ''' IntPtr.Zero gives the prompt no owner window.
    ''' </summary>
    Public hwndParent As IntPtr
    <MarshalAs(UnmanagedType.LPWStr)> _
    Public pszMessageText As String
    <MarshalAs(UnmanagedType.LPWStr)> _
    Public pszCaptionText As String
    ''' <summary>
    ''' IntPtr.Zero leaves the default banner in place.
    ''' </summary>
    Public hbmBanner As IntPtr
End Structure

''' <summary>
''' Win32 codes the credential prompt functions return, as the callers compare them.
''' </summary>
Public Enum CredUIReturnCodes
    NO_ERROR = 0
    ERROR_INSUFFICIENT_BUFFER = 122
    ERROR_INVALID_FLAGS = 1004
    ERROR_NOT_FOUND = 1168
    ERROR_CANCELLED = 1223
    ERROR_INVALID_ACCOUNT_NAME = 1315
End Enum

End Namespace
