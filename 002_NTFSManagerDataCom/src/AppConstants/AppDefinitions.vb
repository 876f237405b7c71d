' Gathers the data layer's shared vocabulary in one module: connection-property and status enums,
' Windows version and caption strings, registry paths, database file and key names, WMI and COM
' error codes, and record-set option values. Because it is a VB Module, its members are promoted
' into the AppConstants namespace, so callers use them without qualifying them. Only gstrAppPath
' holds state. Everything else is a constant, an enum or an external declaration, so changing a
' value changes every caller that tests against it.
Option Explicit On 
Imports NTFSManagerDataCom
Imports Pelvera.NTFSManager.Common

Namespace Global.AppConstants
Module AppDefinitions
    ''' <summary>
    ''' Members take implicit values from 0 upward in declaration order, so inserting or reordering
    ''' one renumbers every later member and any number stored or compared elsewhere.
    ''' </summary>
    Public Enum ConnectionProperty
        ConMGRPropertyDomainName
        ConMGRPropertyHostName
        ConMGRPropertyUserName
        ConMGRPropertyPassword
        ConMGRPropertyLoginCanceled
        ConMgrPropertyConnectionID
        ConMGRPropertyConnectionStatus
        ConMgrPropertyLastConnectionError
        ConMgrPropertyLastConnectionErrorDesc
    End Enum
    ''' <summary>
    ''' Versions are kept as major.minor text rather than numbers, so any comparison against them is
    ''' a string comparison, where "5.1" and "5.10" differ.
    ''' </summary>
    Public Const OS_VERSION_WINDOWS_NT As String = "4.0"
    Public Const OS_VERSION_WINDOWS_2000 As String = "5.0"
    Public Const OS_VERSION_WINDOWS_XP As String = "5.1"
    Public Const OS_VERSION_WINDOWS_SERVER_2003 As String = "5.2"
    Public Const OS_VERSION_WINDOWS_VISTA As String = "6.0"
    Public Const DONT_EXPIRE_PASSWORD As Short = &H10
    Public Const PASSWORD_EXPIRED As Short = &H17
    Public Const HKEY_LOCAL_MACHINE As Int32 = &H80000002
    Public Const REGISTRY_KEY_UPDATES As String = "SOFTWARE\Microsoft\Updates"
    Public Const REGISTRY_KEY_LOCALE_ID_INFO As String = "SOFTWARE\Classes\MIME\Database\Rfc1766"
    Public Const REGISTRY_KEY_WINDOWS_2000 As String = "Windows 2000"
    Public Const REGISTRY_KEY_WINDOWS_XP As String = "Windows XP"
    Public Const REGISTRY_KEY_WINDOWS_2003 As String = "Windows Server 2003"
    Public Const OS_CAPTION_WINDOWS_2000 As String = "windows 2000"
    Public Const OS_CAPTION_WINDOWS_XP As String = "windows xp"
    Public Const OS_CAPTION_WINDOWS_2003 As String = "windows(r) server 2003"
    ''' <summary>
    ''' This is the only mutable member: a process-wide path that stays Nothing until some caller
    ''' assigns it.
    ''' </summary>
    Public gstrAppPath As String
    Public Const DEFAULT_REGISTRY_PATH As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"
    Public Const VersionNumber As String = "2.0"
    ''' <summary>
    ''' Win32 GetInputState returns nonzero when mouse or keyboard input is waiting in the calling
    ''' thread's queue.
    ''' </summary>
    Declare Function GetInputState Lib "user32" () As Int32
    Public Const NTFS_AUDITOR As String = "NTFSSecurityManager"
    Public Const POWER_SEARCH As String = "Power search"
    Public Const MAIN_DB As String = "MainDB"
    Public Const INFO_DB As String = "Info"
    Public Const DOM_DB As String = "Dom"
    Public Const RES_DB As String = "Resource"
    Public Const BR_DB As String = "BR"
    Public Const POWER_SEARCH_DB As String = "PowerSearch.dat"
    Public Enum DatabaseType
        MDB = 0
        SQL = 1
    End Enum
    ''' <summary>
    ''' Holds the same text as INFO_DB, so the two names resolve to the same key.
    ''' </summary>
    Public Const TEMPSCH_DB As String = "Info"
    Public Const ENUMERATOR_DB As String = "Enumeration"
    Public Const EVAL_DB As String = "Eval"
    Public Const POWER_DB As String = "PowerSearch"
    ''' <summary>
    ''' These WMI flags are bit masks meant to be combined with Or: wbemFlagForwardOnly Or
    ''' wbemFlagReturnImmediately gives &amp;H20 Or &amp;H10 = &amp;H30. The two zero-valued flags
    ''' add no bits and only name the default behaviour.
    ''' </summary>
    Public Const wbemFlagForwardOnly As Short = &H20
    Public Const wbemFlagBidirectional As Short = &H0
    Public Const wbemFlagReturnImmediately As Short = &H10
    Public Const wbemFlagReturnWhenComplete As Short = &H0
    Public Const wbemQueryFlagPrototype As Short = &H2
    Public Const wbemFlagUseAmendedQualifiers As Int32 = &H20000
    ''' <summary>
    ''' This is the HRESULT form of access denied. ERROR_ACCESS_IS_DENIED below is a separate WMI
    ''' code with a different value, so matching one does not match the other.
    ''' </summary>
    Public Const ERROR_ACCESS_DENIED As Int32 = &H80070005
    Public Enum AuthenticationMode
        WindowsAuthentication = 0
        SQLAuthentication = 1
    End Enum
    Public Enum ConnectionStatus
        ''' <summary>
        ''' Unknown is -1 so that it stays apart from the zero and positive states.
        ''' </summary>
        ConMGRConnectionStatusUnknown = -1
        ConMGRConnectionStatusNotConnected = 0
        ConMGRConnectionStatusConnected = 1
        ConMGRConnectionStatusCancelled = 2
    End Enum
    Public Enum ScanOption
        SCAN_OPTION_ALL
        SCAN_OPTION_SELECTED
        SCAN_OPTION_FROM_SCAN_PROFILE
    End Enum
    Public Const DB_NAME_ENUMERATION_DATABASE As String = "NTFSManagerMain.lst"
    Public Const DB_NAME_SETTINGS_DATABASE As String = "NTFSManagerInfo.src"
    Public Const DB_NAME_BUILTIN_REPORTS As String = "NTFSManagerBR.ark"
    Public Const ERROR_ACCESS_IS_DENIED As Int32 = &H80041003
    Public Const adExecuteNoRecords As Short = &H80
    Public Const ERROR_INVALID_NAMESPACE As Int32 = &H8004100E
    Public Const ERROR_CLASS_NOT_REGISTERED As Int32 = &H80040154
    Public Const ERROR_CANCELLED As Short = 1223
    Public Const DESC_ERROR_CANCELLED As String = "The operation was canceled by the user."
    Public Const DB_REPORT_STATUS_COLLECTED As String = "D"
    Public Const DB_REPORT_STATUS_CANCELLED As String = "C"
    ''' <summary>
    ''' The numbers in this enum and the two cursor enums below follow ADO's LockTypeEnum,
    ''' CursorLocationEnum and CursorTypeEnum values, so they can be passed where ADO expects those
    ''' numbers.
    ''' </summary>
    Public Enum RecordLockType
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum
    Public Enum CursorLocation
        adUseNone = 1
        adUseServer = 2
        adUseClient = 3
    End Enum
    Public Const DISK_TYPE_LOCAL_DISK As Short = 3
    Public Const LOGON_TYPE_INTERACTIVE As Short = 2
    Public Const LOGON_TYPE_REMOTE_INTERACTIVE As Short = 10
    Public Const DISK_TYPE_NETWORK_DRIVE As Short = 4
    Public Enum CursorType
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum
    Public Const REPORT_FIELD_LEN As Int16 = 90
End Module
End Namespace
