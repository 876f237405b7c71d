' Holds the report catalogue and the option settings for the permission and inventory reports.
' Properties store report options, UI controls and window handles that the caller sets before a
' report runs. Lookup properties map "ReportN" IDs to titles, descriptions, categories and
' criteria text. IDs from 201 to 299 belong to the permissions category (2) and all other IDs to
' category 1. The same IDs are repeated as literals in GetReportTitles, GetReportName and
' GetReportDescription, so adding or renaming a report means editing each list. GetReportTitles
' reads the current tab from the data handler, so GObj_DataHandler must be assigned before titles
' are requested. BuildFolderPathFilter and GetCriteriaDescription build SQL-style condition text
' from caller values, and pick column names from IsSearchReport and the report ID.
#Region " Imports "

Imports NTFSManagerCommon.mGlob
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Data
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

#End Region ' Imports

<ProgId("Reports_NET.Reports")> Partial Public Class Reports

#Region "Class Variables"
    ''' <summary>
    ''' Set only through GObj_DataHandler. GetReportTitles dereferences it without a check, so
    ''' reading titles before it is assigned throws a NullReferenceException.
    ''' </summary>
    Private _dataHandler As DataHandler
    Private Const EnumeratorLabel As String = "Enumerator" ' This is used for matching enumerators
    Private Const SameAsParentLabel As String = "Same as parent"
    ''' <summary>
    ''' Stored by PermissionReportCancel and returned as the same instance; this class does not read
    ''' or write its text.
    ''' </summary>
    Private _cancelTextBox As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Filled through ConnectAsUserName and ConnectAsUserPassword and handed back unchanged;
    ''' nothing here checks for empty or Nothing values.
    ''' </summary>
    Private _connectAsUserName As String
    Private _connectAsUserPassword As String
    ''' <summary>
    ''' Backs EnumMode. Any Integer is accepted, because no range is enforced here.
    ''' </summary>
    Private _enumMode As Integer
#End Region ' Class Variables


#Region "Properties"

    'Holds the ValidationInfo
    Private _ValidatorInfo As NTFSManagerCommon.ValidatorStreamInfo
    ''' <summary>
    ''' Plain get/set with no validation. Nothing is accepted and is returned as is.
    ''' </summary>
    Public Property ValidatorInfo() As NTFSManagerCommon.ValidatorStreamInfo
        Get
            Return _ValidatorInfo
        End Get
        Set(ByVal Value As NTFSManagerCommon.ValidatorStreamInfo)
            _ValidatorInfo = Value
        End Set
    End Property


    Private _auditReportInfoSelection As NTFSManagerCommon.AuditInfoSelection
    ''' <summary>
    ''' Stores the audit selection object as given; the getter returns Nothing until a value is
    ''' assigned.
    ''' </summary>
    Public Property AuditReportInfoSelection() As NTFSManagerCommon.AuditInfoSelection
        Get
            Return _auditReportInfoSelection
        End Get
        Set(ByVal Value As NTFSManagerCommon.AuditInfoSelection)
            _auditReportInfoSelection = Value
        End Set
    End Property

    Private _isBasic As Boolean
    ''' <summary>
    ''' Boolean option flag. Like every Boolean field in this class, it reads False until it is set.
    ''' </summary>
    Public Property IsBasic() As Boolean
        Get
            Return _isBasic
        End Get
        Set(ByVal Value As Boolean)
            _isBasic = Value
        End Set
    End Property

    Private _includeSid As Boolean
    ''' <summary>
    ''' Stored flag for including SIDs; defaults to False.
    ''' </summary>
    Public Property IncludeSID() As Boolean
        Get
            Return _includeSid
        End Get
        Set(ByVal Value As Boolean)
            _includeSid = Value
        End Set
    End Property

    Private _includeMembership As Boolean
    ''' <summary>
    ''' Stored flag for including membership; defaults to False.
    ''' </summary>
    Public Property IncludeMembership() As Boolean
        Get
            Return _includeMembership
        End Get
        Set(ByVal Value As Boolean)
            _includeMembership = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes _inheritanceMode directly. Any Integer passes through unchecked.
    ''' </summary>
    Public Property InheritanceMode() As Integer
        Get
            Return _inheritanceMode
        End Get
        Set(ByVal Value As Integer)
            _inheritanceMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes _exactPermissions with no side effects.
    ''' </summary>
    Public Property ExactPermissions() As Boolean
        Get
            Return _exactPermissions
        End Get
        Set(ByVal Value As Boolean)
            _exactPermissions = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes _includeFiles with no side effects.
    ''' </summary>
    Public Property IncludeFiles() As Boolean
        Get
            Return _includeFiles
        End Get
        Set(ByVal Value As Boolean)
            _includeFiles = Value
        End Set
    End Property

    Private _isAuditReport As Boolean
    ''' <summary>
    ''' Stored flag; defaults to False.
    ''' </summary>
    Public Property IsAuditReport() As Boolean
        Get
            Return _isAuditReport
        End Get
        Set(ByVal Value As Boolean)
            _isAuditReport = Value
        End Set
    End Property


    ''' <summary>
    ''' Backed by _isCollecting, so this property and any other code using that field share one
    ''' value. BuildFolderPathFilter reads it to choose the "[Folder/File Path]" column over the
    ''' caller's column.
    ''' </summary>
    Public Property IsSearchReport() As Boolean
        Get
            Return _isCollecting
        End Get
        Set(ByVal Value As Boolean)
            _isCollecting = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes _lastQuery. Whatever was last stored in that field, by this property or by
    ''' other code in the class, is what ReportName returns.
    ''' </summary>
    Public Property ReportName() As String
        Get
            Return _lastQuery
        End Get
        Set(ByVal Value As String)
            _lastQuery = Value
        End Set
    End Property

    ' Property that holds the aces selected for the report.
    Public Property SelectedAceTypes() As List(Of String)
        Get
            ' Backed by _pendingServers. The List reference itself is stored, so later changes the
            ' caller makes to that list are seen through this property.
            Return _pendingServers
        End Get
        Set(ByVal Value As List(Of String))
            _pendingServers = Value
        End Set
    End Property

    ' Property that holds the basic permissions selected for the report.
    Public Property BasicPermissions() As List(Of String)
        Get
            ' Stores the caller's List reference as is. Nothing is allowed and is returned
            ' unchanged.
            Return _basicPermissions
        End Get
        Set(ByVal Value As List(Of String))
            _basicPermissions = Value
        End Set
    End Property

    ' Property that holds the common permissions selected for the report.
    Public Property CommonPermissions() As List(Of String)
        Get
            ' Backed by _collectedTables. As with the other list properties, the list object is
            ' shared with the caller rather than rebuilt.
            Return _collectedTables
        End Get
        Set(ByVal Value As List(Of String))
            _collectedTables = Value
        End Set
    End Property

    ' Property that holds the advanced permissions selected for the report.
    Public Property AdvancedPermissions() As List(Of String)
        Get
            ' Stores the caller's List reference directly; no filtering or de-duplication of
            ' entries is done here.
            Return _advancedPermissions
        End Get
        Set(ByVal Value As List(Of String))
            _advancedPermissions = Value
        End Set
    End Property

    ' Property that holds the enumeration mode selected for the report.
    Public Property EnumMode() As Integer
        Get
            ' Plain accessor over _enumMode, with no validation of the mode number.
            Return _enumMode
        End Get
        Set(ByVal Value As Integer)
            _enumMode = Value
        End Set
    End Property

    ' Property that holds the user account used for connecting to the domain
    Public Property ConnectAsUserName() As String
        Get
            ' Returns the account name exactly as it was set.
            Return _connectAsUserName
        End Get
        Set(ByVal Value As String)
            _connectAsUserName = Value
        End Set
    End Property

    ' Property that holds the password used for connecting to the domain
    Public Property ConnectAsUserPassword() As String
        Get
            ' Returns the stored password string exactly as it was set.
            Return _connectAsUserPassword
        End Get
        Set(ByVal Value As String)
            _connectAsUserPassword = Value
        End Set
    End Property

