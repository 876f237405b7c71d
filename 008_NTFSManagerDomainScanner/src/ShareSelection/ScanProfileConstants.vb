' Shared constants for scan profiles: ADO-style cursor and lock settings, where imported data
' comes from, profile file names and store keys, and an operating-system bitmask.
Option Strict On

Namespace ShareSelection
Module ScanProfileConstants

    ''' <summary>
    ''' The values mirror ADO's CursorLocationEnum, as CursorType and LockType below mirror ADO's
    ''' cursor and lock enums.
    ''' </summary>
    Public Enum CursorLocation
        adUseNone = 1
        adUseServer = 2
        adUseClient = 3
    End Enum

    Public Enum ImportDataSource
        ''' <summary>
        ''' A value of -1 marks that no source has been chosen yet, separate from the two real
        ''' sources.
        ''' </summary>
        ImportDataSourceUnspecified = -1
        ImportDataFromDatabase = 0
        ImportDataFromTextFile = 1
    End Enum


    Public Enum CursorType
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum
    Public Enum LockType
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum

    Public Enum AddressInfoKind
        SP_ADDL_INFO_UNSPECIFIED = 0
        SP_ADDL_INFO_IPADDRESS = 1
    End Enum

    ''' <summary>
    ''' These are stored as Short 1 and 0 rather than Boolean, matching the other Short constants
    ''' here.
    ''' </summary>
    Public Const FLAG_PROFILE_CHANGED As Short = 1
    Public Const FLAG_PROFILE_UNCHANGED As Short = 0

    ''' <summary>
    ''' A value of -1 is the sentinel for a host-info handle that does not refer to any host.
    ''' </summary>
    Public Const INVALID_HOSTINFO_HANDLE_VALUE As Short = -1


    Public Const ENTERPRISE_PROFILE_DB_NAME As String = "SavedProfiles.dat"
    Public Const ENTERPRISE_PROFILE_HOSTS_DB_NAME As String = "Hosts.lst"
    Public Const NTFS_AUDITOR As String = "NTFSSecurityManager"

    Public Const SAVED_PROFILES As String = "SAVEDPROF"
    Public Const SAVED_HOST As String = "SAVEDHOST"
    Public Const SCANPROF_COMPUTER As String = "SCPRCOMP"
    Public Const SCANPROF_USER As String = "SCPRUSER"
    Public Const SCANPROF_DOMAIN As String = "SCPRDOMAIN"

    Public Const ENUMERATOR_DB As String = "Enumeration"

    Public Const MsgBoxCaption As String = "Scan Profile (Computers)"
    Public Const DOM_CAPTION As String = "Domain Profile"
    Public Const SCANPROF_SHARE As String = "SCPRSHARE"


    Public Const PRODUCT_SHORT_NAME As String = "NTFS Security Manager"

    ''' <summary>
    ''' Each OS type is a distinct power of two, so a set of systems is their bitwise Or. For
    ''' example, 2003 Server plus Vista is 32 Or 64 = 96. A value of 0 means no restriction, and the
    ''' largest flag, 2048, still fits in Short.
    ''' </summary>
    Public Const OS_TYPE_ALL As Short = 0
    Public Const OS_TYPE_WINDOWS_NT_SERVER As Short = 1
    Public Const OS_TYPE_WINDOWS_NT_WORKSTATION As Short = 2
    Public Const OS_TYPE_WINDOWS_2000_SERVER As Short = 4
    Public Const OS_TYPE_WINDOWS_2000_PROFESSIONAL As Short = 8
    Public Const OS_TYPE_WINDOWS_XP_PROFESSIONAL As Short = 16
    Public Const OS_TYPE_WINDOWS_2003_SERVER As Short = 32

    Public Const OS_TYPE_WINDOWS_VISTA As Short = 64
    Public Const OS_TYPE_WINDOWS_2008_SERVER As Short = 128
    Public Const OS_TYPE_WINDOWS_7_ENTERPRISE As Short = 256
    Public Const OS_TYPE_WINDOWS_2008_R2 As Short = 512

    Public Const OS_TYPE_WINDOWS_8 As Short = 1024
    Public Const OS_TYPE_WINDOWS_2012 As Short = 2048

    ''' <summary>
    ''' This is hexadecimal 5A, that is 90 characters.
    ''' </summary>
    Public Const REPORT_FIELD_LEN As Short = &H5A
End Module
End Namespace
