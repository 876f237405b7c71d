Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports Microsoft.VisualBasic.Compatibility
Imports System.IO
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Drawing.Color
Imports System.Management.Automation
Imports System.Management.Automation.Host
Imports System.Windows.Forms

Partial Public Class BuiltinReports
    ''' <summary>
    ''' Source label passed to every WriteToLog call in this class, so log entries from all of these
    ''' methods are grouped under one title.
    ''' </summary>
    Const BuiltInReportTitle As String = "Built-in Reports"

#Region " Declarations "

    Dim _appPath As String
    Dim _cachedDomainName As String
    Dim _cachedDomainController As String
    Dim _remoteHostName As String
    Dim _reportStatusText As String
    Dim _applicationName As String
    ''' <summary>
    ''' Short flag field kept with the status fields; it is not read or written by any method here.
    ''' </summary>
    Dim _statusFlags As Short
    Dim _counter As Integer
    ''' <summary>
    ''' Set to True when the cancel text box holds non-blank text, and checked before each share and
    ''' each directory entry. Code here only ever sets it to True, so once a cancel is seen it stays
    ''' in force for later calls on the same object.
    ''' </summary>
    Dim _cancelRequested As Boolean
    ''' <summary>
    ''' Becomes True in PrepareReport when no cancel was requested; it decides whether the stored
    ''' status is "D" or "C".
    ''' </summary>
    Dim _isComplete As Boolean
    ''' <summary>
    ''' Created by CollectPermissions, so PrepareReport, which uses it, can only run after
    ''' CollectPermissions; otherwise the first call on it fails and goes to PrepareReport's error
    ''' handler.
    ''' </summary>
    Dim WithEvents objProcessingDlg As AppConstants.ReportProgressController
    Dim _collectionTitle As String
    Dim _statusText As String
    Dim _connectionManager As NTFSManagerCommon.ConnectionManager
    Private _mainWindowHandle As Object
    Private _firstTableName As String
    Private _secondTableName As String
    ''' <summary>
    ''' Each of these text boxes starts as a fresh, empty instance, so reading its Text works even
    ''' if the caller never assigns one through the matching property.
    ''' </summary>
    Private _folderReportTextOrg As New RichTextBox
    Private _folderProcessingTextOrg As New RichTextBox
    Private _folderReportTextBoxPowerExport As New TextBox
    Private _folderProcessingTextBoxPowerExport As New TextBox
    ''' <summary>
    ''' Polled by every directory walker: any text other than whitespace counts as a cancel request.
    ''' A box that holds only spaces does not cancel, because the text is trimmed first.
    ''' </summary>
    Private _cancelTextBox As New TextBox
    Dim _hasRights As Boolean = False
    Dim _elapsedTicks As Long = 0

#End Region

#Region " Property holders "
    ''' <summary>
    ''' Public fields that back the Assigned* properties. Both routes reach the same storage, and
    ''' the share loops clear all three when the server changes.
    ''' </summary>
    Public _ServerName As String = String.Empty
    Public _Userdomainname As String = String.Empty
    Public _DomainController As String = String.Empty

#End Region

#Region " Common Constants "
    ''' <summary>
    ''' The "$"-prefixed forms (ALLOW, DENY, SUCCESS, FAILURE, ALL) and the plain forms (ALLOW_ONLY
    ''' and the others) are different strings, so any comparison has to use the form the data was
    ''' written with.
    ''' </summary>
    Public Const ALLOW As String = "$Allow"
    Public Const DENY As String = "$Deny"
    Public Const SUCCESS As String = "$Success"
    Public Const ALL As String = "$ALL"
    Public Const ALL_ONLY As String = "All"
    Public Const FAILURE As String = "$Failure"
    Public Const SUCCESS_ONLY As String = "Success"
    Public Const FAILURE_ONLY As String = "Failure"
    Public Const NOTINHERITED As String = "NI"
    Public Const INHERITED As String = "I"
    ''' <summary>
    ''' Multi-character delimiter kept as one constant so that joining and splitting code uses the
    ''' same value; PERM_SEPERATOR is a separate one-character delimiter.
    ''' </summary>
    Public Const SEPERATOR As String = "*$^&@"
    Public Const SAME_AS_PARENT As String = "Same as parent"
    Public Const YES As String = "Yes"
    Public Const NO As String = "No"
    Public Const SPECIAL As String = "Special"
    Public Const PERM_SEPERATOR As String = "#"

    Public Const UNKNOWN_ACCOUNT As String = "Unknown Account"
    Public Const TYPE_FOLDER As String = "Folder"
    Public Const TYPE_FILE As String = "File"

    Public Const READ_AND_WRITE As String = "Read and Write"
    Public Const READ As String = "Read"
    Public Const WRITE As String = "Write"

    Public Const ALLOW_ONLY As String = "Allow"
    Public Const DENY_ONLY As String = "Deny"

    ''' <summary>
    ''' File names for task information and status, resolved against the application folder through
    ''' CurrentPath.
    ''' </summary>
    Public Const TASK_INFO As String = "TaskInfo.txt"
    Public Const TASK_STATUS As String = "TaskStatus.txt"

