' Appends a plain-text activity record for a permission-grant task, and declares the interop
' structures and enumerations shared across the program. AddGrantReport opens the file named by
' MODIFIER_LOG_FILE_NAME in append mode through the VB file-number API. It writes a fixed sequence
' of labelled sections and closes the file on both the normal and the error path. The structures
' mirror native Windows layouts field for field, and the enumerations pin numeric values that
' other code compares against, so their order and values must stay as they are.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VSS.Licensing
Imports Pelvera.Windows.Management.DB


Public Module mGlob

    ''' <summary>
    ''' The record is written in this order: a blank separator line, the task text, the template
    ''' name and a timestamp. Then comes one indented block each for options, paths, accounts and
    ''' permissions, and last the ACE and apply-onto types. Each list item gets three leading
    ''' spaces, and an empty list still prints its heading.
    ''' </summary>
    Public Sub AddGrantReport(ByVal Managertask As String, ByVal Reportview As DataGridView, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As String, ByVal Applyontotype As String, ByVal Reportname As String, ByVal selectedoptions As List(Of String))

        ' Any runtime error, including a Nothing list reaching a For Each, jumps to FileAddError,
        ' which resumes at FileAddJunk. The file is then closed and the sub returns without
        ' raising anything, so a record can be left half written and the caller is not told.
        On Error GoTo FileAddError
        InitModifierLog()
        Dim lFileNumber As Short
        Dim itempname As String
        Dim iFolderpath As String
        Dim iuser As String
        Dim ipermission As String
        ' FreeFile hands out an unused file number; the same number is used by every Print call
        ' and by FileClose.
        lFileNumber = FreeFile()
        ' Append mode adds to the end of an existing log rather than overwriting it.
        FileOpen(lFileNumber, CurrentPath(MODIFIER_LOG_FILE_NAME, True), OpenMode.Append)
        PrintLine(lFileNumber, "")
        PrintLine(lFileNumber, Managertask)
        PrintLine(lFileNumber, "Template Name:" & Space(1) & Reportname)

        ' Print, unlike PrintLine, ends no line, so the label, the date and the time land on one
        ' line. The date is month-day-year with month and day padded by "0#", and the time uses
        ' the 24-hour Hour value, so 9 h 5 min 7 s prints as 09:05:07.
        Print(lFileNumber, "Date and Time:")
        Print(lFileNumber, Format(Month(Now()), "0#") & "-" & Format(DateAndTime.Day(Now()), "0#") & "-" & Format(Year(Now()), "####"))
        PrintLine(lFileNumber, " " & Format(Hour(Now()), "0#") & ":" & Format(Minute(Now()), "0#") & ":" & Format(Second(Now()), "0#"))

        PrintLine(lFileNumber, "Selected options:")
        For Each itempname In selectedoptions
            PrintLine(lFileNumber, Space(3) & itempname)
        Next

        PrintLine(lFileNumber, "Folder\File path:")
        For Each iFolderpath In pathlst
            PrintLine(lFileNumber, Space(3) & iFolderpath)
        Next
        PrintLine(lFileNumber, "Accounts:")
        For Each iuser In selectedAccountlist
            PrintLine(lFileNumber, Space(3) & iuser)
        Next


        ' The comparison ignores case, so "allow" or "ALLOW" picks the Allow heading, and any
        ' other value, including empty or Nothing, falls to the Deny heading. Both branches print
        ' the permission items the same way; only the heading differs.
        If (String.Equals(ACEtype, "Allow", StringComparison.InvariantCultureIgnoreCase) = True) Then
            PrintLine(lFileNumber, "Allow permission:")
            For Each ipermission In permissions
                PrintLine(lFileNumber, Space(3) & ipermission)
            Next
        Else
            PrintLine(lFileNumber, "Deny permission:")
            For Each ipermission In permissions
                PrintLine(lFileNumber, Space(3) & ipermission)
            Next
        End If

        PrintLine(lFileNumber, "ACE Type:" & Space(1) & ACEtype)
        PrintLine(lFileNumber, "Applyonto type:" & Space(1) & Applyontotype)
FileAddJunk:
        ' Zero means FreeFile was never reached, for example after an error in InitModifierLog, so
        ' there is nothing to close.
        If lFileNumber Then
            FileClose(lFileNumber)
        End If
        Exit Sub