#End Region ' Properties


#Region "UNC folder path name functions"
    'Holds the UNC folder path name.
    Private ReportId As String
    ''' <summary>
    ''' Only stores strPath in ReportId. It does no trimming or emptiness check, so an empty or
    ''' Nothing path is kept as given.
    ''' </summary>
    Public Sub PutUNCFolderPathName(ByVal strPath As String)
        '
        ReportId = strPath
        '
    End Sub

    ' Get the UNC folder path name sql condition.
    Private Function BuildFolderPathFilter(ByVal strPath As String, Optional ByVal strValue As String = "[Folder Path]") As String
        ' Builds one LIKE condition that matches strPath anywhere in the path column. For example,
        ' "\\srv\data" with the default column gives "([Folder Path] like " followed by
        ' Quotes("%\\srv\data%") and ")". The result is meant to be combined with other WHERE
        ' fragments by the caller.
        Dim strReturn As String
        '
        On Error GoTo ErrBuildFolderPathFilter
        '
        strReturn = vbNullString
        ' When DatabaseModule.ISEmpty reports the path as empty, no condition is built and
        ' vbNullString is returned. Callers must therefore be ready to skip an empty fragment when
        ' joining conditions.
        If DatabaseModule.ISEmpty(strPath) = False Then
            '
            If Me.IsSearchReport = False Then
                ' Non-search reports use the caller-supplied column name, which defaults to
                ' "[Folder Path]", wrapped in parentheses so it can sit safely beside AND/OR
                ' clauses.
                strReturn = "(" & strValue & " like " & DatabaseModule.Quotes("%" & strPath & "%") & ")"
                '
            Else
                ' Search reports always match against "[Folder/File Path]" and ignore strValue.
                strReturn = "([Folder/File Path] like " & DatabaseModule.Quotes("%" & strPath & "%") & ")"
                '
            End If
        End If
        '
