' Runs batch permission operations over a list of share paths and carries the UI and option state
' those operations read. A caller fills SharedFolderList and the option properties, then calls one
' of the public batch methods. Each method walks the list, sends each entry to a directory or file
' helper depending on which kind of path exists, and reports progress through SetStausTextnew.
' Failures are not thrown to the caller: they set IsErrorFreeStatus to False, add a message to
' ErrorDescription and are logged through mGlob.WriteToLog.
Imports NTFSManagerCommon
Imports DynamicAccessControl
Imports System.Management.Automation
Imports System.Windows.Forms
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Text
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.DirectoryServices

Partial Public Class PermissionManager
    ''' <summary>
    ''' Source name passed to mGlob.WriteToLog in every log call below, so all entries from this
    ''' class can be filtered together.
    ''' </summary>
    Const LogSourceName As String = "DataCom-Permission Manager"
    ''' <summary>
    ''' Sentinel for "no item selected", kept apart from DefaultIndex (0), which is a valid first
    ''' position.
    ''' </summary>
    Private Const NoIndex As Integer = -1
    ''' <summary>
    ''' Zero result value, the same number the netapi32 share functions declared below return on
    ''' success.
    ''' </summary>
    Const NoError As Long = 0
    Const NoneFlag As Long = 0
    Const MaxRetryCount As Long = 5
    Const BufferSize As Long = 8
    Const CodeA As Long = 65
    Const CodeW As Long = 87
    Const CodeFive As Long = 53
    Const OpenBraceCode As Long = 123
    Const PipeCode As Long = 124
    Const RetryLimit As Long = 234
    Const ReportIdBase As Long = 2100
    Const ReportIdFolder As Long = 2102
    Const ReportIdFile As Long = 2106
    Const ReportIdShare As Long = 2114
    Const ReportIdAccount As Long = 2123
    Const ReportIdPolicy As Long = 2127
    Const ReportIdStatus As Long = 2138
    Const ReportIdFinal As Long = 2141
    Const DefaultIndex As Integer = 0
    ''' <summary>
    ''' Starts as Nothing; nothing in this part assigns it, so code that reads it must not rely on
    ''' it being set.
    ''' </summary>
    Private PermissionInfo As NTFSManagerCommon.PermissionManagerinfo
    Private Reports As New BuiltinReports
    ''' <summary>
    ''' Declared WithEvents, so any Handles clauses on objProcessingDlg follow whichever dialog
    ''' instance is assigned to this field; assigning Nothing detaches them.
    ''' </summary>
    Private WithEvents objProcessingDlg As StatusDialogManager
    ''' <summary>
    ''' Public and created up front, so callers can read or fill it without a null check.
    ''' </summary>
    Public ShareDescentdetails As New shareDescendentscollections
    Private _accessControl As New GetDAC
    Private _isLocalDrive As Boolean = False
    ''' <summary>
    ''' Operation-state flags; none of them are changed by the methods in this part.
    ''' </summary>
    Private _isProcessing As Boolean = False
    Private _isCancelled As Boolean = False
    Private _isCopying As Boolean = False
    Private _isRevoking As Boolean = False
    Private _applyImmediate As Boolean = False
    Private _changesMade As Boolean = False
    Private _isApplying As Boolean = False
    Private _inheritanceEnabled As Boolean = False
    Private _searchReportName As String = String.Empty
    Private _applyTo As String = String.Empty
    ''' <summary>
    ''' Input list for every public batch method; each entry may be a folder or a file path, and the
    ''' methods check which at run time.
    ''' </summary>
    Private _sharedFolderList As New List(Of String)
    ''' <summary>
    ''' Stored as Integer but exposed through the String property SharedFolderCounter below.
    ''' </summary>
    Private _sharedFolderCounter As Integer
    Private _selectedAccountName As String
    Private _selectedAccountSid As SecurityIdentifier
    Private _sharedFolder As String
    Private _fileRights As FileSystemRights
    Private _selectedAccounts As New List(Of String)
    Private _selectedAceTypes As String = String.Empty
    Private _policyName As String = String.Empty
    Private _policySid As String = String.Empty
    Private _accountsView As ListView
    Private _selectedAceView As ListView
    Private _applyOnToView As ListView
    Private _sidView As ListView = Nothing
    Private _copyPermissionView As ListView = Nothing
    Private _flagsListView As ListView = Nothing
    Private _applyPermissions As New List(Of String)
    Private _selectedAceTypeList As New List(Of String)
    Private _checkedCount As New List(Of String)
    Private _isGrantActive As Boolean
    Private _isCopyActive As Boolean
    Private _rightsView As ListView

    Private _itemIndex, _itemCount As Integer
    Private _directorySecurity As DirectorySecurity
    Private _inheritedDirectorySecurity As DirectorySecurity
    Private _directoryInfo As DirectoryInfo
    Private _fileSecurity As FileSecurity
    Private _fileInfo As FileInfo
    Private _currentAccessRule As FileSystemAccessRule
    Private _accessControlType As System.Security.AccessControl.AccessControlType
    Private _inheritanceFlags As System.Security.AccessControl.InheritanceFlags
    Private _propagationFlags As System.Security.AccessControl.PropagationFlags
    Private _rights As FileSystemRights
    Private _copiedAccessRule As FileSystemAccessRule
    Private _currentStatusText As String = String.Empty
    Private _currentPath As String = String.Empty
    Private _serverName As String
    Private _accountName As String
    Private _targetSid As SecurityIdentifier
    Private _identityReference As IdentityReference
    Private _previousAccount As String
    Private _pendingResult As Object = Nothing
    Private _accountSid As String
    Private _shareName As String
    Private _reportBuilder As New System.Text.StringBuilder
    Private _basicPermissions As New List(Of String)
    Private _advancedPermissions As New List(Of String)
    ''' <summary>
    ''' Dim at class level is Private in VB; the value is a string, not a Boolean, and is exposed
    ''' unchanged through IsInteractive.
    ''' </summary>
    Dim _isInteractive As String = String.Empty
    Private _currentPath2 As String = String.Empty


    ''' <summary>
    ''' Separator available for joining list values into one text value.
    ''' </summary>
    Private _listSeparator As String = ","

    ''' <summary>
    ''' FileSystemRights is a flags enum, so each of these fields can hold several rights combined
    ''' with Or.
    ''' </summary>
    Private _allowPermissions As FileSystemRights
    Private _denyPermissions As FileSystemRights
    ''' <summary>
    ''' Raw Short values, not the InheritanceFlags or PropagationFlags enums; they have to be
    ''' converted before use in an access rule.
    ''' </summary>
    Private _inheritanceFlag As Short
    Private _propagationFlag As Short

    ''' <summary>
    ''' Not created here, unlike most lists; both stay Nothing until a caller assigns them.
    ''' </summary>
    Private _selectedIndexes As List(Of Integer)
    Private _selectedAccountIndex As Dictionary(Of Integer, String)
    'variables for referring the orginal textbox reference
    Private _reportTextBox As RichTextBox
    ''' <summary>
    ''' Unlike the boxes below, this one is not created here and stays Nothing until assigned.
    ''' </summary>
    Private _statusTextBox As RichTextBox
    ''' <summary>
    ''' Created with New so writes to these boxes never fail on Nothing; output only reaches the
    ''' screen once a caller assigns a real box through the matching property.
    ''' </summary>
    Private _currentFolderBox As New RichTextBox
    Private _folderProcessingTextBox As New RichTextBox
    Private _processingTaskTextBox As New RichTextBox
    ''' <summary>
    ''' Set by each batch loop before its status call, so status text and any code running after it
    ''' see the path being worked on.
    ''' </summary>
    Private _currentFolder As String
    ''' <summary>
    ''' Declared as Object, while the MainWindowHandle property is Integer; the setter boxes the
    ''' number and the getter converts it back, and an unset field reads as 0.
    ''' </summary>
    Private _mainWindowHandle As Object
    Private _shareCollection As ShareCollection
    Private _includeLevels As Boolean = False
    Private _applyOnNLevel As Boolean = False
    Private _applyUpToNLevel As Boolean = False
    Private _applyAfterNLevel As Boolean = False
    Private _subfolderLevel As Integer = 0
    Private _searchStartString As String = String.Empty
    Private _searchEndString As String = String.Empty
    ''' <summary>
    ''' Keyed by Integer with ShareEnumType values; returned as the same instance by
    ''' selectedACEEntry, so a caller's changes to the dictionary show up here too.
    ''' </summary>
    Private _selectedAceEntries As New Dictionary(Of Integer, ShareEnumType)

    ''' <summary>
    ''' Only ever set to False in this part; a caller has to set it to True before a run, or it
    ''' keeps the result of earlier runs.
    ''' </summary>
    Private _isErrorFree As Boolean
    ''' <summary>
    ''' Collected failure messages; most paths check Contains first, so a missing path is listed
    ''' once even if it appears several times in SharedFolderList.
    ''' </summary>
    Private _errorDescriptions As New List(Of String)
    ''' <summary>
    ''' Plain stored value; no range check is made, so zero or a negative level is kept exactly as
    ''' given.
    ''' </summary>
    Public Property Subfolderlevel As Integer
        Get
            Return _subfolderLevel
        End Get
        Set(ByVal value As Integer)
            _subfolderLevel = value
        End Set
    End Property
    Public Property IncludeLevels As Boolean
        Get
            Return _includeLevels
        End Get
        Set(ByVal value As Boolean)
            _includeLevels = value
        End Set
    End Property
    Public Property ApplyonNlevel As Boolean
        Get
            Return _applyOnNLevel
        End Get
        Set(ByVal value As Boolean)
            _applyOnNLevel = value
        End Set
    End Property
    Public Property ApplyUptoNlevel As Boolean
        Get
            Return _applyUpToNLevel
        End Get
        Set(ByVal value As Boolean)
            _applyUpToNLevel = value
        End Set
    End Property
    Public Property ApplyafterNlevel As Boolean
        Get
            Return _applyAfterNLevel
        End Get
        Set(ByVal value As Boolean)
            _applyAfterNLevel = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as given, including empty strings; nothing here trims or validates them.
    ''' </summary>
    Public Property SearchStartString As String
        Get
            Return _searchStartString
        End Get
        Set(ByVal value As String)
            _searchStartString = value
        End Set
    End Property

    Public Property SearchEndString As String
        Get
            Return _searchEndString
        End Get
        Set(ByVal value As String)
            _searchEndString = value
        End Set
    End Property

    ''' <summary>
    ''' The ORG properties swap the default RichTextBox for a caller's own box; setting Nothing here
    ''' would make later writes to it fail.
    ''' </summary>
    Public Property PermissionReportFolderProcessingTexboxORG As RichTextBox
        Get
            Return _folderProcessingTextBox
        End Get
        Set(ByVal value As RichTextBox)
            _folderProcessingTextBox = value
        End Set
    End Property

    Public Property PolicyName As String
        Get
            Return _policyName
        End Get
        Set(ByVal value As String)
            _policyName = value
        End Set
    End Property
    Public Property PolicySid As String
        Get
            Return _policySid
        End Get
        Set(ByVal value As String)
            _policySid = value
        End Set
    End Property
    Public Property PermissionReportFolderTexboxORG As RichTextBox
        Get
            Return _currentFolderBox
        End Get
        Set(ByVal value As RichTextBox)
            _currentFolderBox = value
        End Set
    End Property

    Public Property PermissionReportProcessingTaskName As RichTextBox
        Get
            Return _processingTaskTextBox
        End Get
        Set(ByVal value As RichTextBox)
            _processingTaskTextBox = value
        End Set
    End Property
    ''' <summary>
    ''' Integer view of the Object field; a value stored as another type is converted on read under
    ''' VB's late conversion rules.
    ''' </summary>
    Public Property MainWindowHandle As Integer
        Get
            Return _mainWindowHandle
        End Get
        Set(ByVal value As Integer)
            _mainWindowHandle = value
        End Set
    End Property
    ''' <summary>
    ''' Replacing the dictionary swaps the whole instance, so earlier references held by callers no
    ''' longer track this class.
    ''' </summary>
    Public Property selectedACEEntry As Dictionary(Of Integer, ShareEnumType)
        Get
            Return _selectedAceEntries
        End Get
        Set(ByVal value As Dictionary(Of Integer, ShareEnumType))
            _selectedAceEntries = value
        End Set
    End Property
    Public Property IslocalDrive As Boolean
        Get
            Return _isLocalDrive
        End Get
        Set(ByVal value As Boolean)
            _isLocalDrive = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the live list, not a copy, so callers can add to or clear it directly.
    ''' </summary>
    Public Property CheckedCount As List(Of String)
        Get
            Return _checkedCount
        End Get
        Set(ByVal value As List(Of String))
            _checkedCount = value
        End Set
    End Property
    Public Property IsGrantActive() As Boolean
        Get
            Return _isGrantActive
        End Get
        Set(ByVal value As Boolean)
            _isGrantActive = value
        End Set
    End Property
    Public Property IsCopyActive() As Boolean
        Get
            Return _isCopyActive
        End Get
        Set(ByVal value As Boolean)
            _isCopyActive = value
        End Set
    End Property
    Public Property CopyPermission() As ListView
        Get
            Return _copyPermissionView
        End Get
        Set(ByVal value As ListView)
            _copyPermissionView = value
        End Set
    End Property
    Public Property FlagsList() As ListView
        Get
            Return _flagsListView
        End Get
        Set(ByVal value As ListView)
            _flagsListView = value
        End Set
    End Property
    ''' <summary>
    ''' The ListView properties all start as Nothing, except the ones the caller assigns, and must
    ''' be set before any code reads them.
    ''' </summary>
    Public Property SID() As ListView
        Get
            Return _sidView
        End Get
        Set(ByVal value As ListView)
            _sidView = value
        End Set
    End Property
    Public Property ApplyImmediate() As Boolean
        Get
            Return _applyImmediate
        End Get
        Set(ByVal value As Boolean)
            _applyImmediate = value
        End Set
    End Property
    Public Property SelectedACE() As ListView
        Get
            Return _selectedAceView
        End Get
        Set(ByVal value As ListView)
            _selectedAceView = value
        End Set
    End Property
    Public Property ApplyOnTo() As ListView
        Get
            Return _applyOnToView
        End Get
        Set(ByVal value As ListView)
            _applyOnToView = value
        End Set
    End Property
    Public Property Rights() As ListView
        Get
            Return _rightsView
        End Get
        Set(ByVal value As ListView)
            _rightsView = value
        End Set
    End Property
    Public Property SharedFolder() As String
        Get
            Return _sharedFolder
        End Get
        Set(ByVal value As String)
            _sharedFolder = value
        End Set
    End Property
    Public Property SelectedAccountname() As String
        Get
            Return _selectedAccountName
        End Get
        Set(ByVal value As String)
            _selectedAccountName = value
        End Set
    End Property
    Public Property SelectedAccountSid() As SecurityIdentifier
        Get
            Return _selectedAccountSid
        End Get
        Set(ByVal value As SecurityIdentifier)
            _selectedAccountSid = value
        End Set
    End Property
    ''' <summary>
    ''' Setting Nothing here makes the next batch method fail on For Each; that exception is caught
    ''' and recorded like any other failure.
    ''' </summary>
    Public Property SharedFolderList() As List(Of String)
        Get
            Return _sharedFolderList
        End Get
        Set(ByVal value As List(Of String))
            _sharedFolderList = value
        End Set
    End Property
    ''' <summary>
    ''' Reads the Integer as text; the setter converts the string back, so a non-numeric value such
    ''' as "abc" throws InvalidCastException.
    ''' </summary>
    Public Property SharedFolderCounter() As String
        Get
            Return _sharedFolderCounter
        End Get
        Set(ByVal value As String)
            _sharedFolderCounter = value
        End Set
    End Property
    Public Property SelectedApplyonto() As String
        Get
            Return _applyTo
        End Get
        Set(ByVal value As String)
            _applyTo = value
        End Set
    End Property
    ''' <summary>
    ''' SelectedAceTypes holds one string, while SelectedAceTypelist holds a separate list; setting
    ''' one does not update the other.
    ''' </summary>
    Public Property SelectedAceTypes() As String
        Get
            Return _selectedAceTypes
        End Get
        Set(ByVal value As String)
            _selectedAceTypes = value
        End Set
    End Property
    Public Property SearchReportName() As String
        Get
            Return _searchReportName
        End Get
        Set(ByVal value As String)
            _searchReportName = value
        End Set
    End Property
    Public Property SelectedAccounts() As List(Of String)
        Get
            Return _selectedAccounts
        End Get
        Set(ByVal value As List(Of String))
            _selectedAccounts = value
        End Set
    End Property
    Public Property Accounts() As ListView
        Get
            Return _accountsView
        End Get
        Set(ByVal value As ListView)
            _accountsView = value
        End Set
    End Property
    Public Property ApplyPermissions() As List(Of String)
        Get
            Return _applyPermissions
        End Get
        Set(ByVal value As List(Of String))
            _applyPermissions = value
        End Set
    End Property
    Public Property SelectedAceTypelist() As List(Of String)
        Get
            Return _selectedAceTypeList
        End Get
        Set(ByVal value As List(Of String))
            _selectedAceTypeList = value
        End Set
    End Property
    Public Property IsInteractive As String
        Get
            Return _isInteractive
        End Get
        Set(ByVal value As String)
            _isInteractive = value
        End Set
    End Property
    ''' <summary>
    ''' Allow and deny rights are kept apart so one rule set can carry both kinds of access control
    ''' type.
    ''' </summary>
    Public Property Allowpermissions As FileSystemRights
        Get
            Return _allowPermissions
        End Get
        Set(ByVal value As FileSystemRights)
            _allowPermissions = value
        End Set
    End Property
    Public Property Denypermissions As FileSystemRights
        Get
            Return _denyPermissions
        End Get
        Set(ByVal value As FileSystemRights)
            _denyPermissions = value
        End Set
    End Property
    ''' <summary>
    ''' Short values set here are stored without a check that they form a valid flags combination.
    ''' </summary>
    Public Property Inheritenceflag As Short
        Get
            Return _inheritanceFlag
        End Get
        Set(ByVal value As Short)
            _inheritanceFlag = value
        End Set
    End Property
    Public Property Propagationflag As Short
        Get
            Return _propagationFlag
        End Get
        Set(ByVal value As Short)
            _propagationFlag = value
        End Set
    End Property
    ''' <summary>
    ''' Returns Nothing until assigned, as the field is never created here.
    ''' </summary>
    Public Property lstSelectedIndex As List(Of Integer)
        Get
            Return _selectedIndexes
        End Get
        Set(ByVal value As List(Of Integer))
            _selectedIndexes = value
        End Set
    End Property
    Public Property SelectedAccountIndex As Dictionary(Of Integer, String)
        Get
            Return _selectedAccountIndex
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            _selectedAccountIndex = value
        End Set
    End Property
    ''' <summary>
    ''' Read after a batch method returns to learn whether any item failed; the detail is in
    ''' ErrorDescription.
    ''' </summary>
    Public Property IsErrorFreeStatus As Boolean
        Get
            Return _isErrorFree
        End Get
        Set(ByVal value As Boolean)
            _isErrorFree = value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the live list, so a caller should clear it between runs if it wants only
    ''' the messages from the latest one.
    ''' </summary>
    Public Property ErrorDescription As List(Of String)
        Get
            Return _errorDescriptions
        End Get
        Set(ByVal value As List(Of String))
            _errorDescriptions = value
        End Set
    End Property
    ''' <summary>
    ''' Named SourceFolder outside the class but backed by _currentPath.
    ''' </summary>
    Public Property SourceFolder() As String
        Get
            Return _currentPath
        End Get
        Set(ByVal value As String)
            _currentPath = value
        End Set
    End Property
    ''' <summary>
    ''' Auto-implemented, so it has its own hidden field and starts at 0.
    ''' </summary>
    Public Property selectedinheritanceoption As Integer

    ''' <summary>
    ''' On success Windows allocates the string that ptrSid points to, and the caller must free it
    ''' with LocalFree.
    ''' </summary>
    Public Declare Auto Function ConvertSidToStringSid Lib "advapi32.dll" (ByVal pSID As IntPtr, ByRef ptrSid As IntPtr) As Boolean

    ''' <summary>
    ''' Usually called twice: first with a zero size so Windows writes the needed sizes into cbSid
    ''' and cbReferencedDomainName, then again with buffers of that size.
    ''' </summary>
    Private Declare Auto Function LookupAccountName Lib "advapi32.dll" (ByVal lpSystemName As String, ByVal lpAccountName As String,
                                              ByVal Sid As IntPtr, ByRef cbSid As Integer,
                                              ByVal ReferencedDomainName As String,
                                              ByRef cbReferencedDomainName As Integer,
                                              ByRef peUse As Integer) As Boolean

    ''' <summary>
    ''' Ansi entry point, so account and domain names come back in the system ANSI code page, not as
    ''' Unicode.
    ''' </summary>
    Public Declare Ansi Function LookupAccountSid Lib "advapi32.dll" Alias "LookupAccountSidA" (ByVal systemName As String,
       ByVal psid() As Byte, ByVal accountName As String,
       ByRef cbAccount As Integer, ByVal domainName As String,
       ByRef cbDomainName As Integer, ByRef use As Integer) As Boolean

    ''' <summary>
    ''' Frees the buffers that NetShareEnum and NetShareGetInfo allocate; each BufPtr they return
    ''' must be released here once read.
    ''' </summary>
    Private Declare Unicode Function NetApiBufferFree Lib "netapi32.dll" (ByVal buffer As System.IntPtr) As Long

    ''' <summary>
    ''' Returns an error code rather than throwing; entriesread and totalentries can differ when the
    ''' buffer holds only part of the list, and resume_handle carries the position for the next
    ''' call.
    ''' </summary>
    Public Declare Unicode Function NetShareEnum Lib "netapi32.dll" (ByVal ServerName As String, ByVal level As Int32, ByRef BufPtr As System.IntPtr, ByVal prefmaxbufferlen As Int32, ByRef entriesread As Int32, ByRef totalentries As Int32, ByRef resume_handle As Int32) As Int32

    ''' <summary>
    ''' Fills BufPtr with a structure whose layout depends on Level; the pointer must be freed with
    ''' NetApiBufferFree.
    ''' </summary>
    Public Declare Unicode Function NetShareGetInfo Lib "netapi32.dll" (ByVal ServerName As String, ByVal ShareName As String, ByVal Level As Int32, ByRef BufPtr As System.IntPtr) As Int32

#Region "Public Method"
    ''' <summary>
    ''' Merges the new permissions into each listed path's existing permissions. Each path is
    ''' checked as a directory first and then as a file; the True argument is passed to both
    ''' helpers. A path that is neither is recorded as "&lt;path&gt; not found", and the loop
    ''' continues.
    ''' </summary>
    Public Sub ApplyPermissiontoshare()
        Try
            For Each folder As String In SharedFolderList
                _currentFolder = folder
                SetStausTextnew(_currentFolder, "", "Applying new permissions to the share's existing permissions...", "")
                ' Directory.Exists returns False for files and File.Exists returns False for
                ' folders, so at most one branch matches; both also return False when the path
                ' cannot be reached, which ends up in the not-found branch.
                If System.IO.Directory.Exists(folder) Then
                    Me.ApplynewPermissiontoDirectory(folder, True)
                ElseIf System.IO.File.Exists(folder) Then
                    ApplyNewFilePermissions(folder, True)
                Else
                    Me.IsErrorFreeStatus = False
                    If Me.ErrorDescription.Contains(folder & " not found") = False Then
                        Me.ErrorDescription.Add(folder & " not found")
                    End If
                    ' Err.Number is passed as it stands at this point; no exception was raised on
                    ' this branch.
                    mGlob.WriteToLog(Err.Number, folder & " not found", LogSourceName, "ApplyPermissiontoshare")
                End If
            Next
        Catch ex As Exception
            ' Inside a Catch, VB loads the Err object from ex, so Err.Description holds the
            ' exception message; one exception ends the whole loop, leaving later paths
            ' unprocessed.
            Me.IsErrorFreeStatus = False
            If Me.ErrorDescription.Contains(Err.Description) = False Then
                Me.ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, LogSourceName, "ApplyPermissiontoshare")
        End Try
    End Sub

    ''' <summary>
    ''' Same dispatch as ApplyPermissiontoshare, but the helpers replace the existing account
    ''' permissions instead of merging with them.
    ''' </summary>
    Public Sub ResetExistpermission()
        Try
            For Each shareLoc As String In SharedFolderList
                _currentFolder = shareLoc
                SetStausTextnew(_currentFolder, "", " Replacing existing account permissions with the new permissions...", "")
                If System.IO.Directory.Exists(shareLoc) = True Then
                    ResetDirectoryPermissions(shareLoc)
                ElseIf System.IO.File.Exists(shareLoc) = True Then
                    ResetFilePermissions(shareLoc)
                Else
                    Me.IsErrorFreeStatus = False
                    If Me.ErrorDescription.Contains(shareLoc & " not found") = False Then
                        Me.ErrorDescription.Add(shareLoc & " not found")
                    End If
                    mGlob.WriteToLog(Err.Number, shareLoc & " not found", LogSourceName, "ResetExistPermission")
                End If
            Next
        Catch ex As Exception
            Me.IsErrorFreeStatus = False
            If Me.ErrorDescription.Contains(Err.Description) = False Then
                Me.ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, LogSourceName, "ResetExistPermission")
        End Try
    End Sub

    ''' <summary>
    ''' Removes accounts from each path and, for directories, from its subdirectories. Unlike the
    ''' other batch methods, it does not set _currentFolder or call SetStausTextnew before each
    ''' entry, and its not-found branch adds the message without the Contains check.
    ''' </summary>
    Public Sub RemoveExplicitPermissionfromSubNodeNew()
        Try
            For Each share As String In SharedFolderList
                If System.IO.Directory.Exists(share) = True Then
                    RemoveAllDirectoryAccountsWithSubDirs(share)
                ElseIf System.IO.File.Exists(share) = True Then
                    RemoveFileAccountsWithoutPermissionSelection(share)
                Else
                    Me.IsErrorFreeStatus = False
                    Me.ErrorDescription.Add(share & " not found")
                    mGlob.WriteToLog(Err.Number, share & " not found", LogSourceName, "RemoveallAccountswithoutPermissionSelection")
                End If
            Next
        Catch ex As Exception
            Me.IsErrorFreeStatus = False
            If Me.ErrorDescription.Contains(Err.Description) = False Then
                Me.ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, LogSourceName, "RemoveallAccountswithoutPermissionSelection")
        End Try
    End Sub

    ''' <summary>
    ''' Removes explicit entries from each listed folder or file; the message and logging pattern
    ''' match the other batch methods.
    ''' </summary>
    Public Sub RemoveAllExplicitPermission()
        Try
            For Each shareLoc As String In SharedFolderList
                _currentFolder = shareLoc
                SetStausTextnew(_currentFolder, "", "Removing all existing explicit permissions...", "")
                If System.IO.Directory.Exists(shareLoc) = True Then
                    RemoveExplicitAccountsFromDirectory(shareLoc)
                ElseIf System.IO.File.Exists(shareLoc) = True Then
                    RemoveExplicitAccountsFromFile(shareLoc)
                Else
                    Me.IsErrorFreeStatus = False
                    If Me.ErrorDescription.Contains(shareLoc & " not found") = False Then
                        Me.ErrorDescription.Add(shareLoc & " not found")
                    End If
                    mGlob.WriteToLog(Err.Number, shareLoc & " not found", LogSourceName, "RemoveAllExplicitPermission")
                End If
            Next
        Catch ex As Exception
            Me.IsErrorFreeStatus = False
            If Me.ErrorDescription.Contains(Err.Description) = False Then
                Me.ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, LogSourceName, "RemoveAllExplicitPermission")
        End Try
    End Sub

    ''' <summary>
    ''' Revokes the named central access policy from the sub-folders of each listed directory. File
    ''' entries are skipped with Continue For and are not counted as errors; only paths that are
    ''' neither a folder nor a file are recorded.
    ''' </summary>
    Public Sub RevokingSpecifiedCAPfromSubNode(ByVal policyname As String)
        Try
            For Each shareLoc As String In SharedFolderList
                _currentFolder = shareLoc
                SetStausTextnew(_currentFolder, "", "Revoking central access policy from the sub-folders...", "")
                If System.IO.Directory.Exists(shareLoc) = True Then
                    RevokeSpecifiedCapFromShareFolders(shareLoc, policyname)
                ElseIf System.IO.File.Exists(shareLoc) = True Then
                    ' A file has no sub-folders, so the entry is skipped without touching
                    ' IsErrorFreeStatus.
                    Continue For
                Else
                    Me.IsErrorFreeStatus = False
                    If Me.ErrorDescription.Contains(shareLoc & " not found") = False Then
                        Me.ErrorDescription.Add(shareLoc & " not found")
                    End If
                    mGlob.WriteToLog(Err.Number, shareLoc & " not found", LogSourceName, "RemovingSpecifiedCAPfromSubNode")
                End If
            Next
        Catch ex As Exception
            Me.IsErrorFreeStatus = False
            If Me.ErrorDescription.Contains(Err.Description) = False Then
                Me.ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, LogSourceName, "RemovingSpecifiedCAPfromSubNode")
        End Try
    End Sub

    ''' <summary>
    ''' Same as RevokingSpecifiedCAPfromSubNode, but works on the files below each listed directory;
    ''' a listed file path is skipped rather than handled directly.
    ''' </summary>
    Public Sub RevokingSpecifiedCAPfromSubFiles(ByVal policyname As String)
        Try
            For Each shareLoc As String In SharedFolderList
                _currentFolder = shareLoc
                SetStausTextnew(_currentFolder, "", "Revoking central access policy from files...", "")
                If System.IO.Directory.Exists(shareLoc) = True Then
                    RevokeSpecifiedCapFromFiles(shareLoc, policyname)
                ElseIf System.IO.File.Exists(shareLoc) = True Then
                    Continue For
                Else
                    Me.IsErrorFreeStatus = False
                    If Me.ErrorDescription.Contains(shareLoc & " not found") = False Then
                        Me.ErrorDescription.Add(shareLoc & " not found")
                    End If
                    mGlob.WriteToLog(Err.Number, shareLoc & " not found", LogSourceName, "RemovingSpecifiedCAPfromSubFiles")
                End If
            Next
        Catch ex As Exception
            Me.IsErrorFreeStatus = False
            If Me.ErrorDescription.Contains(Err.Description) = False Then
                Me.ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, LogSourceName, "RemovingSpecifiedCAPfromSubFiles")
        End Try
    End Sub

    ''' <summary>
    ''' Works like RevokingSpecifiedCAPfromSubNode without a policy name, so the helper is not given
    ''' one particular policy to revoke.
    ''' </summary>
    Public Sub RevokingCAPfromSubNode()
        Try
            For Each shareLoc As String In SharedFolderList
                _currentFolder = shareLoc
                SetStausTextnew(_currentFolder, "", "Revoking central access policy from the sub-folders...", "")
                If System.IO.Directory.Exists(shareLoc) = True Then
                    RevokeCapFromShareFolders(shareLoc)
                ElseIf System.IO.File.Exists(shareLoc) = True Then
                    Continue For
                Else
                    Me.IsErrorFreeStatus = False
                    If Me.ErrorDescription.Contains(shareLoc & " not found") = False Then
                        Me.ErrorDescription.Add(shareLoc & " not found")
                    End If
                    mGlob.WriteToLog(Err.Number, shareLoc & " not found", LogSourceName, "RemovingCAPfromSubNode")
                End If
            Next
        Catch ex As Exception
            Me.IsErrorFreeStatus = False
            If Me.ErrorDescription.Contains(Err.Description) = False Then
                Me.ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, LogSourceName, "RemovingCAPfromSubNode")
        End Try
    End Sub

    ''' <summary>
    ''' Counterpart of RevokingCAPfromSubNode for the files below each listed directory; listed file
    ''' paths are skipped, and missing paths are recorded once each.
    ''' </summary>
    Public Sub RevokingCAPfromSubFiles()
        Try
            For Each shareLoc As String In SharedFolderList
                _currentFolder = shareLoc
                SetStausTextnew(_currentFolder, "", "Revoking central access policy from files...", "")
                If System.IO.Directory.Exists(shareLoc) = True Then
                    RevokeCapFromFilesRecursive(shareLoc)
                ElseIf System.IO.File.Exists(shareLoc) = True Then
                    Continue For
                Else
                    Me.IsErrorFreeStatus = False
                    If Me.ErrorDescription.Contains(shareLoc & " not found") = False Then
                        Me.ErrorDescription.Add(shareLoc & " not found")
                    End If
                    mGlob.WriteToLog(Err.Number, shareLoc & " not found", LogSourceName, "RemovingCAPfromSubFiles")
                End If
            Next
        Catch ex As Exception
            Me.IsErrorFreeStatus = False
            If Me.ErrorDescription.Contains(Err.Description) = False Then
                Me.ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, LogSourceName, "RemovingCAPfromSubFiles")
        End Try
    End Sub
#End Region
End Class