FileAddError:
        Resume FileAddJunk
    End Sub

    ''' <summary>
    ''' Mirrors the native DOMAIN_CONTROLLER_INFO layout: strings are marshalled as pointers to
    ''' wide-character strings and the two enum fields as 4-byte unsigned values, so field order and
    ''' types must not change.
    ''' </summary>
    Private Structure DOMAIN_CONTROLLER_INFO
        <MarshalAs(UnmanagedType.LPWStr)> Public DomainControllerName As String
        <MarshalAs(UnmanagedType.LPWStr)> Public DomainControllerAddress As String
        <MarshalAs(UnmanagedType.U4)> Public DomainControllerAddressType As DsAddressTypeEnum
        Public DomainGuid As Guid
        <MarshalAs(UnmanagedType.LPWStr)> Public DomainName As String
        <MarshalAs(UnmanagedType.LPWStr)> Public DnsForestName As String
        <MarshalAs(UnmanagedType.U4)> Public Flags As DsGetDcFlagsEnum
        <MarshalAs(UnmanagedType.LPWStr)> Public DcSiteName As String
        <MarshalAs(UnmanagedType.LPWStr)> Public ClientSiteName As String
    End Structure

    ''' <summary>
    ''' Field order and 32-bit sizes follow the native shell appbar structure, and cbSize carries
    ''' the structure's byte size when it is passed to native code.
    ''' </summary>
    Public Structure APPBARDATA
        Public cbSize As Integer
        Public hwnd As Integer
        Public uCallbackMessage As Integer
        Public uEdge As Integer
        Public rc As RECT
        Public lParam As Integer
    End Structure

    Public Enum AuthenticationMode
        WindowsAuthentication = 0
        SQLAuthentication = 1
    End Enum

    ''' <summary>
    ''' Fields follow the order of the native folder-browse structure; reordering them would break
    ''' marshalling.
    ''' </summary>
    Public Structure BrowseInfo
        Public hWndOwner As Integer
        Public pIDLRoot As Integer
        Public pszDisplayName As Integer
        Public lpszTitle As Integer
        Public ulFlags As Integer
        Public lpfnCallback As Integer
        Public lParam As Integer
        Public iImage As Integer
    End Structure

    ''' <summary>
    ''' Values match the ADO constants of the same names, so they can be passed straight to ADO
    ''' recordset properties.
    ''' </summary>
    Public Enum CursorLocationEnum
        adUseServer = 2
        adUseClient = 3
    End Enum

    Public Enum CursorTypeEnum
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum DatabaseOption
        MDB = 0
        SQL = 1
    End Enum

    Public Enum EvalTypeEnum
        Expired = 0
        Eval = 1
        Full = 2
        NFR = 3
        Corporate = 4
    End Enum

    Public Enum LockTypeEnum
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum

    Public Enum ObjectType
        User = 1
        Group = 2
        WellKnownSid = 3
    End Enum

    ''' <summary>
    ''' Left_Renamed and Right_Renamed keep the native Left, Top, Right, Bottom order; only the
    ''' names differ.
    ''' </summary>
    Public Structure RECT
        Public Left_Renamed As Integer
        Public Top As Integer
        Public Right_Renamed As Integer
        Public Bottom As Integer
    End Structure

    Public Enum ServerEnumeration
        ActiveDirectory = 1
        BrowserService = 0
    End Enum

    Public Enum TaskTypeEnum
        TaskTypeUnknown = -1
        TaskTypeStandard = 0
        TaskTypeBuiltin = 1
    End Enum

    Private Enum DsAddressTypeEnum As UInteger
        DS_INET_ADDRESS = 1
        DS_NETBIOS_ADDRESS = 2
    End Enum

    ''' <summary>
    ''' These are the bit values of the Active Directory account-control flags and are combined with
    ''' Or. For example, ADS_UF_NORMAL_ACCOUNT (512) Or ADS_UF_ACCOUNTDISABLE (2) gives 514, and a
    ''' single flag is tested with And.
    ''' </summary>
    Public Enum UserFlagEnum
        ADS_UF_SCRIPT = 1
        ADS_UF_ACCOUNTDISABLE = 2
        ADS_UF_HOMEDIR_REQUIRED = 8
        ADS_UF_LOCKOUT = 16
        ADS_UF_PASSWD_NOTREQD = 32
        ADS_UF_PASSWD_CANT_CHANGE = 64
        ADS_UF_ENCRYPTED_TEXT_PASSWORD_ALLOWED = 128
        ADS_UF_TEMP_DUPLICATE_ACCOUNT = 256
        ADS_UF_NORMAL_ACCOUNT = 512
        ADS_UF_INTERDOMAIN_TRUST_ACCOUNT = 2048
        ADS_UF_WORKSTATION_TRUST_ACCOUNT = 4096
        ADS_UF_SERVER_TRUST_ACCOUNT = 8192
        ADS_UF_DONT_EXPIRE_PASSWD = 65536
        ADS_UF_MNS_LOGON_ACCOUNT = 131072
        ADS_UF_SMARTCARD_REQUIRED = 262144
        ADS_UF_TRUSTED_FOR_DELEGATION = 524288
        ADS_UF_NOT_DELEGATED = 1048576
        ADS_UF_USE_DES_KEY_ONLY = 2097152
        ADS_UF_DONT_REQUIRE_PREAUTH = 4194304
        ADS_UF_PASSWORD_EXPIRED = 8388608
        ADS_UF_TRUSTED_TO_AUTHENTICATE_FOR_DELEGATION = 16777216
        ADS_UF_PARTIAL_SECRETS_ACCOUNT = 67108864
    End Enum

    Public Enum VSSEvalType
        VSSEvalTypeExpired = 0
        VssEvalTypeEval = 1
        VssEvalTypeFull = 2
        VssEvalTypeFullFeature = 3
        VssEvalTypeCorporate = 4
        VssEvalTypeConsulting = 5
    End Enum

    ''' <summary>
    ''' VB reads &amp;H80000000 as the Integer -2147483648, so DS_RETURN_FLAT_NAME fits this enum's
    ''' default Integer type while keeping the top bit set.
    ''' </summary>
    Private Enum DsGetDcFlagsEnum
        DS_FLAGS_NONE = 0
        DS_FORCE_REDISCOVERY = 1
        DS_DIRECTORY_SERVICE_REQUIRED = 16
        DS_DIRECTORY_SERVICE_PREFERRED = 32
        DS_GC_SERVER_REQUIRED = 64
        DS_PDC_REQUIRED = 128
        DS_BACKGROUND_ONLY = 256
        DS_IP_REQUIRED = 512
        DS_KDC_REQUIRED = 1024
        DS_TIMESERV_REQUIRED = 2048
        DS_WRITABLE_REQUIRED = 4096
        DS_GOOD_TIMESERV_PREFERRED = 8192
        DS_AVOID_SELF = 16384
        DS_ONLY_LDAP_NEEDED = 32768
        DS_IS_FLAT_NAME = 65536
        DS_IS_DNS_NAME = 131072
        DS_RETURN_DNS_NAME = 1073741824
        DS_RETURN_FLAT_NAME = &H80000000
    End Enum

    Public Delegate Sub testEventHandler()

End Module