ExitBuildFolderPathFilter:
        BuildFolderPathFilter = strReturn
        '
        Exit Function
        '
ErrBuildFolderPathFilter:
        ' Any runtime error is logged under the "Reports" source, and the function then returns an
        ' empty string. The caller gets no filter instead of an exception.
        Call WriteToLog(Err.Number, Err.Description, "Reports", "GetUNCFolderPathNameSQLCondition")
        strReturn = vbNullString
        Resume ExitBuildFolderPathFilter
        '
    End Function
#End Region ' UNC folder path name functions

#Region "Permissions Report Company property functions"


    ''' <summary>
    ''' Write-only and typed Object. The value is converted to DataHandler on assignment, so an
    ''' object of another type throws InvalidCastException here, while Nothing clears the handler.
    ''' </summary>
    Public WriteOnly Property GObj_DataHandler() As Object
        Set(ByVal Value As Object)
            _dataHandler = Value
        End Set
    End Property

    Private _reportStep As Integer
    ''' <summary>
    ''' Stored in _reportStep as a plain Integer; nothing here checks that it refers to a real
    ''' window.
    ''' </summary>
    Public Property PermissionsReportStatusWindowHandle() As Integer
        Get
            PermissionsReportStatusWindowHandle = _reportStep
        End Get
        Set(ByVal Value As Integer)
            _reportStep = Value
        End Set
    End Property

    Private _folderNameWindowHandle As Integer
    ''' <summary>
    ''' Plain Integer store; the handle is not validated.
    ''' </summary>
    Public Property PermissionsReportFolderNameWindowHandle() As Integer
        Get
            PermissionsReportFolderNameWindowHandle = _folderNameWindowHandle
        End Get
        Set(ByVal Value As Integer)
            _folderNameWindowHandle = Value
        End Set
    End Property

    Private _folderTextBox As System.Windows.Forms.RichTextBox
    ''' <summary>
    ''' Holds the RichTextBox that receives folder names. The _PowerExport properties below hold
    ''' separate TextBox controls, so the two sets of controls are kept independently.
    ''' </summary>
    Public Property PermissionReportFolderTexbox() As System.Windows.Forms.RichTextBox
        Get
            PermissionReportFolderTexbox = _folderTextBox
        End Get
        Set(ByVal Value As System.Windows.Forms.RichTextBox)
            _folderTextBox = Value
        End Set
    End Property

    Private _folderProcessingTextBox As System.Windows.Forms.RichTextBox
    ''' <summary>
    ''' Stores the RichTextBox for the folder currently being processed; returned unchanged.
    ''' </summary>
    Public Property PermissionReportFolderProcessingTexbox() As System.Windows.Forms.RichTextBox
        Get
            PermissionReportFolderProcessingTexbox = _folderProcessingTextBox
        End Get
        Set(ByVal Value As System.Windows.Forms.RichTextBox)
            _folderProcessingTextBox = Value
        End Set
    End Property

    Private _folderTextBoxPowerExport As System.Windows.Forms.TextBox
    ''' <summary>
    ''' TextBox counterpart of PermissionReportFolderTexbox, kept in its own field.
    ''' </summary>
    Public Property PermissionReportFolderTexbox_PowerExport() As System.Windows.Forms.TextBox
        Get
            PermissionReportFolderTexbox_PowerExport = _folderTextBoxPowerExport
        End Get
        Set(ByVal Value As System.Windows.Forms.TextBox)
            _folderTextBoxPowerExport = Value
        End Set
    End Property

    Private _folderProcessingTextBoxPowerExport As System.Windows.Forms.TextBox
    ''' <summary>
    ''' TextBox counterpart of PermissionReportFolderProcessingTexbox, kept in its own field.
    ''' </summary>
    Public Property PermissionReportFolderProcessingTexbox_PowerExport() As System.Windows.Forms.TextBox
        Get
            PermissionReportFolderProcessingTexbox_PowerExport = _folderProcessingTextBoxPowerExport
        End Get
        Set(ByVal Value As System.Windows.Forms.TextBox)
            _folderProcessingTextBoxPowerExport = Value
        End Set
    End Property

    Private _cancelWindowHandle As Integer
    ''' <summary>
    ''' Integer handle stored as given, separate from the cancel TextBox held in _cancelTextBox.
    ''' </summary>
    Public Property PermissionsReportCancelWindowHandle() As Integer
        Get
            PermissionsReportCancelWindowHandle = _cancelWindowHandle
        End Get
        Set(ByVal Value As Integer)
            _cancelWindowHandle = Value
        End Set
    End Property
    ''' <summary>
    ''' Exposes _cancelTextBox, the same field declared among the class variables.
    ''' </summary>
    Public Property PermissionReportCancel() As System.Windows.Forms.TextBox
        Get
            PermissionReportCancel = _cancelTextBox
        End Get
        Set(ByVal Value As System.Windows.Forms.TextBox)
            _cancelTextBox = Value
        End Set
    End Property

    ' Holds the handle of the current window
    Public Property CurrentWindowHandle() As String
        Get
            ' The handle is kept as a String, unlike the Integer window handles above, and is
            ' passed through without conversion.
            Return _currentWindowHandle
        End Get
        Set(ByVal value As String)
            _currentWindowHandle = value
        End Set
    End Property