#End Region

#Region " P/Invokes "

    ''' <summary>
    ''' ANSI version of the Win32 lookup. The name and domain strings are passed ByVal as buffers,
    ''' so the caller must pre-size them, and the cb arguments carry the buffer sizes in and the
    ''' required or written lengths out.
    ''' </summary>
    Public Declare Function LookupAccountSid Lib "advapi32.dll" Alias "LookupAccountSidA" (ByVal systemName As String, ByVal psid() As Byte, ByVal accountName As String, ByRef cbAccount As Integer, ByVal domainName As String, ByRef cbDomainName As Integer, ByRef use As Integer) As Boolean

    ''' <summary>
    ''' Win32 name-to-SID lookup. Called with a zero size, it reports the sizes needed for the SID
    ''' and domain buffers through cbSid and cbReferencedDomainName, so the usual pattern is to call
    ''' once for the sizes and again with allocated buffers.
    ''' </summary>
    Private Declare Auto Function LookupAccountName Lib "advapi32.dll" (ByVal systemName As String, ByVal accountName As String, ByVal sid As IntPtr, ByRef cbSid As Integer, ByVal referencedDomainName As Text.StringBuilder, ByRef cbReferencedDomainName As Integer, ByRef use As Integer) As Boolean

    ''' <summary>
    ''' Converts a native SID pointer to its string form; the string the API returns through ptrSid
    ''' is allocated by Windows and must be released with LocalFree.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("advapi32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Public Shared Function ConvertSidToStringSid(ByVal pSID As IntPtr, ByRef ptrSid As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Returns group members in a buffer allocated by the API; the caller must release bufPtr with
    ''' NetApiBufferFree, declared below, even when fewer than totalEntries were read.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Netapi32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Private Shared Function NetGroupGetUsers(<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)> ByVal serverName As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)> ByVal groupName As String, ByVal level As Integer, ByRef bufPtr As IntPtr, ByVal prefMaxLen As Integer, ByRef entriesRead As Integer, ByRef totalEntries As Integer, ByVal resumeHandle As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' The domain controller information that comes back through domainControllerInfo is allocated
    ''' by the API and must also be released with NetApiBufferFree.
    ''' </summary>
    Private Declare Auto Function DsGetDcName Lib "Netapi32.dll" (ByVal computerName As String, ByVal domainName As String, ByVal domainGuid As Integer, ByVal siteName As String, _
   ByVal flags As DcLookupFlags, ByRef domainControllerInfo As IntPtr) As Integer

    ''' <summary>
    ''' Lists the local groups of a user on serverName; like the other Net* calls, the buffer it
    ''' fills has to be freed with NetApiBufferFree.
    ''' </summary>
    Private Declare Auto Function NetUserGetLocalGroups Lib "Netapi32.dll" (ByVal serverName As String, ByVal userName As String, ByVal level As Integer, ByVal flags As Integer, _
  ByRef bufPtr As IntPtr, ByVal prefMaxLen As Integer, ByRef entriesRead As Integer, ByRef totalEntries As Integer) As Integer

    <System.Runtime.InteropServices.DllImport("Netapi32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
 Private Shared Function NetApiBufferFree(ByVal buffer As IntPtr) As Integer
    End Function

#End Region

    Dim _ValidatorInfo As NTFSManagerCommon.ValidatorStreamInfo
    ''' <summary>
    ''' Report validator information
    ''' </summary>
    Public Property ValidatorInfo() As NTFSManagerCommon.ValidatorStreamInfo
        Get
            Return _ValidatorInfo
        End Get
        Set(ByVal value As NTFSManagerCommon.ValidatorStreamInfo)
            _ValidatorInfo = value
        End Set
    End Property

    Dim _IsAuditReport As Boolean
    ''' <summary>
    ''' Collecting audit reports
    ''' </summary>
    Public Property IsAuditReport() As Boolean
        Get
            Return _IsAuditReport
        End Get
        Set(ByVal value As Boolean)
            _IsAuditReport = value
        End Set
    End Property

    Dim _auditReportInfoSelection As NTFSManagerCommon.AuditInfoSelection
    ''' <summary>
    ''' Information provided while performing audit report collection  
    ''' </summary>
    Public Property AuditReportInfoSelection() As NTFSManagerCommon.AuditInfoSelection
        Get
            Return _auditReportInfoSelection
        End Get
        Set(ByVal value As NTFSManagerCommon.AuditInfoSelection)
            _auditReportInfoSelection = value
        End Set
    End Property

    Dim _isBasic As Boolean
    ''' <summary>
    ''' To fetch the basic members only
    ''' </summary>
    Public Property IsBasic() As Boolean
        Get
            Return _isBasic
        End Get
        Set(ByVal value As Boolean)
            _isBasic = value
        End Set
    End Property

    Dim _includeSid As Boolean
    ''' <summary>
    ''' To fetch SID while membership collection is performed
    ''' </summary>
    Public Property IncludeSID() As Boolean
        Get
            Return _includeSid
        End Get
        Set(ByVal value As Boolean)
            _includeSid = value
        End Set
    End Property

    Dim _includeMembership As Boolean
    ''' <summary>
    ''' To fetch the members of the groups, is set to true
    ''' </summary>
    Public Property IncludeMembership() As Boolean
        Get
            Return _includeMembership
        End Get
        Set(ByVal value As Boolean)
            _includeMembership = value
        End Set
    End Property

    Dim _inheritanceMode As Integer = 0
    ''' <summary>
    ''' The inheritance mode used while fetching permissions
    ''' </summary>
    Public Property InheritanceMode() As Integer
        Get
            Return _inheritanceMode
        End Get
        Set(ByVal value As Integer)
            _inheritanceMode = value
        End Set
    End Property

    Dim _timeStampName As String = String.Empty
    ''' <summary>
    ''' The timestamp that signifies the name of the report. 
    ''' </summary>
    Public Property TimeStampName() As String
        Get
            Return _timeStampName
        End Get
        Set(ByVal value As String)
            _timeStampName = value
        End Set
    End Property

    Dim _exactPermissions As Boolean = False
    ''' <summary>
    ''' Whether the search matches the permissions exactly
    ''' </summary>
    Public Property ExactPermissions() As Boolean
        Get
            Return _exactPermissions
        End Get
        Set(ByVal value As Boolean)
            _exactPermissions = value
        End Set
    End Property

    Dim _isSearchReport As Boolean = False
    ''' <summary>
    ''' Whether this report is generated based on the result of search
    ''' </summary>
    Public Property IsSearchReport() As Boolean
        Get
            Return _isSearchReport
        End Get
        Set(ByVal value As Boolean)
            _isSearchReport = value
        End Set
    End Property

    Dim _reportName As String = String.Empty
    ''' <summary>
    ''' Specifies the report name
    ''' </summary>
    Public Property ReportName() As String
        Get
            Return _reportName
        End Get
        Set(ByVal value As String)
            _reportName = value
        End Set
    End Property

    ''' <summary>
    ''' These list properties start as empty lists, so a caller can Add to them directly. The
    ''' setters replace the reference, so a list the caller passes in is shared with this object,
    ''' not copied.
    ''' </summary>
    Dim _selectedAceTypes As New List(Of String)
    ''' <summary>
    ''' Specifies what ace types needs to be fetched
    ''' </summary>
    Public Property SelectedAceTypes() As List(Of String)
        Get
            Return _selectedAceTypes
        End Get
        Set(ByVal value As List(Of String))
            _selectedAceTypes = value
        End Set
    End Property

    Dim _basicPermissions As New List(Of String)
    ''' <summary>
    ''' Contains the basic permissions selected by the user
    ''' </summary>
    Public Property BasicPermissions() As List(Of String)
        Get
            Return _basicPermissions
        End Get
        Set(ByVal value As List(Of String))
            _basicPermissions = value
        End Set
    End Property

    Dim _commonPermissions As New List(Of String)
    ''' <summary>
    ''' Contains the common permissions selected by the user
    ''' </summary>
    Public Property CommonPermissions() As List(Of String)
        Get
            Return _commonPermissions
        End Get
        Set(ByVal value As List(Of String))
            _commonPermissions = value
        End Set
    End Property

    Dim _advancedPermissions As New List(Of String)
    ''' <summary>
    ''' Contains the Advanced permissions selected by the user 
    ''' </summary>
    Public Property AdvancedPermissions() As List(Of String)
        Get
            Return _advancedPermissions
        End Get
        Set(ByVal value As List(Of String))
            _advancedPermissions = value
        End Set
    End Property


    ''' <summary>
    ''' The server name specified for the argument
    ''' </summary>
    Public Property AssignedServerName() As String
        Set(ByVal Value As String)
            _ServerName = Value
        End Set
        Get
            Return _ServerName
        End Get
    End Property
    ''' <summary>
    ''' The domain name specifed for the argument
    ''' </summary>
    Public Property AssignedDomainName() As String
        Set(ByVal Value As String)
            _Userdomainname = Value
        End Set
        Get
            Return _Userdomainname
        End Get
    End Property

    ''' <summary>
    ''' The domain controller specifed for the argument
    ''' </summary>
    Public Property AssignedDomainController() As String
        Set(ByVal Value As String)
            _DomainController = Value
        End Set
        Get
            Return _DomainController
        End Get
    End Property

    Private Property StatusText() As String
        Get
            Return _statusText
        End Get
        Set(ByVal value As String)
            _statusText = value
        End Set
    End Property

    Public Property MainTable() As String
        Get
            Return _firstTableName
        End Get
        Set(ByVal value As String)
            _firstTableName = value
        End Set
    End Property

    Public Property FolderSecurityTable() As String
        Get
            Return _secondTableName
        End Get
        Set(ByVal value As String)
            _secondTableName = value
        End Set
    End Property

    Dim _DatabaseName As String
    Public Property DatabaseName() As String
        Get
            Return _DatabaseName
        End Get
        Set(value As String)
            _DatabaseName = value
        End Set
    End Property

#Region "Parameters"
    Dim _reportId As String = String.Empty


    ''' <summary>
    ''' One Dim declares three Object arrays; CollectPermissions fills two of them from its
    ''' parameters.
    ''' </summary>
    Dim _shareFoldersList(), _subFolderLevels(), _subFolderLevelList() As Object

    Dim _hideIdenticalPermissions As Boolean
    Dim _connectionEstablished As Boolean = False
#End Region

    ''' <summary>
    ''' Typed as Object to accept any caller value; under Option Strict Off the assignment converts
    ''' it to ConnectionManager at run time and fails with a cast error if the type differs.
    ''' </summary>
    Public WriteOnly Property ConnectionMGRObject() As Object
        Set(ByVal Value As Object)
            _connectionManager = Value
        End Set
    End Property

    Public Property AppPath() As String
        Get
            Return _appPath
        End Get
        Set(ByVal value As String)
            _appPath = value
            'Shares the path with the application definitions
            AppConstants.AppDefinitions.gstrAppPath = value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as Integer but stored in an Object field, so reading it converts the stored value
    ''' back at run time.
    ''' </summary>
    Public Property MainWindowHandle() As Integer
        Get
            Return _mainWindowHandle
        End Get
        Set(ByVal Value As Integer)
            _mainWindowHandle = Value
        End Set
    End Property

    Dim _displayMode As String = String.Empty
    ''' <summary>
    ''' Holds a string, not a Boolean; whatever text the caller assigns is kept unchanged in
    ''' _displayMode.
    ''' </summary>
    Public Property IsInteractive() As String
        Set(ByVal value As String)
            _displayMode = value
        End Set
        Get
            Return _displayMode
        End Get
    End Property
    Private _errorLogFile As String

    Public WriteOnly Property ErrorLogFileName() As String
        Set(ByVal Value As String)
            _errorLogFile = Value
        End Set
    End Property

    Public Property PermissionReportFolderTexboxORG() As RichTextBox
        Set(ByVal Value As RichTextBox)
            _folderReportTextOrg = Value
        End Set
        Get
            Return _folderReportTextOrg
        End Get

    End Property

    Public Property PermissionReportFolderTexboxORG_PowerExport() As TextBox
        Set(ByVal Value As TextBox)
            _folderReportTextBoxPowerExport = Value
        End Set
        Get
            Return _folderReportTextBoxPowerExport
        End Get

    End Property

    Public Property PermissionReportCancel() As TextBox
        Set(ByVal Value As TextBox)
            _cancelTextBox = Value
        End Set
        Get
            Return _cancelTextBox
        End Get

    End Property

    Public Property PermissionReportFolderProcessingTexboxORG() As RichTextBox
        Set(ByVal Value As RichTextBox)
            _folderProcessingTextOrg = Value
        End Set
        Get
            Return _folderProcessingTextOrg
        End Get

    End Property

    Public Property PermissionReportFolderProcessingTexboxORG_PowerExport() As TextBox
        Set(ByVal Value As TextBox)
            _folderProcessingTextBoxPowerExport = Value
        End Set
        Get
            Return _folderProcessingTextBoxPowerExport
        End Get

    End Property

    Dim _domainName As String
    Public WriteOnly Property DomainName() As String
        Set(ByVal Value As String)
            _domainName = Value
        End Set

    End Property

    ''' <summary>
    ''' Adds a backslash only when the application path lacks one. For example, "C:\App" or
    ''' "C:\App\" with "TaskInfo.txt" both give "C:\App\TaskInfo.txt".
    ''' </summary>
    Public Function CurrentPath(ByRef strFileName As String) As String
        CurrentPath = _appPath & IIf(Right(_appPath, 1) <> "\", "\", "") & strFileName
    End Function

    Public Property ReportId() As String
        Get
            Return _reportId
        End Get
        Set(ByVal value As String)
            _reportId = value
        End Set
    End Property


    ''' <summary>
    ''' Stores the share list, table names and hide flag in fields before the dialog opens, because
    ''' the controller is given this object as its DataCollectorObject and works from these fields
    ''' rather than from the arguments.
    ''' </summary>
    Public Sub CollectPermissions(ByVal varShareFoldersList() As Object, ByVal varEnumShareFolderslevel() As Object, ByVal varSubFolderlevelList() As Object, ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean)
        'Starts the permission collection through the progress dialog
        On Error GoTo ErrHandler
        _shareFoldersList = varShareFoldersList
        _subFolderLevels = varSubFolderlevelList
        _subFolderLevelList = varSubFolderlevelList
        _firstTableName = strTableName1
        _secondTableName = strTableName2
        _hideIdenticalPermissions = blnHideIdenticalPermissons
        ' A new controller and dialog are created on each call, replacing any earlier controller
        ' held in the WithEvents field.
        objProcessingDlg = New AppConstants.ReportProgressController
        Dim objERDlg As New AppConstants.ProgressDialog
        objERDlg.Text = "Working"
        objProcessingDlg.ProgressDialog = objERDlg
        objProcessingDlg.ShowProgressBar(False) 'hide progress bar
        objProcessingDlg.DataCollectorObject = Me

        ' Both hiding and disabling the cancel button means this dialog offers no cancel from the
        ' user.
        objProcessingDlg.ShowCancelButton(False)
        objProcessingDlg.CancelButtonEnabled = False
        objProcessingDlg.ShowDialog()

        Exit Sub
ErrHandler:
        ' Errors are only logged here; the caller gets no exception and no return value showing
        ' that collection failed.
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, BuiltInReportTitle, "CollectPermissions")

        Exit Sub

    End Sub

    Public Sub PrepareReport()
        'Prepares the report
        On Error GoTo PrepareReportError

        ' Disables cancel and shows a fixed description while the report is being finalised, then
        ' closes the dialog before the status is written.
        objProcessingDlg.EnableCancelButton(False)
        objProcessingDlg.ShowProgressBar(False) 'hide progress bar
        objProcessingDlg.SetReportDescription("Preparing to collect report...")
        System.Windows.Forms.Cursor.Current = Cursors.Arrow
        Select Case ReportId
            Case "Report214"
            Case "Report215"

        End Select
        objProcessingDlg.CloseDialog()
        Dim bStatusVal As String
        ' A requested cancel leaves _isComplete as it was; the status below is derived from
        ' _isComplete, not directly from the cancel flag.
        If _cancelRequested = False Then
            _isComplete = True
        End If

        ' Status defaults to "D" and becomes "C" when the run did not complete. For example, a run
        ' cancelled before any completion stores "C".
        bStatusVal = "D"
        If _isComplete = False Then bStatusVal = "C"

        ' The host name gets a "\\" prefix so the status helper receives it in UNC form; the same
        ' status text is passed for both text arguments.
        AppConstants.DataAccessHelpers.SetReportStatus("\\" & _remoteHostName, _reportStatusText, _reportStatusText, _applicationName, bStatusVal)

