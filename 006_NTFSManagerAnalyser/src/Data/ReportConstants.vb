' Shared string constants and two enums used across the program: tab captions for the full-scan
' report, resource keys and their display names for diff and full-scan views, database
' identifiers, and data file names. The module has no methods or state. Each value is a
' compile-time constant, so code in other assemblies that reads one keeps the value it was built
' with until it is rebuilt.
Imports NTFSManagerAnalyser
Namespace Global.Data
''' <summary>
''' As a Module, its members can be referenced without the module name wherever the Global.Data
''' namespace is imported.
''' </summary>
Module ReportConstants
#Region "Constants"
    'FullScan Tab Names
    Public Const TAB_NAME_IP_CONFIGURATION As String = "IP Configuration"
    Public Const TAB_NAME_LOGIN_PROFILES As String = "Login Profiles"
    Public Const TAB_NAME_NETWORK_ADAPTERS As String = "Network Adapters"
    Public Const TAB_NAME_NETWORK_PROTOCOLS As String = "Network Protocols"
    Public Const TAB_NAME_OPERATINGSYSTEM_CONFIGURATION As String = "Operating System Configuration"
    Public Const TAB_NAME_HOTFIXES As String = "Hot Fixes"
    Public Const TAB_NAME_PRINTERS As String = "Printers"
    Public Const TAB_NAME_SUMMARY As String = "Summary"
    Public Const TAB_NAME_BIOS_INFO As String = "BIOS Info"
    Public Const TAB_NAME_PHYSICAL_MEMORY As String = "Physical Memory"
    Public Const TAB_NAME_PROCESSORS As String = "Processors"
    Public Const TAB_NAME_DISK_DRIVES As String = "Disk Drives"
    Public Const TAB_NAME_MONITOR_INFO As String = "Monitor Info"
    Public Const TAB_NAME_VIDEO_ADAPTER_INFO As String = "Video Adapter Info"

    ' Diff Resource Names
    Public Const RESOURCE_NAME_NETWORK_CONFIGURATION As String = "NetworkConfigurations"
    Public Const RESOURCE_NAME_OS_HOTFIXES As String = "OSInfos"
    Public Const RESOURCE_NAME_PRINTER_INFO As String = "PrinterInfos"
    Public Const RESOURCE_NAME_HARDWARE_INFO As String = "HardwareInfos"
    Public Const RESOURCE_NAME_IE_CONFIGURATION As String = "IEConfigurations"
    Public Const RESOURCE_NAME_DISPLAY_CONFIGURATION As String = "DisplayConfigurations"
    Public Const RESOURCE_NAME_COMPUTER_STATUS_INFO As String = "ComputerStatusInfos"
    Public Const RESOURCE_NAME_ENVIRONMENT_INFO As String = "EnvironmentInfos"

    ''' <summary>
    ''' This holds the same text as TAB_NAME_SUMMARY, so a string comparison cannot tell these two
    ''' tab names apart.
    ''' </summary>
    Public Const TAB_NAME_ENVIRONMENT_INFO As String = "Summary"
    Public Const RESOURCE_NAME_EVALUATION_SETTINGS As String = "EvalSettings"

    ' Full Scan Resource Names
    Public Const RESOURCE_DISPLAY_NAME_NETWORK_CONFIGURATION As String = "Network Configuration"
    Public Const RESOURCE_DISPLAY_NAME_OS_HOTFIXES As String = "Operating System & Hot Fixes"
    Public Const RESOURCE_DISPLAY_NAME_PRINTER_INFO As String = "Printer Info"
    Public Const RESOURCE_DISPLAY_NAME_HARDWARE_INFO As String = "Hardware Info"
    Public Const RESOURCE_DISPLAY_NAME_IE_CONFIGURATION As String = "Internet Explorer Configuration"
    Public Const RESOURCE_DISPLAY_NAME_DISPLAY_CONFIGURATION As String = "Display Configuration"
    Public Const RESOURCE_DISPLAY_NAME_COMPUTER_STATUS_INFO As String = "Current Status"
    Public Const RESOURCE_DISPLAY_NAME_ENVIRONMENT_INFO As String = "Environment Info"

    Public Const ARCHIVE_COMPARISON As String = "Archive"
#End Region

#Region "Database Names"
    Public Const MAIN_DB As String = "MainDB"
    Public Const INFO_DB As String = "Info"
    Public Const DOM_DB As String = "Dom"
    Public Const RES_DB As String = "Resource"
    Public Const BR_DB As String = "BR"
    ''' <summary>
    ''' This is equal to INFO_DB, so both constants select the same database name.
    ''' </summary>
    Public Const TEMPSCH_DB As String = "Info"
    Public Const ENUMERATOR_DB As String = "Enumeration"
    Public Const EVAL_DB As String = "Eval"
    Public Const POWER_DB As String = "PowerSearch"

    ''' <summary>
    ''' The members take the default values 0 and 1, so an AuthenticationMode variable that is never
    ''' assigned reads as WindowsAuthentication.
    ''' </summary>
    Public Enum AuthenticationMode
        WindowsAuthentication
        SQLAuthentication
    End Enum

    ''' <summary>
    ''' Likewise MDB is 0 and SQL is 1, which makes MDB the value of a DatabaseType variable that is
    ''' never assigned.
    ''' </summary>
    Public Enum DatabaseType
        MDB
        SQL
    End Enum
    ''' <summary>
    ''' The dots on both sides let it join a database name and an object name: "MainDB" &amp; DBO
    ''' &amp; "Users" gives "MainDB.dbo.Users".
    ''' </summary>
    Public Const DBO As String = ".dbo."

    Public Const DB_NAME_SETTINGS_DATABASE As String = "NTFSManagerInfo.src"
#End Region
    ''' <summary>
    ''' This pairs a feature caption with its data file name, and PERMISSION_MANAGER below follows
    ''' the same pattern.
    ''' </summary>
    Public Const POWER_SEARCH As String = "Power Search"
    Public Const POWER_SEARCH_DB As String = "PowerSearch.dat"

    Public Const PERMISSION_MANAGER As String = "Permission Manager"
    Public Const PERMISSION_MANAGER_DB As String = "PermissionManager.dat"

    Public Const View_Report_DB As String = "ViewReport.dat"

End Module
End Namespace