#End Region ' Permissions Report Company property functions

#Region "Connection Manager functions"

    ''' <summary>
    ''' Write-only; the value is assigned to _connectionManager without any type check at this
    ''' point.
    ''' </summary>
    Public WriteOnly Property ConnectionMGRObject() As Object
        Set(ByVal Value As Object)
            _connectionManager = Value
        End Set
    End Property


#End Region ' Connection Manager functions

#Region "Description functions"
    ''' <summary>
    ''' Because this is the Default property, a Reports instance can be indexed directly, for
    ''' example reports("Report16"). Unknown IDs return an empty string, never Nothing. The result
    ''' is typed Object, so callers convert it themselves.
    ''' </summary>
    Default Public ReadOnly Property GetReportDescription(ByVal strReportID As String) As Object
        Get
            '
            Select Case strReportID
                '
                Case "Report1"
                    GetReportDescription = "This report lists the trusted and trusting domains."
                Case "Report2"
                    GetReportDescription = "This report lists all servers with their OS Type, Server Type, Service Pack and Build Number."
                Case "Report3"
                    GetReportDescription = "This report lists all servers with the installed Windows Operating System."
                Case "Report4"
                    GetReportDescription = "This report lists all Domain Controllers (PDC and BDC)."
                Case "Report5"
                    GetReportDescription = "This report lists all Servers running with IIS, Exchange Server and SQL Server."
                Case "Report6"
                    GetReportDescription = "This report lists all Servers running with TCP/IP,FTP and Telnet services."
                Case "Report7"
                    GetReportDescription = "This report list all Servers that have AUDITING Enabled or Disabled."
                    '
                Case "Report8"
                    GetReportDescription = "This report lists all Built-in and Custom User accounts, and Local and Global Group accounts in a machine."
                Case "Report9"
                    GetReportDescription = "This report lists all Built-in and Custom User accounts in a machine."
                Case "Report10"
                    GetReportDescription = "This report lists all Local and Global Group accounts in a machine."
                Case "Report11"
                    GetReportDescription = "This report lists all Built-in and Custom User accounts that are Disabled or Active."
                Case "Report12"
                    GetReportDescription = "This report lists all Built-in and Custom User accounts that are locked-out or not locked-out."
                Case "Report13"
                    GetReportDescription = "This report lists all Built-in and Custom User accounts with their password settings (Password never expires, User must change password at next logon and User cannot change password)."
                ' The group-membership report uses the ID "Report114", and GetReportTitles and
                ' GetReportName use the same literal, so it must stay spelled this way in all
                ' three places.
                Case "Report114"
                    GetReportDescription = "This report lists the User and Group accounts that belong to a Built-in or Custom Group."
                Case "Report15"
                    GetReportDescription = "This report lists all User and Group accounts with their Log on rights (Log on locally, Log on as a service and Log on as a batch job)."
                Case "Report16"
                    GetReportDescription = "This report lists all shares with their Path, Maximum Uses and comment."
                Case "Report17"
                    GetReportDescription = "This report lists all shares with their corresponding permissions."
                ' Descriptions exist for Report301 to Report305. GetReportTitles lists only
                ' Report301 from this range (with Report318), under "Users and Groups".
                Case "Report301"
                    GetReportDescription = "This report lists all machines with their currently logged on User account."
                Case "Report302"
                    GetReportDescription = "This report lists all machines with their shared Printers."
                Case "Report303"
                    GetReportDescription = "This report lists all machines with their logical drives and their size."
                Case "Report304"
                    GetReportDescription = "This report lists all scheduled tasks in a machine."
                Case "Report305"
                    GetReportDescription = "This report lists all installed applications in a machine."
                    '
                Case "Report318"
                    GetReportDescription = "This report lists the privileges assigned for all accounts in a machine."
                    '
                Case "Report222"
                    GetReportDescription = "This report lists the folder permissions assigned to a specific user/group account."
                Case "Report224"
                    GetReportDescription = "This report lists the effective permissions assigned to a specific user/group account for a set of folders."
                Case "Report225"
                    GetReportDescription = "This report lists the effective permissions assigned to a specific user/group account for files available in a set of folders."
                Case "Report211"
                    GetReportDescription = "This report lists the permissions assigned to a specific folder."
                Case "Report213"
                    GetReportDescription = "This report lists the permissions (explicit and inherit) assigned to the users for a set of folders."
                Case "Report214"
                    GetReportDescription = "This report lists the effective permissions for users and groups assigned to set of folders."
                Case "Report215"
                    GetReportDescription = "This report lists the effective permissions for users and groups assigned to files available in a set of folders."
                Case "Report223"
                    GetReportDescription = "This report lists the file permissions assigned to a specific user/group account."
                Case "Report212"
                    GetReportDescription = "This report lists the permissions assigned to files under a specific folder."
                    '
                Case Else
                    GetReportDescription = ""
                    '
            End Select
            '
        End Get
        '
    End Property

    Public ReadOnly Property GetReportCategories() As String()
        Get
            '
            Dim sReportList(1) As String
            '
            sReportList(0) = "Permissions"
            ' The two names returned here differ from the display names in
            ' GetDisplayNameOfReportCategories, which carry an ID suffix.
            sReportList(1) = "Shares and Resources"
            '
            GetReportCategories = CType(VB6.CopyArray(sReportList), String())
            '
        End Get
    End Property


    Public ReadOnly Property GetDisplayNameOfReportCategories() As String()
        Get
            '
            Dim sReportList(1) As String
            '
            sReportList(0) = "Domains, Users and Groups and Shares and Resources" & ";" & "1"
            ' Each entry is "display name;ID", and the caller splits it on ";". IDs 1 and 2 match
            ' the cases in GetReportCategoryNamesForID and the values from
            ' GetReportCategoryIDForReport.
            sReportList(1) = "Permissions" & ";" & "2"
            '
            GetDisplayNameOfReportCategories = CType(VB6.CopyArray(sReportList), String())
            '
        End Get
    End Property

    Public ReadOnly Property GetReportCategoryIDForReport(ByVal strReportID As String) As Short
        Get
            '
            ' Note: 1 represents Domains, Users and Groups and Shares and Resources. 2 represents Permissions.
            GetReportCategoryIDForReport = 0
            ' Removes "Report" and converts the rest to Short. A non-numeric remainder, or a
            ' number above 32767, makes CType throw, and this property has no error handler.
            Dim tempCategoryID As Short = CType(Replace(strReportID, "Report", ""), Short)
            ' Both bounds are exclusive. For example, "Report222" gives 222 and category 2, while
            ' "Report200", "Report300", "Report301" and "Report114" all give category 1.
            If (tempCategoryID > 200 And tempCategoryID < 300) Then
                GetReportCategoryIDForReport = 2
            Else
                GetReportCategoryIDForReport = 1
            End If
            '
        End Get
    End Property

    Public ReadOnly Property GetReportCategoryNamesForID(ByVal iCategoryID As Short) As String()
        Get
            ' Only IDs 1 and 2 fill the array. Any other ID leaves it as Nothing when it reaches
            ' VB6.CopyArray.
            Dim strReports() As String = Nothing
            '
            Select Case iCategoryID
                '
                Case 1
                    '
                    ReDim strReports(2)
                    '
                    strReports(0) = "Domains"
                    ' Category 1 has three sub-names, which the "Domains1", "Users and Groups1"
                    ' and "Shares and Resources" cases of GetReportTitles correspond to.
                    strReports(1) = "Users and Groups"
                    strReports(2) = "Shares and Resources"
                    '
                Case 2
                    '
                    ReDim strReports(0)
                    '
                    strReports(0) = "Permissions"
                    '
            End Select
            '
            GetReportCategoryNamesForID = CType(VB6.CopyArray(strReports), String())
            '
        End Get
        '
    End Property

    ''' <summary>
    ''' Removes the "Reports-" prefix from _dataHandler.GStr_Tab and selects a list by the remaining
    ''' text. For example, "Reports-Domains1" becomes "Domains1". A tab text that matches no case
    ''' leaves the list as Nothing.
    ''' </summary>
    Public ReadOnly Property GetReportTitles() As String()
        Get
            '
            Dim sReportList(), strCategory As String
            '
            sReportList = Nothing
            '
            strCategory = Replace(_dataHandler.GStr_Tab, "Reports" & "-", "")
            '
            Select Case strCategory
                '
                Case "Domains" & "1"
                    '
                    ReDim sReportList(6)

                    ' Each entry is "title;ReportID", which the caller splits on ";". ReDim
                    ' sReportList(6) creates seven slots, indexes 0 to 6, and each one is filled.
                    sReportList(0) = "List of trusted and trusting domains" & ";" & "Report1"
                    sReportList(1) = "List of machines with their OS and service pack" & ";" & "Report2"
                    sReportList(2) = "List of Windows Servers" & ";" & "Report3"
                    sReportList(3) = "List of Domain Controllers" & ";" & "Report4"
                    sReportList(4) = "List of Application Servers (IIS, Exchange Server, SQL Server etc.)" & ";" & "Report5"
                    sReportList(5) = "List of machines that run TCPIP services (FTP, telnet etc.)" & ";" & "Report6"
                    sReportList(6) = "List of machines that have auditing enabled (or disabled)" & ";" & "Report7"
                    '
                Case "Users and Groups" & "1"
                    '
                    ReDim sReportList(9)

                    ' Ten entries, indexes 0 to 9. The list mixes Report301 and Report318 with the
                    ' lower IDs, and all of them still map to category 1.
                    sReportList(0) = "List of Users and Groups" & ";" & "Report8"
                    sReportList(1) = "List of User accounts" & ";" & "Report9"
                    sReportList(2) = "List of Local and Global groups" & ";" & "Report10"
                    sReportList(3) = "List of disabled user accounts" & ";" & "Report11"
                    sReportList(4) = "List of locked-out user accounts" & ";" & "Report12"
                    sReportList(5) = "Password settings of all user accounts (Password never expires etc.)" & ";" & "Report13"
                    sReportList(6) = "Members of Local Administrators group" & ";" & "Report114"
                    sReportList(7) = "Log on rights assigned for all accounts (Log on locally etc.)" & ";" & "Report15"
                    sReportList(8) = "List of currently logged on users" & ";" & "Report301"
                    sReportList(9) = "Privileges assigned for all accounts" & ";" & "Report318"
                    '
                Case "Shares and Resources"
                    '
                    ReDim sReportList(1)
                    ' This case has no "1" suffix, unlike the Domains and Users and Groups cases,
                    ' so the tab text must be exactly "Reports-Shares and Resources" to match.
                    sReportList(0) = "List of Shares" & ";" & "Report16"
                    sReportList(1) = "List of Shares with permissions" & ";" & "Report17"
                    '
                Case "Permissions"
                    '
                    ReDim sReportList(8)

                    'use this section for reports which deal with a user(s) and/or group(s) and a set of folders
                    sReportList(0) = "List of permissions for specific users and groups on folders" & ";" & "Report222"
                    ' Every permissions ID here lies between 201 and 299, so
                    ' GetReportCategoryIDForReport puts each one in category 2.
                    sReportList(1) = "List of permissions for folders" & ";" & "Report211"
                    sReportList(2) = "List of permissions for specific users and groups on files" & ";" & "Report223"
                    sReportList(3) = "List of permissions for files" & ";" & "Report212"
                    sReportList(4) = "List of all permissions for folders (Inherited & Explicit)" & ";" & "Report213"
                    sReportList(5) = "List of effective permissions for users and groups on folders" & ";" & "Report214"
                    sReportList(6) = "List of effective permissions for users and groups on files" & ";" & "Report215"
                    sReportList(7) = "List of effective permissions for specific users and groups on folders" & ";" & "Report224"
                    sReportList(8) = "List of effective permissions for specific users and groups on files" & ";" & "Report225"
                    '
            End Select
            '
            GetReportTitles = CType(VB6.CopyArray(sReportList), String())
            '
        End Get
    End Property

    ''' <summary>
    ''' The names here must equal the title part of the GetReportTitles entries for the same ID.
    ''' Report302 to Report305 have names but do not appear in any title list.
    ''' </summary>
    Public ReadOnly Property GetReportName(ByVal strReportID As String) As Object
        Get
            '
            Select Case strReportID
                '
                Case "Report1"
                    GetReportName = "List of trusted and trusting domains"
                Case "Report2"
                    GetReportName = "List of machines with their OS and service pack"
                Case "Report3"
                    GetReportName = "List of Windows Servers"
                Case "Report4"
                    GetReportName = "List of Domain Controllers"
                Case "Report5"
                    GetReportName = "List of Application Servers (IIS, Exchange Server, SQL Server etc.)"
                Case "Report6"
                    GetReportName = "List of machines that run TCPIP services (FTP, telnet etc.)"
                Case "Report7"
                    GetReportName = "List of machines that have auditing enabled (or disabled)"
                    '
                Case "Report8"
                    GetReportName = "List of Users and Groups"
                Case "Report9"
                    GetReportName = "List of User accounts"
                Case "Report10"
                    GetReportName = "List of Local and Global groups"
                Case "Report11"
                    GetReportName = "List of disabled user accounts"
                Case "Report12"
                    GetReportName = "List of locked-out user accounts"
                Case "Report13"
                    GetReportName = "Password settings of all user accounts (Password never expires etc.)"
                Case "Report114"
                    GetReportName = "Members of Local Administrators group"
                Case "Report15"
                    GetReportName = "Log on rights assigned for all accounts (Log on locally etc.)"
                    '
                Case "Report16"
                    GetReportName = "List of Shares"
                Case "Report17"
                    GetReportName = "List of Shares with permissions"
                Case "Report301"
                    GetReportName = "List of currently logged on users"
                Case "Report302"
                    GetReportName = "List of printers"
                Case "Report303"
                    GetReportName = "List of machines with their logical drives and their size"
                Case "Report304"
                    GetReportName = "List of scheduled tasks"
                Case "Report305"
                    GetReportName = "List of applications installed in a machine"
                    '
                Case "Report318"
                    GetReportName = "Privileges assigned for all accounts"
                    '
                Case "Report222"
                    GetReportName = "List of permissions for specific users and groups on folders"
                Case "Report211"
                    GetReportName = "List of permissions for folders"
                Case "Report213"
                    GetReportName = "List of all permissions for folders (Inherited & Explicit)"
                Case "Report223"
                    GetReportName = "List of permissions for specific users and groups on files"
                Case "Report212"
                    GetReportName = "List of permissions for files"
                Case "Report214"
                    GetReportName = "List of effective permissions for users and groups on folders"
                Case "Report215"
                    GetReportName = "List of effective permissions for users and groups on files"
                Case "Report224"
                    GetReportName = "List of effective permissions for specific users and groups on folders"
                Case "Report225"
                    GetReportName = "List of effective permissions for specific users and groups on files"

                ' Unknown IDs return an empty string, typed as Object like the other results.
                Case Else
                    GetReportName = ""
                    '
            End Select
            '
        End Get
    End Property


    ''' <summary>
    ''' Builds a readable filter description, but only for report IDs below 200; higher IDs return
    ''' "". The first criterion joins each value as "caption = quoted value". If varCriteria2 is
    ''' given, an AND group follows for the second criterion.
    ''' </summary>
    Public ReadOnly Property GetCriteriaDescription(ByVal strReportID As Object, ByVal varCriteria1 As Object, Optional ByVal varCriteria2 As Object = Nothing, Optional ByVal blnDefaultCriteria As Object = True) As String
        Get
            '
            Dim strCriteria As String

            '
            Dim iIndex As Short
            ' Despite the name, this holds the loop's upper index. It stays 0 in default mode, so
            ' only the first element is described.
            Dim iFirstArrayStart As Short
            Dim iSecondArrayStart As Short
            Dim strCriteria1 As String
            Dim strCriteria2 As String
            Dim strCondition As String

            ' Filled by implicit String-to-Short conversion. An ID whose remainder after removing
            ' "Report" is not numeric throws at the assignment.
            Dim iReportID As Short

            strCriteria = ""
            iReportID = Replace(strReportID, "Report", "")
            '
            If iReportID < 200 Then

                ' With the default True, only element 0 of each array is used. Passing False makes
                ' the loops run to UBound, so every value is included.
                If blnDefaultCriteria Then
                    iFirstArrayStart = 0
                    iSecondArrayStart = 0
                Else
                    ' The loops start at index 0, so the criteria arrays are expected to be
                    ' zero-based. A Nothing array keeps its bound at 0.
                    If IsNothing(varCriteria1) = False Then iFirstArrayStart = UBound(varCriteria1)
                    If IsNothing(varCriteria2) = False Then iSecondArrayStart = UBound(varCriteria2)
                End If

                'Criteria No.1
                If strReportID = "Report1" Then
                    strCriteria1 = "Domains:"
                Else
                    strCriteria1 = GetCriteria1Caption
                End If
                ' Drops the last character of the caption, which is the trailing colon: "Domains:"
                ' becomes "Domains". A caption without a colon would lose its real last letter.
                strCriteria1 = Left(strCriteria1, Len(strCriteria1) - 1)
                strCriteria += "("
                ' Report2 joins its first-criterion values with AND, and every other report uses
                ' OR.
                If strReportID <> "Report2" Then
                    strCondition = " OR"
                Else
                    strCondition = " AND"
                End If
                '
                For iIndex = 0 To iFirstArrayStart
                    ' Example with Report1, blnDefaultCriteria False and values {"A","B"}: the
                    ' loop appends " Domains = " & Quotes("A") & " OR" and then the same for "B".
                    strCriteria += " " & strCriteria1 & " = " & DatabaseModule.Quotes(varCriteria1(iIndex)) & strCondition
                Next iIndex
                ' Removes the final joiner and closes the group, so the example becomes "( Domains
                ' = " & Quotes("A") & " OR Domains = " & Quotes("B") & " )".
                strCriteria = Left(strCriteria, Len(strCriteria) - Len(strCondition)) & " )"

                'Criteria No.2
                If IsNothing(varCriteria2) = False Then
                    ' The second caption is trimmed of its last character in the same way as the
                    ' first.
                    strCriteria2 = GetCriteria2Caption
                    strCriteria2 = Left(strCriteria2, Len(strCriteria2) - 1)
                    strCriteria += " AND ("
                    If (strReportID <> "Report114") Then

                        For iIndex = 0 To iSecondArrayStart
                            strCriteria += " " & strCriteria2 & " = " & DatabaseModule.Quotes(varCriteria2(iIndex)) & " OR"
                        Next iIndex

                    Else
                        For iIndex = 0 To iSecondArrayStart
                            ' For Report114, Mid(...,3) drops the first two characters of each
                            ' value before it is quoted, so only the text from the third character
                            ' on is shown.
                            strCriteria += " " & strCriteria2 & " = " & DatabaseModule.Quotes(Mid(varCriteria2(iIndex), 3)) & " OR"
                        Next iIndex

                    End If
                    ' Removes only the letters "OR", so the space before them stays and the group
                    ' ends with "value  )" (two spaces before the bracket).
                    strCriteria = Left(strCriteria, Len(strCriteria) - 2) & " )"
                End If 'If IsNothing(varCriteria2) = False Then
                '
            End If
            '
            GetCriteriaDescription = strCriteria
            '
        End Get
    End Property


#End Region ' Description functions


End Class
