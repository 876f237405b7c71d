' Holds module-wide constants, enumerations and a few mutable globals shared by the rest of the
' program. These cover file names for logs, settings and databases, user-interface captions and
' descriptions, sentinel values, and numeric codes for scan, report and connection options. As
' Public members of a Module, everything here is reachable without qualification from any code in
' the project, and each mutable field is a single copy shared by all callers. Constants are fixed
' at compile time, including those built by concatenating literals, so changing one changes the
' text or file name everywhere it is used.
Imports System.Data.OleDb
Imports Pelvera.Windows.Management
Imports System.Data.SqlClient


Public Module mVariables

#Region " Declare Global Variables "

    ''' <summary>
    ''' ShowExportDialog is 0, so a variable of this type left at its default selects the export
    ''' dialog.
    ''' </summary>
    Public Enum ReportViewerShowTypeEnum
        ShowExportDialog = 0
        ShowReportViewWindow = 1
	End Enum
	''' <summary>
	''' A zero-initialised value equals the don't-check flag, so only an explicit 1 requests the
	''' existence test.
	''' </summary>
	Public Enum ScanProfileFlagsEnum
		SP_FLAG_DONT_CHECK_COMPUTER_EXISTENCE = 0
		SP_FLAG_TEST_COMPUTER_EXISTENCE = 1
	End Enum

    ''' <summary>
    ''' Declared As Object, so it is late-bound, accepts whatever the assigning code supplies and
    ''' starts as Nothing.
    ''' </summary>
    Public gvarAppEvaluationDomainList As Object
    Public giAppEvaluationDomainCount As Short
    ''' <summary>
    ''' Created at module initialisation, so it is never Nothing to begin with. With the default
    ''' comparer, keys are case-sensitive and unique, so adding a duplicate key throws.
    ''' </summary>
    Public EvalComputers As New Dictionary(Of String, String)
    Public giAppEvaluationComputerCount As Short
    ''' <summary>
    ''' Typed Short like the count fields, so comparisons against giAppEvaluationDomainCount need no
    ''' conversion.
    ''' </summary>
    Public Const MAX_EVALUATION_DOMAINS As Short = 1

    Public Const REPORT_FIELD_LEN As Short = 90

    Public Enum ScanOptionEnum
        SCAN_OPTION_ALL = 0
        SCAN_OPTION_SELECTED = 1
        SCAN_OPTION_FROM_SCAN_PROFILE = 2

    End Enum
    ''' <summary>
    ''' Placeholder text for the profile selector; code comparing a selection against it must use
    ''' this exact string, dashes included.
    ''' </summary>
    Public Const NO_SCAN_PROFILE_APPLIED As String = "--Select a Profile--"
	''' <summary>
	''' -1 lies outside any zero-based list index, so it can mark that no profile item is selected.
	''' </summary>
	Public Const INVALID_SCAN_PROFILE_IETM As Short = -1
	Public Const PRODUCT_VERSION_NUMBER As String = "2.2.00"

    Public Const ERROR_LOG_FILE_NAME As String = "NTFSSecurityManagerErrorLog.Log"
	''' <summary>
	''' AddGrantReport appends its grant records to the file of this name, resolved through
	''' CurrentPath.
	''' </summary>
	Public Const MODIFIER_LOG_FILE_NAME As String = "Activitylog.log"
	Public Const UNINSTALL_ERROR_LOG_FILE_NAME As String = "NTFSSecurityManagerErrorLog.txt"
	Public Const HELP_FILE_NAME As String = "NTFS Security Auditor.chm"
	Public Const SYSTEM_INFO_REPORTS_NOTE As String = "Note: All System Info reports require WMI to be installed and enabled. Click here for more information..."
	Public Const NO_ApplyontoOption As String = "--Select Applyonto Option--"
	''' <summary>
	''' Late-bound Object that starts as Nothing, so it has to be assigned before any member is
	''' called on it.
	''' </summary>
	Public gobjConnectionMGR As Object
	Public Const SETTINGS_FILE_NAME As String = "NTFSAUDITOREXPORTSETTINGS.XML"
	Public Const CONFIG_SETTINGS_HEADER_STEP1 As String = "Welcome to NTFS Security Manager configuration settings"
	Public Const CONFIG_SETTINGS_SUBTITLE_STEP1 As String = "Select a setting from the list of settings to configure."
	Public Const CONFIG_SETTINGS_SUB_HEADER As String = "Welcome to NTFS Security Manager configuration wizard. The wizard will guide you through the process of configuring NTFS Security Manager."
	Public Const CONFIG_SETTINGS_HEADER_STEP2 As String = "E-mail Settings"
	Public Const CONFIG_SETTINGS_SUBTITLE_STEP2 As String = "Specify the SMTP Server name and Sender (From) e-mail address to send the generated reports through e-mail."
	''' <summary>
	''' The three-part concatenation is folded at compile time into a single line with one space
	''' between the parts.
	''' </summary>
	Public Const COMPOSE_MAIL_HEADER As String = "Specify SMTP Server name, From Address, To address, Subject, Body of the e-mail message, attachment format and" & " " & "option to attach the report as zip file format."
	Public Const PROFILE_MANAGER As String = "User Connection Profiles"
	Public Const PROFILE_MANAG_DESCRIP As String = "NTFS Security Manager can store user credential information as user profiles for Directory Servers using " & "Windows Stored User Name and Passwords applet. To add a user profile, click Add. To delete a user profile, click Remove."
	Public Const PROFILE_FOLDER As String = "Settings"
	Public Const SELECT_DOMAIN As String = "------SELECT A DOMAIN------"
	Public Const SELECT_FOREST As String = "------SELECT A FOREST------"
	Public Const CONNECTED As String = "Connected"
	Public Const DISCONNECTED As String = "Not Connected"
	Public Const CONNECTION_MANAGER_FILE As String = "ConnectionDetails.xml"
	Public Const FOREST_MANAGER_FILE As String = "ForestConnectionDetails.xml"

    ''' <summary>
    ''' spTypeUnknown is 0, so an unset profile type reads as unknown rather than as a real type.
    ''' </summary>
    Public Enum ScanProfileTypeEnum
        spTypeUnknown = 0
        spTypeImportedComputerList = 1
        spTypeSelectedComputerList = 2
        spTypeGenericOSFilterWithDomains = 3
        spTypeGenericOSFilterWithoutDomains = 4

    End Enum


	''' <summary>
	''' ObjectTypeUnknown is 0, so an unassigned value falls into neither the folder nor the file
	''' case.
	''' </summary>
	Public Enum ObjectTypeEnum
		ObjectTypeUnknown = 0
		ObjectTypeFolders = 1
		ObjectTypeFiles = 2
	End Enum
	''' <summary>
	''' Values start at 1, so a zero-initialised variable matches neither disposition and must be
	''' set explicitly.
	''' </summary>
	Public Enum ScanProfileCreationDispositionEnum
		spDispositionCreateNew = 1
		spDispositionEditExisting = 2
	End Enum
	Public Enum ScanProfileDialogStyleEnum
		spDialogStyleApplyCancel = 0
		spDialogStyleOKCancel = 1
		spDialogStyleClose = 2
	End Enum
	''' <summary>
	''' Cancel is 0, so a result that is never assigned reads as Cancel.
	''' </summary>
	Public Enum ScanProfileDialogResultEnum
		spDialogResultCancel = 0
		spDialogResultApply = 1
    End Enum

    Public Enum ConversionEnum
        ToUnicode = 0
        FromUniCode = 1
        TOLowerCase = 2
        ToUpperCase = 3
    End Enum

    Public Enum SourceControlEnum
        SourceControlNothing = 0
        SourceControlTreeView = 1
        SourceControlGrid = 2
    End Enum

    Public Enum ReportHostTypeEnum
        ReportHostTypeDomain = 0
        ReportHostTypeComputer = 1
    End Enum
    Public Enum ReportHostInputOptionEnum
        HostInputOptionFromNetwork = 0
        HostInputOptionFromScanProfile = 1
    End Enum

    Public Enum DialogButtonStyleEnum
        DialogButtonClose = 0
        DialogButtonStart = 1
    End Enum

	''' <summary>
	''' Values are given explicitly from 0 to 6, so adding a member does not renumber the others;
	''' callers pass these codes to select which connection property they mean.
	''' </summary>
	Public Enum ConMGRPropertyEnum
		ConMGRPropertyDomainName = 0
		ConMGRPropertyHostName = 1
		ConMGRPropertyUserName = 2
		ConMGRPropertyPassword = 3
		ConMGRPropertyLoginCanceled = 4
		ConMGRPropertyConnectionID = 5
		ConMGRPropertyConnectionStatus = 6
    End Enum
    ''' <summary>
    ''' Unknown is -1, apart from the 0 default, so a freshly declared variable reads as
    ''' NotConnected, not Unknown.
    ''' </summary>
    Public Enum ConMGRConnectionStatusEnum
        ConMGRConnectionStatusUnknown = -1
        ConMGRConnectionStatusNotConnected = 0
        ConMGRConnectionStatusConnected = 1

    End Enum
    Public Const CONNECTION_MAN As String = "Domain Credentials"
	Public Const CONNECTION_MAN_HEADER As String = "Manage alternate credentials for Domain / Directory Servers. The application by default " & "uses the currently logged on user context to enumerate computers and shares and to collect NTFS permissions data. " & "If you want to specify alternate Domain Administrator credentials you may do so by clicking on the 'Add ' button below. " & "Click 'Add domains from forest' option to enumerate domains from a different forest and then supply necessary credentials " & "for the selected domain."
	Public Const DOMAIN_NAME As String = "Domain Name"
	Public Const FOREST_NAME As String = "Forest Name"
	Public Const DC_NAME As String = "DC Name"
	Public Const DC_NAME_TAB As String = "DCName"
	Public Const USER_NAME As String = "User Name"
	Public Const SERVER_NAME As String = "Server Name"
	Public Const PASSWORD_N As String = "Password"
	Public Const IS_LOCAL As String = "IsLocal"
	Public Const SQL_SERV_HEADER As String = "Database Settings"
	Public Const SQL_SERV_DESCRIPTION As String = "Select an option for storing the application data either in MS Access or SQL server. If you choose SQL server, enter" & " " & "a SQL server running SQL Server 2005 / 2008 (Enterprise / Standard / Express) edition and the user credential having sufficient privileges" & " " & "to connect, create and delete database in the specified SQL server."
	Public Const SQLSERVER As String = "SQLServerName"
	Public Const SQLSERVER_USER As String = "SQLUserName"
	Public Const SQLSERVER_ISWINDOWS As String = "SQLISWINDOWS"
	Public Const FOREST_SETTINGS_HEADER As String = "Domain Enumeration Manager"
	Public Const FOREST_SETTINGS_DESCRIPTION As String = "Use the Enumeration Manager to manage forest through the application. Click Add to add a new forest. Select a forest in the List to Edit/Delete and Connect to the forest."
	Public Const OPTION_SELECTED As String = "Option Selected"
	Public Const IS_LOGON_CONTEXT As String = "Is LogonContext"
	Public Const IS_CREDENTIAL_SAVED As String = "Is Credential Saved"
	Public Const CONNECTION_STATUS As String = "Connection Status"
	''' <summary>
	''' Only bare file names are fixed here, and several use non-standard extensions (.lst, .src,
	''' .ark, .dat), so code that opens them must not infer the format from the extension.
	''' </summary>
	Public Const DATABASE_SETTINGS As String = "NTFSAuditorDatabase.xml"
	Public Const DOM_ENUMERATION As String = "Computer Enumeration"
	Public Const DOM_ENUM_DECRIP As String = "Select an option for enumerating computers in your domain. In order to automatically enumerate computers in your network, the application may be configured to use either the Computer Browser Service " & "(uses Windows Network APIs) or your Active Directory (queries your AD for Computer Accounts)."
	Public Const APPLICABLE_DESCRIPTION As String = "This option is applicable for enumerating computers in a domain using Active Directory Services."
	Public Const DOM_APPLICABLE_DESCRIPTION As String = "This option is applicable for enumerating domains in a forest using Active Directory Service Interfaces."
	Public Const DOMAIN_PROFILE_DB_NAME As String = "DomainProfiles.dat"
	Public Const RESOURCE_NAME_ENVIRONMENT_INFO As String = "EnvironmentInfos"
	Public Const RESOURCE_NAME_EVALUATION_SETTINGS As String = "EvalSettings"
	Public Const DB_NAME_ENUMERATION_DATABASE As String = "NTFSManagerMain.lst"
	Public Const DB_NAME_SETTINGS_DATABASE As String = "NTFSManagerInfo.src"
	Public Const DB_NAME_TEMP_SCHEDULE_DATABASE As String = "tmpSchduleInfo.ark"
	Public Const DB_NAME_EVAL_SETTINGS_DATABASE As String = "ARKevn.dat"
	Public Const DB_NAME_BUILTIN_REPORTS As String = "ARKBR.ark"

	''' <summary>
	''' The two NewLine sequences leave a blank line between the warning and the question.
	''' </summary>
	Public Const PERM_REPORT_WARNING_MSG As String = "You have chosen to include files that have the same permissions as that of the parent folder for viewing. This may consume significantly high memory resources depending on the number of files processed." & ControlChars.NewLine & ControlChars.NewLine & "Do you wish to proceed?"
	''' <summary>
	''' In WinForms captions the &amp; is not displayed and marks the following letter, D, as the
	''' access key, so both options share the same key.
	''' </summary>
	Public Const OPTION_FILES As String = "&Do not display files that have the same permissions as the parent folder"
	Public Const OPTION_FOLDERS As String = "&Do not display folders that have the same permissions as the parent folder"

#End Region

End Module