PrepareReportExit:
        ' Reached on the normal path and, through Resume, after an error, so the wait cursor is
        ' set back in either case.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Exit Sub

PrepareReportError:
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, BuiltInReportTitle, "PrepareReport")
        Resume PrepareReportExit
    End Sub

    Const BaseVersion As Long = 1

    ''' <summary>
    ''' Filled again from GetSelectedAccounts for each share, so every share is reported against a
    ''' freshly built account selection.
    ''' </summary>
    Dim _permissionGroups As New Dictionary(Of String, List(Of String))

    ''' <summary>
    ''' Walks the share list in step with the level, sub-folder and domain arrays; all four are
    ''' indexed by the same position, so they must be parallel and at least as long as the share
    ''' list.
    ''' </summary>
    Public Sub GetShareFolderPermissions(ByVal varShareFoldersList() As Object, ByVal varEnumShareFolderslevel() As Object, ByVal varSubFolderlevelList() As Object, ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList() As Object)
        Dim strSerName As String = String.Empty
        Try
            System.Windows.Forms.Cursor.Current = Cursors.Arrow

            _firstTableName = strTableName1
            _secondTableName = strTableName2

            'Setting the values for the new folder structure
            DatabaseName = "NTFSManagerBR.ark"

            ' Runs from index 0 to one below the upper bound. For example, an array with upper
            ' bound 3 (four elements) visits indexes 0, 1 and 2.
            For lopIndex As Integer = 0 To varShareFoldersList.GetUpperBound(0) - 1
                ' The cancel flag is checked before each share; once it is set, the remaining
                ' shares are skipped through Exit For.
                If _cancelRequested = False Then

                    strSerName = GetServerNameFromUNCPath(varShareFoldersList(lopIndex))
                    ' Case-sensitive comparison, so "SRV1" and "srv1" count as different servers.
                    ' On a change, the assigned and cached server, domain and domain controller
                    ' values are all cleared, so nothing from the previous server is reused.
                    If String.Compare(strSerName, AssignedServerName) <> 0 Then
                        AssignedDomainController = String.Empty
                        AssignedServerName = String.Empty
                        AssignedDomainName = String.Empty
                        _cachedDomainName = String.Empty
                        _cachedDomainController = String.Empty
                    End If


                    _permissionGroups = GetSelectedAccounts()

                    ' The server name taken from the UNC path is passed along with the share's own
                    ' level, sub-folder and domain entries.
                    ReportFolderPermissions(strSerName, varShareFoldersList(lopIndex), varEnumShareFolderslevel(lopIndex), varSubFolderlevelList(lopIndex), blnHideIdenticalPermissons, varShareDomainList(lopIndex))

                Else
                    Exit For
                End If
            Next lopIndex

            Exit Sub
        Catch ex As Exception
            ' Any exception ends the loop, so the shares after the failing one are not processed;
            ' the error is logged but not passed to the caller.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, BuiltInReportTitle, "GetShareFoldersPermissions")
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same per-share steps as GetShareFolderPermissions but hands each share to the
    ''' file reporting routine.
    ''' </summary>
    Public Sub GetShareFilePermissions(ByVal varShareFoldersList() As Object, ByVal varEnumShareFolderslevel() As Object, ByVal varSubFolderlevelList() As Object, ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList() As Object)
        'Get the file permissions 
        Dim strSerName As String = String.Empty
        Try
            _firstTableName = strTableName1
            _secondTableName = strTableName2

            'Setting the values for the new folder structure
            DatabaseName = "NTFSManagerBR.ark"

            ' Same range as the folder loop: indexes 0 through upper bound minus one. This loop
            ' does not test _cancelRequested itself, so it stops early only on an exception.
            For lopIndex As Integer = 0 To varShareFoldersList.GetUpperBound(0) - 1

                strSerName = GetServerNameFromUNCPath(varShareFoldersList(lopIndex))
                ' A change of server clears every assigned and cached server, domain and domain
                ' controller value before the share is reported.
                If String.Compare(strSerName, AssignedServerName) <> 0 Then
                    AssignedDomainController = String.Empty
                    AssignedServerName = String.Empty
                    AssignedDomainName = String.Empty
                    _cachedDomainName = String.Empty
                    _cachedDomainController = String.Empty
                End If


                _permissionGroups = GetSelectedAccounts()

                ReportFilePermissions(strSerName, varShareFoldersList(lopIndex), varEnumShareFolderslevel(lopIndex), varSubFolderlevelList(lopIndex), blnHideIdenticalPermissons, varShareDomainList(lopIndex))

            Next lopIndex


        Catch ex As Exception
            ' An exception stops the loop at the failing share and is logged under this method's
            ' name.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, BuiltInReportTitle, "GetShareFilePermissions")
        End Try


    End Sub

    ''' <summary>
    ''' Adds only the immediate subdirectories of targetDirectory to the caller's list, without
    ''' recursion, in the order the file system returns them.
    ''' </summary>
    Private Sub CollectSubDirectories(ByVal targetDirectory As String, ByRef lstSubFolderString As List(Of String))
        Try
            ' If this call throws, for example because access is denied or the path is missing,
            ' nothing is added and the list stays as the caller passed it.
            Dim fileEntries As String() = Directory.GetDirectories(targetDirectory)
            Dim filePath As String
            For Each filePath In fileEntries
                lstSubFolderString.Add(filePath)
            Next filePath
        Catch ex As Exception
            ' Logged under the name "CollectLevelFolderPath", not under this method's own name.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, BuiltInReportTitle, "CollectLevelFolderPath")
        End Try

    End Sub

    ''' <summary>
    ''' Reports every subdirectory below targetDirectory, but not targetDirectory itself, in
    ''' depth-first order, so each parent is reported before its children.
    ''' </summary>
    Public Sub ProcessDirectory(ByVal blnEnumSubFolder As Boolean, ByVal targetDirectory As String, ByVal StrServerName As String, ByVal lbhidesamperm As Boolean)
        ' With Resume Next, a failed GetDirectories leaves fileEntries as Nothing, so the Nothing
        ' check below skips the loop rather than aborting the walk.
        On Error Resume Next
        'Process the subdirectories of the directory passed in and recurse into them when requested.


        Dim fileEntries As String() = Directory.GetDirectories(targetDirectory)
        ' Cancellation is polled once per call, before any entry is handled. A cancel seen in a
        ' nested call sets the flag, and the parent loop then leaves through Exit For.
        If _cancelTextBox IsNot Nothing Then
            If Not String.IsNullOrEmpty(_cancelTextBox.Text.Trim()) Then
                _cancelRequested = True
                Exit Sub
            End If
        End If
        If fileEntries IsNot Nothing Then
            ' Process the list of directories found in the directory.
            Dim fileName As String
            For Each fileName In fileEntries
                If Not String.IsNullOrEmpty(fileName) Then
                    If _cancelRequested = False Then
                        Dim FNFolder As String = System.IO.Path.GetFileName(fileName)

                        ' Shows the current folder name, not its full path, in the status text.
                        SetStausText(_statusText, FNFolder, String.Empty)
                        ' Search reports record listed permissions through
                        ' ProcessFolderPermissions; all other reports record effective
                        ' permissions.
                        If Not IsSearchReport Then
                            GetFolderObjectEffectivePermission(StrServerName, fileName, lbhidesamperm)
                        Else
                            ProcessFolderPermissions(StrServerName, fileName, lbhidesamperm)
                        End If
                        If blnEnumSubFolder = True Then
                            ProcessDirectory(blnEnumSubFolder, fileName, StrServerName, lbhidesamperm)
                        End If
                    Else
                        Exit For
                    End If

                End If

                ' Errors are logged and cleared for each entry, so one unreadable folder does not
                ' stop its siblings from being processed.
                If Err.Number <> 0 Then
                    NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, BuiltInReportTitle, "ProcessDirectory")
                    Err.Clear()

                End If
            Next fileName


        End If

    End Sub


    ''' <summary>
    ''' Walks the tree in the same way as ProcessDirectory but reads audit entries for each
    ''' subdirectory; targetDirectory itself is again not reported.
    ''' </summary>
    Public Sub ProcessDirectoryForAudit(ByVal blnEnumSubFolder As Boolean, ByVal targetDirectory As String, ByVal StrServerName As String, ByVal lbhidesamperm As Boolean)
        On Error Resume Next
        'Process the subdirectories of the directory passed in and recurse into them when requested.


        Dim fileEntries As String() = Directory.GetDirectories(targetDirectory)
        If _cancelTextBox IsNot Nothing Then
            If Not String.IsNullOrEmpty(_cancelTextBox.Text.Trim()) Then
                _cancelRequested = True
                Exit Sub
            End If
        End If
        If fileEntries IsNot Nothing Then
            ' Process the list of directories found in the directory.
            Dim fileName As String
            For Each fileName In fileEntries
                If Not String.IsNullOrEmpty(fileName) Then
                    If _cancelRequested = False Then
                        Dim FNFolder As String = System.IO.Path.GetFileName(fileName)

                        SetStausText(_statusText, FNFolder, String.Empty)

                        ' Each subdirectory's audit data is read before its children are visited,
                        ' giving the same parent-first order as the permission walk.
                        GetFolderListedAuditPermissions(StrServerName, fileName, lbhidesamperm)


                        'Recurse into subdirectories of this directory.
                        If blnEnumSubFolder = True Then
                            ProcessDirectoryForAudit(blnEnumSubFolder, fileName, StrServerName, lbhidesamperm)
                        End If
                    Else
                        Exit For
                    End If

                End If

                If Err.Number <> 0 Then
                    NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, BuiltInReportTitle, "ProcessDirectoryForAudit")
                    Err.Clear()

                End If
            Next fileName


        End If

    End Sub

    ''' <summary>
    ''' Reports the files directly in targetDirectory first, then each subdirectory. When
    ''' blnEnumSubFolders is False it goes down one more level, reporting only the files of each
    ''' direct subdirectory. For example, a tree A\a.txt, A\B\b.txt, A\B\C\c.txt gives a.txt, B and
    ''' b.txt, but not C or c.txt.
    ''' </summary>
    Public Sub ProcessDirectoryWithFile(ByVal targetDirectory As String, ByVal StrServerName As String, ByVal lbhidesamperm As Boolean, ByVal blnEnumSubFolders As Boolean)
        ' Unlike ProcessDirectory, failed statements here are neither logged nor cleared; Resume
        ' Next just continues with the next statement.
        On Error Resume Next
        If Not String.IsNullOrEmpty(_cancelTextBox.Text.Trim()) Then
            _cancelRequested = True
            Exit Sub
        End If
        ' If listing the files fails, fileEntries stays Nothing and the walk continues with the
        ' subdirectories.
        Dim fileEntries As String() = Directory.GetFiles(targetDirectory)
        ' Process the list of files found in the directory.
        Dim fileName As String
        If fileEntries IsNot Nothing Then
            For Each fileName In fileEntries
                ' A cancel found while looping over files sets the flag; the remaining files are
                ' still iterated but are no longer reported.
                If Not String.IsNullOrEmpty(_cancelTextBox.Text.Trim()) Then
                    _cancelRequested = True
                End If
                If Not String.IsNullOrEmpty(fileName) Then
                    If _cancelRequested = False Then
                        Dim FNFolder As String = System.IO.Path.GetFileName(fileName)

                        SetStausText(_statusText, FNFolder, "")

                        ' Search reports use the listed-permission routine; all others use the
                        ' effective-permission routine.
                        If Not IsSearchReport Then
                            GetFileObjectEffectivePermission(StrServerName, fileName, lbhidesamperm)
                        Else
                            GetFileListedPermission(StrServerName, fileName, lbhidesamperm)
                        End If
                    End If

                End If

            Next fileName
        End If


        ' Subdirectories are listed after all files, so in each folder the files are reported
        ' before the subfolders.
        Dim fileEntriesDirectory As String() = Directory.GetDirectories(targetDirectory)
        Dim fileNameDirectory As String
        If fileEntriesDirectory IsNot Nothing Then
            For Each fileNameDirectory In fileEntriesDirectory
                If Not _cancelTextBox Is Nothing Then
                    If Not String.IsNullOrEmpty(_cancelTextBox.Text.Trim()) Then _cancelRequested = True
                End If
                If fileNameDirectory <> "" Then
                    If _cancelRequested = False Then
                        Dim FNFolder As String = System.IO.Path.GetFileName(fileNameDirectory)

                        SetStausText(_statusText, FNFolder, "")
                        If Not IsSearchReport Then
                            ' The subdirectory itself is passed to the same file permission
                            ' routine as the files, so folders and files appear together in the
                            ' file report.
                            GetFileObjectEffectivePermission(StrServerName, fileNameDirectory, lbhidesamperm)
                        Else
                            GetFileListedPermission(StrServerName, fileNameDirectory, lbhidesamperm)
                        End If
                        ' With recursion on, the nested call handles the subdirectory's files and
                        ' deeper folders; with it off, the Else branch reads that subdirectory's
                        ' files inline.
                        If blnEnumSubFolders = True Then
                            ProcessDirectoryWithFile(fileNameDirectory, StrServerName, lbhidesamperm, blnEnumSubFolders)
                        Else
                            ' A cancel seen here ends the whole call at once, skipping any
                            ' remaining subdirectories at this level.
                            If Not String.IsNullOrEmpty(_cancelTextBox.Text.Trim()) Then
                                _cancelRequested = True
                                Exit Sub
                            End If
                            Dim FileEntriesSubFolder As String() = Directory.GetFiles(fileNameDirectory)
                            ' Process the list of files found in the directory.
                            Dim SubFileName As String
                            If FileEntriesSubFolder IsNot Nothing Then
                                For Each SubFileName In FileEntriesSubFolder
                                    If Not String.IsNullOrEmpty(_cancelTextBox.Text.Trim()) Then
                                        _cancelRequested = True
                                    End If
                                    If Not String.IsNullOrEmpty(SubFileName) Then
                                        If _cancelRequested = False Then
                                            SetStausText(_statusText, System.IO.Path.GetFileName(SubFileName), "")
                                            If Not IsSearchReport Then
                                                GetFileObjectEffectivePermission(StrServerName, SubFileName, lbhidesamperm)
                                            Else
                                                GetFileListedPermission(StrServerName, SubFileName, lbhidesamperm)
                                            End If
                                        End If
                                    End If

                                Next SubFileName
                            End If

                        End If
                    End If
                End If

            Next fileNameDirectory
        End If


    End Sub


    ''' <summary>
    ''' Audit version of ProcessDirectoryWithFile, with the same order: files first, then each
    ''' subdirectory, going one level down for files when recursion is off. Every entry goes to
    ''' ReadFileAuditPermissions.
    ''' </summary>
    Public Sub ProcessDirectoryWithFileForAudit(ByVal targetDirectory As String, ByVal StrServerName As String, ByVal lbhidesamperm As Boolean, ByVal blnEnumSubfolders As Boolean)
        On Error Resume Next
        If Not String.IsNullOrEmpty(_cancelTextBox.Text.Trim()) Then
            _cancelRequested = True
            Exit Sub
        End If
        ' A failed listing leaves fileEntries as Nothing under Resume Next, so the file loop is
        ' skipped and the walk moves on to the subdirectories.
        Dim fileEntries As String() = Directory.GetFiles(targetDirectory)
        ' Process the list of files found in the directory.
        Dim fileName As String
        If fileEntries IsNot Nothing Then
            For Each fileName In fileEntries
                If Not String.IsNullOrEmpty(_cancelTextBox.Text.Trim()) Then
                    _cancelRequested = True
                End If
                If Not String.IsNullOrEmpty(fileName) Then
                    If _cancelRequested = False Then
                        Dim FNFolder As String = System.IO.Path.GetFileName(fileName)

                        SetStausText(_statusText, FNFolder, "")

                        ' The hide-identical flag is passed through unchanged to each audit read.
                        ReadFileAuditPermissions(StrServerName, fileName, lbhidesamperm)
                    End If

                End If

            Next fileName
        End If


        ' Subdirectories are handled after the files of this folder, and each one is audited
        ' before its contents.
        Dim fileEntriesDirectory As String() = Directory.GetDirectories(targetDirectory)
        Dim fileNameDirectory As String
        If fileEntriesDirectory IsNot Nothing Then
            For Each fileNameDirectory In fileEntriesDirectory
                If Not _cancelTextBox Is Nothing Then
                    If Not String.IsNullOrEmpty(_cancelTextBox.Text.Trim()) Then _cancelRequested = True
                End If
                If fileNameDirectory <> "" Then
                    If _cancelRequested = False Then
                        Dim FNFolder As String = System.IO.Path.GetFileName(fileNameDirectory)

                        SetStausText(_statusText, FNFolder, "")

                        ' The subdirectory path itself is audited with the same routine as the
                        ' files.
                        ReadFileAuditPermissions(StrServerName, fileNameDirectory, lbhidesamperm)

                        ' Recursion repeats the full audit for the subdirectory; otherwise only
                        ' that subdirectory's direct files are audited, in the Else branch.
                        If blnEnumSubfolders = True Then
                            ProcessDirectoryWithFileForAudit(fileNameDirectory, StrServerName, lbhidesamperm, blnEnumSubfolders)
                        Else
                            If Not String.IsNullOrEmpty(_cancelTextBox.Text.Trim()) Then
                                _cancelRequested = True
                                Exit Sub
                            End If
                            ' Only the direct files of the subdirectory are read here; its own
                            ' subfolders are not visited when recursion is off.
                            Dim FileEntriesSubFolder As String() = Directory.GetFiles(fileNameDirectory)
                            ' Process the list of files found in the directory.
                            Dim SubFileName As String
                            If FileEntriesSubFolder IsNot Nothing Then
                                For Each SubFileName In FileEntriesSubFolder
                                    If Not String.IsNullOrEmpty(_cancelTextBox.Text.Trim()) Then
                                        _cancelRequested = True
                                    End If
                                    If Not String.IsNullOrEmpty(SubFileName) Then
                                        If _cancelRequested = False Then
                                            SetStausText(_statusText, System.IO.Path.GetFileName(SubFileName), "")

                                            ReadFileAuditPermissions(StrServerName, SubFileName, lbhidesamperm)
                                        End If
                                    End If

                                Next SubFileName
                            End If

                        End If
                    End If
                End If

            Next fileNameDirectory
        End If


    End Sub

End Class
