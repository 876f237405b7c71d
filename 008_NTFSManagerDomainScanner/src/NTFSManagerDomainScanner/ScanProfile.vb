Imports System.DirectoryServices
Imports NTFSManagerCommon
Imports ShareSelection
Imports Pelvera.Windows.Application
Imports Pelvera.NTFSManager.Analyser


Namespace NTFSManagerDomainScanner
    ''' <summary>
    ''' This is the interface for Scan Profile management. There will be only one ScanProfile object that's valid in
    ''' any single instance of the application that holds a reference to this class.
    ''' </summary>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ProgIdAttribute("ScanProfile_NET.ScanProfile")> _
    Public Class ScanProfile
        'Private Members
        Private Const dBProfilesFileName As String = "SavedProfiles.dat"
        ''' <summary>
        ''' CLASS_NAME is passed as the Source argument of every Err.Raise in this class, so a
        ''' caller can tell that an error came from ScanProfile.
        ''' </summary>
        Private Const CLASS_NAME As String = "ScanProfile"
        Private Const MAX_INPUTBUFFER_SZ As Short = 255
        ''' <summary>
        ''' The ERR_MSG_ constants are the Description texts paired with ScanProfileErrorConstants
        ''' in Err.Raise. Messages that name a particular profile or domain are built inline
        ''' instead, with the name wrapped by Quotes.
        ''' </summary>
        Private Const ERR_MSG_NOINIT As String = "Initialize has not been called."
        Private Const ERR_MSG_INVALIDLOGFILE As String = "An invalid log file pathname was passed."
        Private Const ERR_MSG_INVALIDAPPNAME As String = "An invalid app pathname was passed."
        Private Const ERR_MSG_CREATEDBFAILED As String = "Unable to create profile database."
        Private Const ERR_MSG_INVALIDPROFILENAME As String = "An invalid profile name was passed."
        Private Const ERR_MSG_INVALIDDISPOSITION As String = "Invalid disposition value."
        Private Const ERR_MSG_INVALIDPROFILE As String = "Invalid Profile Type."
        Private Const ERR_MSG_INVALIDCOMPLIST As String = "Invalid argument. Expected computer list."
        Private Const ERR_MSG_INVALIDFILENAME As String = "Invalid input. Expected file name."
        Private Const ERR_MSG_SAVEPROFILEFAILED As String = "Unable to save profile details."
        Private Const ERR_MSG_IMPORTFAILED As String = "Unable to import computer list. The file is either invalid or does not contain valid entries."
        Private Const ERR_MSG_NODOMAINNAME As String = "Invalid domain name."
        Private Const ERR_MSG_INVALIDOSVERSION As String = "The Windows version mask is invalid."
        Private Const ERR_MSG_PROFILETYPEIMMUTABLE As String = "Profile type cannot be modified in edit operation."
        Private Const ERR_MSG_INVALIDOSVERSIONMASK As String = "An invalid OS version mask value was passed."
        Private Const ERR_MSG_INVALIDDOMAINLIST As String = "An invalid domain list was passed."

        Public Const DB_NAME_ENUMERATION_DATABASE As String = "NTFSManagerMain.lst"
        Public Const MAIN_DB As String = "MainDB"
        Public Const CONNECTED As String = "Connected"


        ''' <summary>
        ''' Holds whatever was passed as AppPath. IsInitialized only checks that it is non-empty.
        ''' The profile store paths built in this class come from
        ''' mGlob.CurrentPath(dBProfilesFileName, True) or from the machine-named SQL database, not
        ''' from this value.
        ''' </summary>
        Private ProfilesDatabaseName As String
        ''' <summary>
        ''' Set through ErrorLogFileName. Every ErrorHandler in this class writes to this log only
        ''' when it is non-empty, and IsInitialized also requires it to be set.
        ''' </summary>
        Private pErrorLogFileName As String
        ''' <summary>
        ''' Backs ProductVersionNumber. SaveProfileInDB receives it as strVersion and writes it into
        ''' the Version column of each newly created profile header row.
        ''' </summary>
        Private HostDatabaseName As String

        ''' <summary>
        ''' pSelectedProfile, pProfileType, pProfileOSVersion and pIsProfileDirty describe the
        ''' profile chosen in the last dialog. SetProfileState writes them, and ShowProfileMgrDialog
        ''' and InvokeDialog copy them into the ProfileInfo returned to the caller.
        ''' </summary>
        Private pSelectedProfile As String
        Private pProfileType As ScanProfileTypeEnum

        Private pProfileOSVersion As Integer        'OS version mask that is stored in the profile
        Private pIsProfileDirty As Boolean          'Indicates if the profile is altered/dirty. Applies only in the edit mode.
        ''' <summary>
        ''' Only ScanProfileFlagsEnum values get in here through Flags. The value is passed on to
        ''' both dialog forms.
        ''' </summary>
        Private pInvokeFlags As Integer
        ''' <summary>
        ''' Reset to Cancel at the start of every dialog call. It stays Cancel unless something sets
        ''' DialogResult while the form is open.
        ''' </summary>
        Private pResultCode As ScanProfileDialogResultEnum
        Private pDialogStyle As ScanProfileDialogStyleEnum
        ''' <summary>
        ''' True only while one of the modal forms is shown. Exposed as IsDialogActive.
        ''' </summary>
        Private pInvokeInProgress As Boolean

        Private pConsoleMode As Integer

        Private pDBConnection As String

        Public iEnumerationMode As Integer = 0

        Private pHostMode As Integer = 0
        Private prepAuditSummary As String = String.Empty
        Private pComputerList As String = String.Empty
        Private pTotalRecs As Integer = 0
        Private pPercentComplete As String = String.Empty
        ''' <summary>
        ''' Both tables are created empty with the instance. ConnectionTable exposes the first one
        ''' and lets a caller replace it.
        ''' </summary>
        Private pConnectionTable As New DataTable("Profile Details")
        Private pProfileTable As New DataTable("ProfileTable")

#Region "ForestEnumeration authen"
        Private mForestEnumUserName As String = String.Empty
        Private mForestEnumPassword As String = String.Empty
        Private mForestConnectionTable As New DataTable("Profile Details")
        Private mForestTempProfileTable As New DataTable("ProfileTable")

        Public Property ForestEnumUserName() As String
            Get
                Return mForestEnumUserName
            End Get
            Set(ByVal value As String)
                mForestEnumUserName = value
            End Set
        End Property

        Public Property ForestEnumPassword() As String
            Get
                Return mForestEnumPassword
            End Get
            Set(ByVal value As String)
                mForestEnumPassword = value
            End Set
        End Property

        ''' <summary>
        ''' The setter swaps the whole DataTable reference. Code still holding the previous table
        ''' keeps working on that old object.
        ''' </summary>
        Public Property ForestConnectionTable() As DataTable
            Get
                Return mForestConnectionTable
            End Get
            Set(ByVal value As DataTable)
                mForestConnectionTable = value
            End Set
        End Property

        Public Property ForestTempProfileTable() As DataTable
            Get
                Return mForestTempProfileTable
            End Get
            Set(ByVal value As DataTable)
                mForestTempProfileTable = value
            End Set
        End Property
#End Region
        Public Property ConnectionTable() As DataTable
            Get
                Return pConnectionTable
            End Get
            Set(ByVal value As DataTable)
                pConnectionTable = value
            End Set
        End Property

        Public Property ProfileDialogButtons() As ScanProfileDialogStyleEnum
            Get
                Return pDialogStyle
            End Get
            Set(ByVal value As ScanProfileDialogStyleEnum)
                pDialogStyle = value
            End Set
        End Property

        ''' <summary>
        ''' Values outside 0..1 are dropped silently and the previous value stays. For example,
        ''' Flags = 2 leaves the constructor default SP_FLAG_TEST_COMPUTER_EXISTENCE (1) in place.
        ''' The bounds come from the two ScanProfileFlagsEnum members, so this test would also
        ''' reject any new member above 1.
        ''' </summary>
        Public Property Flags() As Integer
            Get
                Return pInvokeFlags
            End Get
            Set(ByVal value As Integer)
                If (value >= ScanProfileFlagsEnum.SP_FLAG_DONT_CHECK_COMPUTER_EXISTENCE And value <= ScanProfileFlagsEnum.SP_FLAG_TEST_COMPUTER_EXISTENCE) Then
                    pInvokeFlags = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Stored in ProfilesDatabaseName. A blank or whitespace-only value raises
        ''' spErrorInvalidArgument instead of being stored, so Initialize fails at its first
        ''' assignment when strAppPath is empty.
        ''' </summary>
        Friend Property AppPath() As String
            Get
                Return ProfilesDatabaseName
            End Get
            Set(ByVal value As String)
                If Not NTFSManagerCommon.mGlob.ISEmpty(Trim(value)) Then
                    ProfilesDatabaseName = value
                Else
                    Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, ERR_MSG_INVALIDAPPNAME)
                End If
            End Set
        End Property

        ''' <summary>
        ''' A blank or whitespace-only log path raises spErrorInvalidArgument. Initialize therefore
        ''' stops here before touching any database.
        ''' </summary>
        Friend Property ErrorLogFileName() As String
            Get
                Return pErrorLogFileName
            End Get
            Set(ByVal value As String)
                If Not NTFSManagerCommon.mGlob.ISEmpty(Trim(value)) Then
                    pErrorLogFileName = value
                Else
                    Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, ERR_MSG_INVALIDLOGFILE)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Unlike AppPath and ErrorLogFileName, a blank value is ignored without error and the
        ''' previous value (initially Nothing) stays. SaveProfileInDB then skips the Version column
        ''' whenever ISEmpty reports it empty.
        ''' </summary>
        Friend Property ProductVersionNumber() As String
            Get
                Return HostDatabaseName
            End Get
            Set(ByVal value As String)
                If Not NTFSManagerCommon.mGlob.ISEmpty(Trim(value)) Then
                    HostDatabaseName = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' The Friend setter lets the forms report Apply or Cancel. ShowProfileMgrDialog and
        ''' InvokeDialog return whatever value this holds when ShowDialog comes back.
        ''' </summary>
        Friend Property DialogResult() As ScanProfileDialogResultEnum
            Get
                Return pResultCode
            End Get
            Set(ByVal value As ScanProfileDialogResultEnum)
                pResultCode = value
            End Set
        End Property

        ''' <summary>
        ''' Writes pSelectedProfile directly. Unlike SetProfileState, it leaves the type, the OS
        ''' mask and the dirty flag untouched.
        ''' </summary>
        Friend Property ProfileName2() As String
            Get
                Return pSelectedProfile
            End Get
            Set(ByVal value As String)
                pSelectedProfile = value
            End Set
        End Property

        Friend Property ProfileType() As ScanProfileTypeEnum
            Get
                Return pProfileType
            End Get
            Set(ByVal value As ScanProfileTypeEnum)
                pProfileType = value
            End Set
        End Property

        ''' <summary>
        ''' SetProfileState sets this to -1 for every type other than the two OS-filter types.
        ''' </summary>
        Friend Property OSVersionMask() As Integer
            Get
                Return pProfileOSVersion
            End Get
            Set(ByVal value As Integer)
                pProfileOSVersion = value
            End Set
        End Property

        ''' <summary>
        ''' Copied into ProfileInfo.IsDirty when a dialog ends with Apply.
        ''' </summary>
        Friend Property IsDirty() As Boolean
            Get
                Return pIsProfileDirty
            End Get
            Set(ByVal value As Boolean)
                pIsProfileDirty = value
            End Set
        End Property

        ''' <summary>
        ''' Mirrors pInvokeInProgress, which ShowProfileMgrDialog, InvokeDialog and ShowPreview set
        ''' around their ShowDialog calls.
        ''' </summary>
        Friend Property IsDialogActive() As Boolean
            Get
                Return pInvokeInProgress
            End Get
            Set(ByVal value As Boolean)
                pInvokeInProgress = value
            End Set
        End Property
#Region "Public Methods"
        ''' <summary>
        ''' Opens the profile manager form modally and returns Apply or Cancel. On Apply with a
        ''' non-empty selected profile of known type, varProfileInfo receives a new ProfileInfo
        ''' carrying the name, type and dirty flag. In every other case it stays Nothing.
        ''' </summary>
        Public Function ShowProfileMgrDialog(ByRef varProfileInfo As Object) As ScanProfileDialogResultEnum
            Dim dialogStyle As ScanProfileDialogStyleEnum
            Dim sampFrmProfileMgr As ScanProfileManagerForm
            ' The return value and pResultCode both start as Cancel. Closing the form without
            ' anything setting DialogResult therefore reports Cancel.
            ShowProfileMgrDialog = ScanProfileDialogResultEnum.spDialogResultCancel
            pResultCode = ScanProfileDialogResultEnum.spDialogResultCancel
            varProfileInfo = Nothing
            Dim strdbg As String

            ' This check runs before On Error is enabled. spErrorObjectNotInitialized therefore
            ' reaches the caller as a raised error instead of being logged and swallowed.
            If Not IsInitialized() Then
                strdbg = ERR_MSG_NOINIT
                Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, CLASS_NAME, ERR_MSG_NOINIT)
            End If

            ' From here on, any runtime error is logged and control resumes at ReturnBack. That
            ' path still returns pResultCode and clears pInvokeInProgress.
            On Error GoTo ErrorHandler
            pInvokeInProgress = True
            ' An out-of-range pDialogStyle is not rejected. The local dialogStyle keeps its
            ' default 0, spDialogStyleApplyCancel, so ProfileDialogButtons = 7 shows the
            ' Apply/Cancel style.
            If (ValidateDialogStyle(pDialogStyle)) Then
                dialogStyle = pDialogStyle
            End If
            sampFrmProfileMgr = New ScanProfileManagerForm
            sampFrmProfileMgr.AppPath = AppPath
            sampFrmProfileMgr.ErrorLogFileName = ErrorLogFileName
            sampFrmProfileMgr.DialogStyle = dialogStyle
            ' The form gets this instance as ProfileObject. Anything it writes back here during
            ' ShowDialog (result, selected profile, type, dirty flag) is what the following lines
            ' read.
            sampFrmProfileMgr.ProfileObject = Me
            sampFrmProfileMgr.Flags = Flags
            sampFrmProfileMgr.ShowDialog()
            ' Apply with a blank name or an unknown type still returns Apply but leaves
            ' varProfileInfo Nothing, so callers must check both.
            If (pResultCode = ScanProfileDialogResultEnum.spDialogResultApply) Then
                If Not NTFSManagerCommon.mGlob.ISEmpty(Trim(pSelectedProfile)) And Not (pProfileType = ScanProfileTypeEnum.spTypeUnknown) Then
                    ' varProfileInfo is typed Object, so the ProfileInfo members below are set
                    ' late-bound.
                    varProfileInfo = New ProfileInfo
                    varProfileInfo.ProfileName = pSelectedProfile
                    varProfileInfo.profileType = pProfileType
                    varProfileInfo.IsDirty = pIsProfileDirty
                End If
            End If
' ReturnBack is the single exit for both the normal path and the error path.
ReturnBack:
            ShowProfileMgrDialog = pResultCode
            sampFrmProfileMgr = Nothing
            pInvokeInProgress = False
            Exit Function
ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "ShowProfileMgrDialog", Nothing)

            End If
            Resume ReturnBack
        End Function
        ''' <summary>
        ''' Opens ScanProfileForm to create a new profile or edit an existing one. Argument problems
        ''' are raised to the caller before the form appears: not initialized, a bad disposition, or
        ''' a blank or unknown name for an edit. Errors while the form runs are logged, and the call
        ''' returns the current pResultCode.
        ''' </summary>
        Public Function InvokeDialog(ByVal creationDisposition As ScanProfileCreationDispositionEnum, ByVal strProfileName As String, ByRef varProfileInfo As Object) As ScanProfileDialogResultEnum
            Dim pendingchanges As Object = Nothing
            Dim frPrfMgr As ScanProfileForm = Nothing
            Dim retVal As Boolean
            pResultCode = ScanProfileDialogResultEnum.spDialogResultCancel
            InvokeDialog = ScanProfileDialogResultEnum.spDialogResultCancel
            varProfileInfo = Nothing
            Dim strErrDescription As String
            If Not IsInitialized() Then
                strErrDescription = ERR_MSG_NOINIT
                Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, CLASS_NAME, ERR_MSG_NOINIT)
            End If

            ' Only spDispositionCreateNew (1) and spDispositionEditExisting (2) pass. Any other
            ' integer cast to the enum raises spErrorInvalidArgument.
            If Not ValidateCreationDisposition(creationDisposition) Then
                strErrDescription = ERR_MSG_INVALIDDISPOSITION
                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
            End If

            ' For a new profile the name is not checked here. Duplicate names are caught later,
            ' when the Create methods call ScanProfileExists before saving.
            If (creationDisposition = ScanProfileCreationDispositionEnum.spDispositionEditExisting) Then
                If NTFSManagerCommon.mGlob.ISEmpty(Trim(strProfileName)) Then
                    strErrDescription = ERR_MSG_INVALIDPROFILENAME
                    Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
                End If

                ' ScanProfileExists raises on its own for an uninitialized object, but the
                ' IsInitialized check above has already ruled that out.
                retVal = ScanProfileExists(strProfileName)
                If (retVal = False) Then
                    strErrDescription = "The profile " & NTFSManagerCommon.mGlob.Quotes(strProfileName) & " was not found."
                    Err.Raise(ScanProfileErrorConstants.spErrorProfileNotFound, CLASS_NAME, strErrDescription)
                End If
            End If

            ' As in ShowProfileMgrDialog, errors from here on are logged rather than raised.
            On Error GoTo ErrorHandler
            pInvokeInProgress = True
            frPrfMgr = New ScanProfileForm

            'Set the profile form's AppPath
            frPrfMgr.AppPath = AppPath
            frPrfMgr.creationDisposition = creationDisposition
            ' The caller's name is passed unchanged. For create-new it may be empty.
            frPrfMgr.ProfileName = strProfileName

            frPrfMgr.ErrorLogFileName = ErrorLogFileName
            frPrfMgr.Flags = Flags
            frPrfMgr.ProfileObject = Me
            frPrfMgr.ShowDialog()

            ' Same Apply handling as ShowProfileMgrDialog: ProfileInfo is built from the state the
            ' form left in this instance.
            If (pResultCode = ScanProfileDialogResultEnum.spDialogResultApply) Then
                If Not IsNothing(Trim(pSelectedProfile)) And Not (pProfileType = ScanProfileTypeEnum.spTypeUnknown) Then
                    varProfileInfo = New ProfileInfo
                    varProfileInfo.ProfileName = pSelectedProfile
                    varProfileInfo.profileType = pProfileType
                    varProfileInfo.IsDirty = pIsProfileDirty
                End If
            End If

ReturnBack:
            If Not IsNothing(pendingchanges) Then
                pendingchanges = Nothing
            End If
            InvokeDialog = pResultCode
            frPrfMgr = Nothing
            pInvokeInProgress = False
            Exit Function
' Logs to pErrorLogFileName when it is set, then resumes at ReturnBack. The return value therefore
' falls back to pResultCode, which is Cancel unless the form changed it.
ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "InvokeDialog", Nothing)
            End If
            Resume ReturnBack
        End Function
        ''' <summary>
        ''' Must run before the other profile operations. It stores the paths, then makes sure the
        ''' saved-profiles store and the hosts store both exist, creating each one that is missing.
        ''' Returns True when both exist or were created. A creation failure raises
        ''' spErrorDatabaseCreationFailed rather than returning False.
        ''' </summary>
        Public Function Initialize(ByVal strAppPath As String, ByVal strLogFilePathName As String, Optional ByVal strProductVersionNumber As String = "") As Boolean
            Dim bInitialized As Boolean

            Dim strErrDescription As String
            Dim bDBExists As Boolean
            Dim bHostDBExists As Boolean

            bInitialized = False
            ' Assigning Nothing to a Boolean gives False, so all three flags start False.
            bDBExists = Nothing
            bHostDBExists = Nothing
            bInitialized = Nothing


            ' These assignments go through the property setters. A blank app path or log file name
            ' raises spErrorInvalidArgument here, before any database is touched.
            AppPath = strAppPath
            ErrorLogFileName = strLogFilePathName
            ProductVersionNumber = strProductVersionNumber

            ' MDB backend: the profiles store is the SavedProfiles.dat file under
            ' mGlob.CurrentPath. Dir is given the ReadOnly, Hidden and System attributes so that a
            ' file carrying any of them still counts as present. For the other backend, the
            ' existence of SCPRCOMPtblSavedProfiles in the database named after this machine is
            ' checked instead.
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then

                If Len(Dir(mGlob.CurrentPath(dBProfilesFileName, True), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then
                    bDBExists = False
                Else
                    bDBExists = True
                End If
            Else
                bDBExists = ScanUtilities.CheckProfileTableExistence("NTFSSecurityManager-" & My.Computer.Name, ErrorLogFileName, "SCPRCOMPtblSavedProfiles")
            End If

            If Not bDBExists Then
                ' The IIf picks the same target as the existence test: the MDB file path or the
                ' machine-named SQL database. IIf evaluates both branches, so CurrentPath is
                ' called even when the SQL name is used.
                bInitialized = CreateSavedProfilesDatabase(CStr(IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath(dBProfilesFileName, True), "NTFSSecurityManager-" & My.Computer.Name)))
                If Not bInitialized Then
                    strErrDescription = ERR_MSG_CREATEDBFAILED
                    Err.Raise(ScanProfileErrorConstants.spErrorDatabaseCreationFailed, CLASS_NAME, ERR_MSG_CREATEDBFAILED)
                End If
            Else
                bInitialized = True
            End If

            ' The second store is the host list: Hosts.lst under the current path for MDB, or the
            ' SCPRCOMPtblServers table for SQL. It is created with CreateHostListDatabase,
            ' following the same pattern as the profiles store.
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                If Len(Dir(mGlob.CurrentPath("Hosts.lst", True), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then

                    bHostDBExists = False
                Else
                    bHostDBExists = True
                End If
            Else
                bHostDBExists = ScanUtilities.CheckProfileTableExistence("NTFSSecurityManager-" & My.Computer.Name, ErrorLogFileName, "SCPRCOMPtblServers")
            End If


            If Not bHostDBExists Then
                ' bInitialized is overwritten here. Reaching this point means the profiles step
                ' succeeded, because a failure there raised.
                bInitialized = CreateHostListDatabase(CStr(IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityManager-" & My.Computer.Name)))

                If Not bInitialized Then
                    strErrDescription = ERR_MSG_CREATEDBFAILED
                    Err.Raise(ScanProfileErrorConstants.spErrorDatabaseCreationFailed, CLASS_NAME, ERR_MSG_CREATEDBFAILED)
                End If
            Else
                bInitialized = True
            End If

            Initialize = bInitialized
        End Function

        '********************************************************************************************
        'This method is used for creation of a profile based on host information details 
        'obtained from HostListMgr.HostList object.
        Public Function CreateProfileFromComputerList(ByVal strProfileName As String, ByVal profileType As ScanProfileTypeEnum, ByVal creationDisposition As ScanProfileCreationDispositionEnum, ByVal varComputerList As Object) As Boolean
            ' Saves a spTypeSelectedComputerList profile from an array of DOMAIN\HOST strings.
            ' Detail rows are replaced. The header row in the profiles table is inserted only for
            ' spDispositionCreateNew, so an edit keeps the original header, type and Version.
            ' Argument errors, duplicate names and detail-save failures are raised.
            Dim strErrDescription As String
            Dim bSaveResult As Boolean
            Dim bCreateProfileFromCompList As Boolean
            Dim strDestinationDB As String
            Dim ErrorType As ScanProfileErrorConstants

            bSaveResult = False
            bCreateProfileFromCompList = False

            If Not IsInitialized() Then
                strErrDescription = ERR_MSG_NOINIT
                Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, CLASS_NAME, strErrDescription)
            End If

            ' Only blank names are rejected. Length is not checked here, although the Profile Name
            ' columns are created with room for 150 characters.
            If ISEmpty(Trim(strProfileName)) Then
                strErrDescription = ERR_MSG_INVALIDPROFILENAME
                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
            End If

            ' This entry point accepts only spTypeSelectedComputerList. The other types go through
            ' CreateProfileByType.
            If Not profileType = ScanProfileTypeEnum.spTypeSelectedComputerList Then
                strErrDescription = ERR_MSG_INVALIDPROFILE
                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
            End If

            ' For this type the validator either returns True or raises. A plain String such as
            ' "CORP\PC1" instead of an array raises spErrorInvalidArgument with the computer-list
            ' message.
            bSaveResult = ValidateProfileAdditionalInfo(profileType, varComputerList)

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then

                strDestinationDB = mGlob.CurrentPath(dBProfilesFileName, True)
            Else
                strDestinationDB = "NTFSSecurityManager-" & My.Computer.Name
            End If

            If bSaveResult Then
                ' For an edit, no existence check happens here; the details are written under the
                ' given name as it stands.
                If (creationDisposition = ScanProfileCreationDispositionEnum.spDispositionCreateNew) Then
                    If ScanProfileExists(strProfileName) Then
                        strErrDescription = "A Profile called " & NTFSManagerCommon.mGlob.Quotes(strProfileName) & " already exists."
                        Err.Raise(ScanProfileErrorConstants.spErrorProfileAlreadyExists, CLASS_NAME, strErrDescription)
                    End If
                End If
                ' SaveProfileDetailsInDB first deletes any detail rows already stored for this
                ' name, then writes one row per entry containing a backslash. It returns False
                ' when no entry could be written, which raises spErrorProfileSaveFailed below.
                bCreateProfileFromCompList = SaveProfileDetailsInDB(strDestinationDB, strProfileName, profileType, varComputerList, Nothing, Nothing)
                If (bCreateProfileFromCompList) Then
                    If (creationDisposition = ScanProfileCreationDispositionEnum.spDispositionCreateNew) Then

                        ' The header row is written after the details. If this insert fails, the
                        ' new detail rows remain and the function returns False without raising.
                        bCreateProfileFromCompList = SaveProfileInDB(strDestinationDB, strProfileName, profileType, HostDatabaseName, False)
                    End If
                Else
                    strErrDescription = ERR_MSG_SAVEPROFILEFAILED
                    ErrorType = ScanProfileErrorConstants.spErrorProfileSaveFailed
                    Err.Raise(ErrorType, CLASS_NAME, strErrDescription)
                End If
            End If
            CreateProfileFromComputerList = bCreateProfileFromCompList
        End Function

        ''' <summary>
        ''' Saves an OS-filter profile. Its scan list is computed later by enumerating domains
        ''' filtered by the stored OS version mask. With domains, varDomainList must be an array of
        ''' names without backslashes, and one detail row is written per domain. Without domains, a
        ''' single detail row holds just the mask.
        ''' </summary>
        Friend Function CreateOSFilterProfile(ByVal strProfileName As String, ByVal profileType As ScanProfileTypeEnum, ByVal creationDisposition As ScanProfileCreationDispositionEnum, ByVal OSVersion As Integer, Optional ByVal varDomainList As Object = Nothing) As Boolean
            Dim strErrDescription As String
            Dim bCreateProfileFromDomainList As Boolean
            Dim bSaveResult As Boolean
            Dim strDestinationDB As String
            Dim ErrorType As ScanProfileErrorConstants

            bCreateProfileFromDomainList = False
            bSaveResult = False

            If Not IsInitialized() Then
                strErrDescription = ERR_MSG_NOINIT
                Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, CLASS_NAME, strErrDescription)
            End If

            If ISEmpty(Trim(strProfileName)) Then
                strErrDescription = ERR_MSG_INVALIDPROFILENAME
                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
            End If

            If Not (profileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Or profileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains) Then
                strErrDescription = ERR_MSG_INVALIDPROFILE
                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
            End If

            ' OSVersion arrives boxed as Integer, so only the >= 0 test can fail. A mask of 0
            ' passes; -1 raises spErrorInvalidArgument with the OS version mask message.
            bSaveResult = ValidateProfileAdditionalInfo(profileType, OSVersion, varDomainList)

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then

                strDestinationDB = mGlob.CurrentPath(dBProfilesFileName, True)
            Else
                strDestinationDB = "NTFSSecurityManager-" & My.Computer.Name

            End If
            If bSaveResult Then
                If (creationDisposition = ScanProfileCreationDispositionEnum.spDispositionCreateNew) Then
                    If ScanProfileExists(strProfileName) Then
                        strErrDescription = "A Profile called " & NTFSManagerCommon.mGlob.Quotes(strProfileName) & " already exists."
                        Err.Raise(ScanProfileErrorConstants.spErrorProfileAlreadyExists, CLASS_NAME, strErrDescription)
                    End If
                End If
                ' Same order as the computer-list case: details are replaced first, and the header
                ' row is added only for new profiles.
                bCreateProfileFromDomainList = SaveProfileDetailsInDB(strDestinationDB, strProfileName, profileType, OSVersion, varDomainList, Nothing)
                If (bCreateProfileFromDomainList) Then
                    If (creationDisposition = ScanProfileCreationDispositionEnum.spDispositionCreateNew) Then
                        bCreateProfileFromDomainList = SaveProfileInDB(strDestinationDB, strProfileName, profileType, HostDatabaseName, False)
                    End If
                Else
                    strErrDescription = ERR_MSG_SAVEPROFILEFAILED
                    ErrorType = ScanProfileErrorConstants.spErrorProfileSaveFailed
                    Err.Raise(ErrorType, CLASS_NAME, strErrDescription)
                End If
            End If
            CreateOSFilterProfile = bCreateProfileFromDomainList
        End Function

        ''' <summary>
        ''' Dispatches on profile type, reading additionalInfo according to the type: a data source
        ''' string for the two imported types (varHostInfo holds the imported entries), the
        ''' DOMAIN\HOST array for a selected list, or the OS mask for OS filters. varProfileInfo
        ''' supplies the domain list only for spTypeGenericOSFilterWithDomains. spTypeUnknown and
        ''' any other value raise spErrorInvalidArgument.
        ''' </summary>
        Friend Function CreateProfileByType(ByVal strProfileName As String, ByVal profileType As ScanProfileTypeEnum, ByVal creationDisposition As ScanProfileCreationDispositionEnum, ByVal additionalInfo As Object, ByVal varProfileInfo As Object, ByRef varHostInfo As Object) As Boolean
            Dim bCreateProfile As Boolean = False
            Select Case profileType
                Case ScanProfileTypeEnum.spTypeImportedComputerList
                    bCreateProfile = CreateProfileFromImportedList(strProfileName, profileType, creationDisposition, CStr(additionalInfo), varHostInfo)
                Case ScanProfileTypeEnum.spTypeSelectedComputerList
                    bCreateProfile = CreateProfileFromComputerList(strProfileName, profileType, creationDisposition, additionalInfo)
                Case ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains
                    ' CInt raises when additionalInfo cannot convert to Integer, such as a
                    ' non-numeric string. A fractional value is rounded, so 3.6 becomes 4.
                    bCreateProfile = CreateOSFilterProfile(strProfileName, profileType, creationDisposition, CInt(additionalInfo), varProfileInfo)
                Case ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains
                    bCreateProfile = CreateOSFilterProfile(strProfileName, profileType, creationDisposition, CInt(additionalInfo))
                Case ScanProfileTypeEnum.spTypeImportedIPAddressList
                    bCreateProfile = CreateProfileFromImportedList(strProfileName, profileType, creationDisposition, CStr(additionalInfo), varHostInfo)
                Case Else
                    Dim strErrDescription As String
                    strErrDescription = ERR_MSG_INVALIDPROFILE
                    Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
            End Select
            CreateProfileByType = bCreateProfile
        End Function

        ''' <summary>
        ''' Returns the hosts a profile targets. List-type profiles read their stored rows.
        ''' OS-filter profiles need strDomainName and enumerate that domain live through the helper
        ''' object, filtered by the stored mask. varEntriesRead receives the count, and read
        ''' failures raise specific errors rather than returning False.
        ''' </summary>
        Public Function GetProfileComputerList(ByVal strProfileName As String, ByVal strDomainName As String, ByRef varComputerList As Object, ByRef varEntriesRead As Object) As Boolean
            Dim bGetProfileCompList As Boolean = False
            Dim profileType As ScanProfileTypeEnum
            Dim OSVersion As Integer
            Dim strErrDescription As String

            ' The outputs are reset first, so a caller never sees a list left over from a previous
            ' call after an error.
            varEntriesRead = 0
            If Not IsNothing(varComputerList) Then
                varComputerList = Nothing
            End If

            If Not IsInitialized() Then
                strErrDescription = ERR_MSG_NOINIT
                Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, CLASS_NAME, ERR_MSG_NOINIT)
            End If

            If (IsNothing(Trim(strProfileName))) Then
                strErrDescription = ERR_MSG_INVALIDPROFILENAME
                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
            Else
                If Not ScanProfileExists(strProfileName) Then
                    strErrDescription = "The profile " & NTFSManagerCommon.mGlob.Quotes(strProfileName) & " was not found."
                    Err.Raise(ScanProfileErrorConstants.spErrorProfileNotFound, CLASS_NAME, strErrDescription)
                End If
            End If

            ' GetProfileType raises for a missing profile. If it merely fails to read the type,
            ' this function returns False without an error.
            If GetProfileType(strProfileName, profileType) Then
                If (profileType = ScanProfileTypeEnum.spTypeSelectedComputerList Or profileType = ScanProfileTypeEnum.spTypeImportedComputerList Or profileType = ScanProfileTypeEnum.spTypeImportedIPAddressList) Then
                    ' With strDomainName Nothing, stored rows come back as DOMAIN\HOST. With a
                    ' domain given, they come back as bare HOST restricted to that domain. For
                    ' example, rows CORP/PC1 and CORP/PC2 give {"CORP\PC1","CORP\PC2"} and a count
                    ' of 2.
                    bGetProfileCompList = GetProfileSelectedComputerList(strProfileName, profileType, strDomainName, varComputerList, ScanProfileConstants.AddressInfoKind.SP_ADDL_INFO_UNSPECIFIED)
                    If (bGetProfileCompList) Then
                        ' UBound returns the highest index, so adding 1 gives the count: an array
                        ' indexed 0..1 gives 2.
                        varEntriesRead = UBound(varComputerList) + 1
                    Else
                        If IsNothing(Trim(strDomainName)) Then
                            strErrDescription = "Unable to retrieve computer list for" & NTFSManagerCommon.mGlob.Quotes(strProfileName) & " profile."
                        Else

                            strErrDescription = "Unable to retrieve computer list for " & NTFSManagerCommon.mGlob.Quotes(strDomainName) & " domain in " & NTFSManagerCommon.mGlob.Quotes(strProfileName) & " profile."
                        End If
                        Err.Raise(ScanProfileErrorConstants.spErrorProfileComputerListReadFailed, CLASS_NAME, strErrDescription)
                    End If
                ElseIf (profileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains) Then
                    If Not NTFSManagerCommon.mGlob.ISEmpty(strDomainName) Then
                        If IsDomainExistsInProfile(strProfileName, profileType, strDomainName) Then
                            If GetOSVersionMaskFromProfile(strProfileName, OSVersion) Then
                                ' A negative mask, such as the -1 SetProfileState uses for non-OS
                                ' types, is rejected. Values of 0 and above go to EnumerateDomain
                                ' as the enumeration level.
                                If (OSVersion >= 0) Then
                                    ' The result reflects only whether the helper call raised. The
                                    ' list and the count are filled by the helper itself.
                                    bGetProfileCompList = EnumerateDomain(strDomainName, varComputerList, varEntriesRead, OSVersion)
                                Else
                                    strErrDescription = ERR_MSG_INVALIDOSVERSION
                                    Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
                                End If
                            Else
                                strErrDescription = "Unable to retrieve OS version mask for " & NTFSManagerCommon.mGlob.Quotes(strProfileName) & " profile."
                                Err.Raise(ScanProfileErrorConstants.spErrorProfileOSVersionMaskReadFailed, CLASS_NAME, strErrDescription)
                            End If
                        Else
                            If IsNothing(Trim(strDomainName)) Then
                                strErrDescription = "Unable to retrieve computer list for" & NTFSManagerCommon.mGlob.Quotes(strProfileName) & " profile."
                            Else
                                strErrDescription = "Unable to retrieve computer list for " & NTFSManagerCommon.mGlob.Quotes(strDomainName) & " domain in " & NTFSManagerCommon.mGlob.Quotes(strProfileName) & " profile."
                            End If
                            Err.Raise(ScanProfileErrorConstants.spErrorProfileComputerListReadFailed, CLASS_NAME, strErrDescription)
                        End If
                    Else
                        strErrDescription = ERR_MSG_NODOMAINNAME
                        Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
                    End If
                ElseIf (profileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains) Then
                    If Not NTFSManagerCommon.mGlob.ISEmpty(strDomainName) Then
                        If GetOSVersionMaskFromProfile(strProfileName, OSVersion) Then
                            If (OSVersion >= 0) Then
                                bGetProfileCompList = EnumerateDomain(strDomainName, varComputerList, varEntriesRead, OSVersion)
                            Else
                                strErrDescription = ERR_MSG_INVALIDOSVERSION
                                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
                            End If
                        Else
                            strErrDescription = "Unable to retrieve OS version mask for " & NTFSManagerCommon.mGlob.Quotes(strProfileName) & " profile."
                            Err.Raise(ScanProfileErrorConstants.spErrorProfileOSVersionMaskReadFailed, CLASS_NAME, strErrDescription)
                        End If
                    Else
                        strErrDescription = ERR_MSG_NODOMAINNAME
                        Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
                    End If
                End If
            End If
            ' A profile whose stored type matches none of the branches returns False with empty
            ' outputs.
            GetProfileComputerList = bGetProfileCompList


        End Function

        ''' <summary>
        ''' Records the profile chosen in a dialog. The OS mask is kept only for the two OS-filter
        ''' types and forced to -1 for the rest. For example, a selected-computer profile passed
        ''' mask 6 ends with OSVersionMask -1.
        ''' </summary>
        Friend Sub SetProfileState(ByVal strProfileName As String, ByVal profileType As ScanProfileTypeEnum, ByVal profileDirty As Boolean, ByVal OSVersion As Integer)
            pSelectedProfile = strProfileName
            pProfileType = profileType
            pProfileOSVersion = -1
            pIsProfileDirty = profileDirty

            If (profileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Or profileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains) Then
                pProfileOSVersion = OSVersion
            End If
        End Sub

        ''' <summary>
        ''' Returns True with the stored name when one is set and not blank. Otherwise it sets
        ''' strProfileName to Nothing and returns False.
        ''' </summary>
        Friend Function TryGetProfileName(ByRef strProfileName As String) As Boolean
            If Not ISEmpty(Trim(pSelectedProfile)) Then
                strProfileName = pSelectedProfile
                TryGetProfileName = True
            Else
                strProfileName = Nothing
                TryGetProfileName = False
            End If
        End Function

        ''' <summary>
        ''' Reads back a saved profile in the same shapes the Create methods accepted: the OS mask
        ''' (plus the stored domains for the with-domains filter), the data source string for
        ''' imported lists, or the DOMAIN\HOST array for a selected list. Every error, including
        ''' those raised by GetProfileType, is logged and reported as False.
        ''' </summary>
        Friend Function GetProfileSettings(ByVal strProfileName As String, ByRef profileType As ScanProfileTypeEnum, ByRef varAdditionalInfo As Object, Optional ByRef varDomainList As Object = "Nothing") As Boolean
            Dim intOSVersionMask As Integer
            ' On Error is enabled before anything else runs. Raises from GetProfileType, such as a
            ' missing profile, therefore become a logged False here instead of reaching the
            ' caller.
            On Error GoTo ErrorHandler
            Dim bGetProfileSettings As Boolean
            Dim strDataSource As String = ""
            bGetProfileSettings = False
            If Not IsNothing(strProfileName) Then
                If Me.GetProfileType(strProfileName, profileType) Then
                    Select Case profileType
                        Case ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains, ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains
                            ' varAdditionalInfo receives 0 when the mask could not be read,
                            ' because GetOSVersionMaskFromProfile resets its output to 0 before
                            ' reading.
                            bGetProfileSettings = GetOSVersionMaskFromProfile(strProfileName, intOSVersionMask)
                            varAdditionalInfo = intOSVersionMask
                            If (profileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains) Then
                                If bGetProfileSettings Then
                                    ' Domains are read only when varDomainList is not equal to the
                                    ' text "IsNothing". The default argument is the text
                                    ' "Nothing", so omitting it still fetches the list.
                                    If Not "IsNothing" = varDomainList Then
                                        bGetProfileSettings = GetProfileSelectedDomainList(strProfileName, varDomainList)
                                    End If
                                End If
                            End If
                        Case ScanProfileTypeEnum.spTypeImportedComputerList
                            If GetProfileDataSourceName(strProfileName, strDataSource) Then
                                varAdditionalInfo = strDataSource
                                bGetProfileSettings = True
                            End If
                        Case ScanProfileTypeEnum.spTypeSelectedComputerList
                            ' Passing Nothing as the domain makes each entry come back as
                            ' DOMAIN\HOST.
                            bGetProfileSettings = GetProfileSelectedComputerList(strProfileName, profileType, Nothing, varAdditionalInfo, ScanProfileConstants.AddressInfoKind.SP_ADDL_INFO_UNSPECIFIED)
                        Case ScanProfileTypeEnum.spTypeImportedIPAddressList
                            If GetProfileDataSourceName(strProfileName, strDataSource) Then
                                varAdditionalInfo = strDataSource
                                bGetProfileSettings = True
                            End If
                    End Select
                End If
            End If
ReturnBack:
            GetProfileSettings = bGetProfileSettings
            Exit Function
ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "GetProfileSettings", Nothing)
            End If
            Resume ReturnBack
        End Function

        ''' <summary>
        ''' Creates the NTFSManagerDomainScannerHelper.ScanProfileHelper COM object by ProgID and
        ''' lets it fill the list and the count for one domain, with enumLevel passed through as the
        ''' filter. Returns True whenever GetComputerList did not raise; that call's own return
        ''' value is not read.
        ''' </summary>
        Friend Function EnumerateDomain(ByVal strDomainName As String, ByRef varComputerList As Object, ByRef varEntriesRead As Object, ByVal enumLevel As Integer) As Boolean
            On Error GoTo ErrorHandler
            Dim bEnumSuccess As Boolean = False

            If Not IsNothing(varComputerList) Then
                varComputerList = Nothing
            End If
            ' CreateObject raises when the ProgID cannot be created. The error goes to
            ' ErrorHandler, is logged, and the result is False.
            Dim objCoreObj As Object = CreateObject("NTFSManagerDomainScannerHelper.ScanProfileHelper")
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                objCoreObj.ErrorLogFileName = pErrorLogFileName
            End If
            objCoreObj.GetComputerList(strDomainName, varEntriesRead, varComputerList, enumLevel)
            bEnumSuccess = True
ReturnBack:
            ' The helper reference is dropped on every exit, the error path included.
            objCoreObj = Nothing
            EnumerateDomain = bEnumSuccess
            Exit Function
ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "EnumerateDomain", Nothing)
            End If
            bEnumSuccess = False
            Resume ReturnBack
        End Function
        ''' <summary>
        ''' Copies the domains of the current Active Directory forest into the tblDomains table of
        ''' Hosts.lst. It also registers each domain in ADConnectionManager's connection table as
        ''' "Not Connected". Work happens only for the MDB backend; otherwise no connection is
        ''' opened and only the close calls run. Errors are caught and logged, never raised.
        ''' </summary>
        Public Sub LoadADDomainListforScanProfile()
            'get domain & add it in hosts databse
            Dim de As New DirectoryEntry
            Dim objConnection As Object = Nothing
            Dim objRecordset As Object = Nothing
            Dim Table As String
            Dim bConnected As Boolean = False
            Dim bNextOperationNeeds As Boolean = False
            Dim hostsDatabaseName As String = String.Empty

            Dim ConnectionFile As String = String.Empty
            Try
                Table = "Settings"
                ConnectionFile = IO.Path.Combine(mGlob.CurrentPath(Table, True), "ConnectionDetails.xml")

                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    objConnection = CreateObject("ADODB.Connection")
                    objRecordset = CreateObject("ADODB.Recordset")
                    Table = "Hosts.lst"
                    bConnected = mGlob.OpenConnection(objConnection, mGlob.CurrentPath(Table, True))
                End If
                If (bConnected) Then
                    'Get records from host database
                    If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        ' The 1=2 filter returns an empty updatable rowset. It serves only as a
                        ' target for AddNew, so no existing rows are loaded.
                        bNextOperationNeeds = mGlob.OpenRecordSet(objRecordset, "select * from [tblDomains] where 1=2", objConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic)
                    End If
                    If bNextOperationNeeds Then
                        'get domain list
                        Dim objForest As System.DirectoryServices.ActiveDirectory.Forest = System.DirectoryServices.ActiveDirectory.Forest.GetCurrentForest()
                        Dim Domains As System.DirectoryServices.ActiveDirectory.DomainCollection = objForest.Domains
                        For Each subDomain As System.DirectoryServices.ActiveDirectory.Domain In Domains
                            Dim domainname As String = String.Empty
                            ' Each DNS domain name is converted by
                            ' ADConnectionManager.GetNetBiosDomainName before anything is stored.
                            domainname = ADConnectionManager.GetNetBiosDomainName(subDomain.Name.ToString, String.Empty, String.Empty, String.Empty, Nothing)
                            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                                hostsDatabaseName = "Select * from [tblDomains] where [Domain Name]=" & NTFSManagerCommon.mGlob.Quotes(domainname.ToUpper)
                            End If
                            ' The lookup query uses the upper-cased name. A row is added only when
                            ' HasData finds no match and the name is non-empty, and this pass
                            ' stores the name as returned, without upper-casing.
                            If Not mGlob.HasData(hostsDatabaseName, mGlob.CurrentPath("Hosts.lst", True)) Then
                                If Not String.IsNullOrEmpty(domainname) Then
                                    objRecordset.Addnew()
                                    objRecordset("Domain Name") = domainname
                                    objRecordset.Update()
                                End If
                            End If
                            ' Every forest domain is registered here, even when its NetBIOS name
                            ' came back empty or was already in tblDomains.
                            ADConnectionManager.SaveInConnectionTableForEnumDomains(domainname, subDomain.Name.ToString, 0, True, "", True, "Not Connected", "", False)
                        Next
                        ' Second pass: every non-empty Domain Name in the shared connection table,
                        ' including entries added before this call, is written to tblDomains in
                        ' upper case when not already there.
                        If (ADConnectionManager.ConnectionTable.Rows.Count > 0) Then
                            If ADConnectionManager.ConnectionTable.Columns.Contains("Domain Name") Then
                                ' Making Domain Name the primary key throws if the table already
                                ' holds duplicate or null names. Such an exception ends the method
                                ' through the Catch.
                                ADConnectionManager.ConnectionTable.PrimaryKey = New DataColumn() {ADConnectionManager.ConnectionTable.Columns("Domain Name")}
                            End If
                            Dim drCon() As DataRow = ADConnectionManager.ConnectionTable.Select("[Domain Name]<>''")
                            Dim objDr As DataRow
                            Dim strDomainName As String = String.Empty
                            For Each objDr In drCon
                                strDomainName = CStr(objDr.Item("Domain Name"))
                                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                                    hostsDatabaseName = "Select * from [tblDomains] where [Domain Name]=" & NTFSManagerCommon.mGlob.Quotes(strDomainName.ToUpper)
                                End If
                                If Not mGlob.HasData(hostsDatabaseName, mGlob.CurrentPath("Hosts.lst", True)) Then
                                    If Not String.IsNullOrEmpty(strDomainName) Then
                                        objRecordset.Addnew()
                                        objRecordset("Domain Name") = strDomainName.ToUpper
                                        objRecordset.Update()
                                    End If
                                End If
                            Next
                        End If
                    End If
                    If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(objRecordset, True)

                    Else
                        mGlob.CloseRecordsetEx(objRecordset)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objConnection)

                Else
                    mGlob.CloseDBConnectionEx(objConnection)
                End If
            Catch ex As Exception
                ' The Catch logs through mGlob.WriteToLog under the name LoadADDomainList. In a
                ' Catch block the Err object carries the caught exception's number and message.
                mGlob.WriteToLog(Err.Number, Err.Description, CLASS_NAME, "LoadADDomainList")
            Finally
                ' Finally drops both COM references on every path.
                If Not (objConnection Is Nothing) Then
                    objConnection = Nothing
                End If
                If Not objRecordset Is Nothing Then
                    objRecordset = Nothing
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Asks the same helper COM object for the domain list and its count. The helper's return
        ''' value becomes the result, and any raised error yields False.
        ''' </summary>
        Friend Function GetDomains(ByRef varDomainList As Object, ByRef varEntriesRead As Object) As Boolean
            On Error GoTo ErrorHandler
            Dim bGetDomains As Boolean = False
            Dim objCoreObj As Object = CreateObject("NTFSManagerDomainScannerHelper.ScanProfileHelper")

            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                objCoreObj.ErrorLogFileName = pErrorLogFileName
            End If
            bGetDomains = objCoreObj.GetDomainList(varDomainList, varEntriesRead)

ReturnBack:
            GetDomains = bGetDomains
            objCoreObj = Nothing
            Exit Function
ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "GetDomains", Nothing)

            End If
            bGetDomains = False
            Resume ReturnBack
        End Function
        ''' <summary>
        ''' Checked wrapper around GetOSVersionMaskFromProfile. The object must be initialized and
        ''' the profile must exist, otherwise an error is raised. Returns False when the mask could
        ''' not be read.
        ''' </summary>
        Friend Function GetOSVersionMask(ByVal varProfileName As String, ByRef varOSVersion As Integer) As Boolean
            Dim bGetProfileOSVersion As Boolean = False
            Dim strErrDescription As String

            If Not IsInitialized() Then
                strErrDescription = ERR_MSG_NOINIT
                Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, CLASS_NAME, strErrDescription)
            End If

            If Not IsNothing(Trim(varProfileName)) Then
                If ScanProfileExists(varProfileName) Then
                    bGetProfileOSVersion = GetOSVersionMaskFromProfile(varProfileName, varOSVersion)
                Else
                    strErrDescription = "The " & NTFSManagerCommon.mGlob.Quotes(varProfileName) & " was not found."
                    Err.Raise(ScanProfileErrorConstants.spErrorProfileNotFound, CLASS_NAME, strErrDescription)
                End If
            Else
                strErrDescription = ERR_MSG_INVALIDPROFILENAME
                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
            End If

            GetOSVersionMask = bGetProfileOSVersion
        End Function
        ''' <summary>
        ''' Reads the OS Type Mask stored in the profile's detail rows. SaveOSTypeProfile writes the
        ''' same mask on every row of a profile, so the DISTINCT query yields one value and the
        ''' first row is taken. No rows, a NULL mask or any error leave ProfileOSVersion at 0 and
        ''' return False.
        ''' </summary>
        Private Function GetOSVersionMaskFromProfile(ByVal strProfileName As String, ByRef ProfileOSVersion As Integer) As Boolean
            On Error GoTo ErrorHandler
            Dim objDBConnection As Object = Nothing
            Dim objRecordset As Object = Nothing
            Dim bDBConnectionOpened As Boolean
            Dim bRecordsetOpened As Boolean
            Dim bGetOSVersion As Boolean

            bDBConnectionOpened = False
            bRecordsetOpened = False
            bGetOSVersion = False
            ' Reset before any database work, so every failure path reports 0.
            ProfileOSVersion = 0

            Dim strDatabaseName As String
            ' List-type profiles never have OS Type Mask written by this class, so for them the
            ' read finds NULL and returns False.
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then

                strDatabaseName = mGlob.CurrentPath(dBProfilesFileName, True)
                bDBConnectionOpened = mGlob.OpenConnection(objDBConnection, strDatabaseName)
            Else
                strDatabaseName = "NTFSSecurityManager-" & My.Computer.Name
                bDBConnectionOpened = mGlob.OpenDBConnectionEx(objDBConnection, strDatabaseName)
            End If

            If bDBConnectionOpened Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    bRecordsetOpened = mGlob.OpenRecordSet(objRecordset, "SELECT DISTINCT([OS Type Mask]) FROM [tblSavedProfileDetails] WHERE [Profile Name]=" & NTFSManagerCommon.mGlob.Quotes(strProfileName), objDBConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
                Else
                    bRecordsetOpened = mGlob.OpenRecordsetEx(objDBConnection, objRecordset, "SELECT DISTINCT([OS Type Mask]) FROM [SCPRCOMPtblSavedProfileDetails] WHERE [Profile Name]=" & NTFSManagerCommon.mGlob.Quotes(strProfileName))
                End If
                If bRecordsetOpened Then
                    If Not objRecordset.EOF Then
                        If Not IsDBNull(objRecordset("OS Type Mask").Value) Then
                            ProfileOSVersion = objRecordset("OS Type Mask").Value
                            bGetOSVersion = True
                        End If
                    End If
                    If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(objRecordset, True)

                    Else
                        mGlob.CloseRecordsetEx(objRecordset)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objDBConnection)

                Else
                    mGlob.CloseDBConnectionEx(objDBConnection)
                End If
            End If

' ReturnBack repeats the close calls to cover an error that interrupted the block above while the
' recordset or connection was still open.
ReturnBack:
            GetOSVersionMaskFromProfile = bGetOSVersion
            If Not objRecordset Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(objRecordset, True)

                Else
                    mGlob.CloseRecordsetEx(objRecordset)
                End If
            End If
            If Not objDBConnection Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objDBConnection)

                Else
                    mGlob.CloseDBConnectionEx(objDBConnection)
                End If
            End If
            Exit Function
ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "GetProfileOSVersionMask", Nothing)

            End If
            Resume ReturnBack
        End Function
        ''' <summary>
        ''' Returns the Data Source column of the first detail row for the profile. For imported
        ''' lists, SaveProfileFromHostInfoMgrObject writes the same source on every row. No rows or
        ''' an error return False with profileinfo Nothing.
        ''' </summary>
        Private Function GetProfileDataSourceName(ByVal strProfileName As String, ByRef profileinfo As String) As Boolean
            On Error GoTo ErrorHandler
            Dim objDBConnection As Object = Nothing
            Dim objRecordset As Object = Nothing
            Dim bDBConnectionOpened As Boolean
            Dim bRecordsetOpened As Boolean
            Dim bGetDataSource As Boolean

            Dim strDatabaseName As String

            bDBConnectionOpened = False
            bRecordsetOpened = False
            bGetDataSource = False
            profileinfo = Nothing
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then

                strDatabaseName = mGlob.CurrentPath(dBProfilesFileName, True)
                bDBConnectionOpened = mGlob.OpenConnection(objDBConnection, strDatabaseName)
            Else
                strDatabaseName = "NTFSSecurityManager-" & My.Computer.Name
                bDBConnectionOpened = mGlob.OpenDBConnectionEx(objDBConnection, strDatabaseName)
            End If

            If bDBConnectionOpened Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    bRecordsetOpened = mGlob.OpenRecordSet(objRecordset, "SELECT [Data Source] FROM [tblSavedProfileDetails] WHERE [Profile Name]=" & NTFSManagerCommon.mGlob.Quotes(strProfileName), objDBConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
                Else
                    bRecordsetOpened = mGlob.OpenRecordsetEx(objDBConnection, objRecordset, "SELECT [Data Source] FROM [SCPRCOMPtblSavedProfileDetails] WHERE [Profile Name]=" & NTFSManagerCommon.mGlob.Quotes(strProfileName))
                End If
                If bRecordsetOpened Then
                    If Not objRecordset.EOF Then
                        profileinfo = objRecordset("Data Source").Value
                        bGetDataSource = True
                    End If
                    If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(objRecordset, True)

                    Else
                        mGlob.CloseRecordsetEx(objRecordset)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objDBConnection)

                Else
                    mGlob.CloseDBConnectionEx(objDBConnection)
                End If
            End If

ReturnBack:
            GetProfileDataSourceName = bGetDataSource
            If Not objRecordset Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(objRecordset, True)

                Else
                    mGlob.CloseRecordsetEx(objRecordset)
                End If
            End If

            If Not objDBConnection Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objDBConnection)

                Else
                    mGlob.CloseDBConnectionEx(objDBConnection)
                End If
            End If

            Exit Function
ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "GetProfileDataSourceName", Nothing)

            End If
            Resume ReturnBack
        End Function
#End Region
        ''' <summary>
        ''' Builds a string array from the profile's detail rows, in a format set by the arguments.
        ''' No domain filter gives DOMAIN\HOST, and a domain filter gives HOST for that domain only.
        ''' For imported IP lists, the SP_ADDL_INFO_IPADDRESS bit appends the address in brackets.
        ''' Returns False when no rows match, leaving compList Nothing.
        ''' </summary>
        Private Function GetProfileSelectedComputerList(ByVal strProfileName As String, ByVal profileType As ScanProfileTypeEnum, ByVal strDomainName As String, ByRef compList As Object, ByVal getOption As ScanProfileConstants.AddressInfoKind) As Boolean
            ' This method gets the host name and domain name from the selected
            ' computer table from the database.
            Dim bIncludeIPAddress As Boolean
            On Error GoTo ErrorHandler
            Dim tmpCompName As String
            Dim bIncludeDomainName As Boolean
            Dim bGetCompList As Boolean
            Dim objDBConnection As Object = Nothing
            Dim objRecordset As Object = Nothing
            Dim bDBConnectionOpened As Boolean
            Dim bRecordsetOpened As Boolean = False
            Dim intEntriesRead As Integer

            Dim strDatabaseName As String
            Dim strHostTable As String = String.Empty
            Dim strCriteria As String

            bDBConnectionOpened = False
            bGetCompList = False
            intEntriesRead = 0

            If Not IsNothing(compList) Then
                compList = Nothing
            End If

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then

                strDatabaseName = mGlob.CurrentPath(dBProfilesFileName, True)
                strHostTable = "[tblSavedProfileDetails]"
            Else
                strDatabaseName = "NTFSSecurityManager-" & My.Computer.Name
                strHostTable = "[SCPRCOMPtblSavedProfileDetails]"
            End If
            strCriteria = "SELECT [Domain Name], [Host Name], [IP Address] FROM " & strHostTable & " WHERE [Profile Name]=" & NTFSManagerCommon.mGlob.Quotes(strProfileName)
            ' The test uses IsNothing, so an empty string still counts as a filter. "" selects
            ' rows whose Domain Name equals "" and returns bare host names.
            If Not IsNothing(strDomainName) Then
                strCriteria = strCriteria & " AND [Domain Name] = " & NTFSManagerCommon.mGlob.Quotes(strDomainName)
                bIncludeDomainName = False
            Else
                bIncludeDomainName = True
            End If
            ' For every other profile type bIncludeIPAddress stays False, whatever getOption says.
            If profileType = ScanProfileTypeEnum.spTypeImportedIPAddressList Then

                ' Bit test: the masked value equals SP_ADDL_INFO_IPADDRESS only when that bit is
                ' set, so combined option values also enable it.
                If ((getOption And ScanProfileConstants.AddressInfoKind.SP_ADDL_INFO_IPADDRESS) = ScanProfileConstants.AddressInfoKind.SP_ADDL_INFO_IPADDRESS) Then
                    bIncludeIPAddress = True
                Else
                    bIncludeIPAddress = False
                End If
            End If
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                bDBConnectionOpened = mGlob.OpenConnection(objDBConnection, strDatabaseName)
            Else
                bDBConnectionOpened = mGlob.OpenDBConnectionEx(objDBConnection, strDatabaseName)
            End If


            If bDBConnectionOpened Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    bRecordsetOpened = mGlob.OpenRecordSet(objRecordset, strCriteria, objDBConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
                Else
                    ' The SQL path asks for a client-side cursor, with which ADO reports the
                    ' RecordCount used below to size compList.
                    bRecordsetOpened = mGlob.OpenRecordsetExWithLocation(objDBConnection, objRecordset, strCriteria, mGlob.CursorLocationEnum.adUseClient)
                End If
                If bRecordsetOpened Then
                    If Not objRecordset.EOF Then
                        ' compList is sized once from RecordCount and filled in row order.
                        ' intEntriesRead always holds the next free index.
                        ReDim compList(objRecordset.RecordCount - 1)
                        While Not objRecordset.EOF
                            If bIncludeDomainName Then
                                ' For example, Domain Name CORP with Host Name PC1 gives
                                ' "CORP\PC1". With the IP bit on an imported IP list, it becomes
                                ' "CORP\PC1 [" followed by the IP Address value and "]".
                                tmpCompName = objRecordset("Domain Name").Value & "\" & objRecordset("Host Name").Value
                            Else
                                tmpCompName = objRecordset("Host Name").Value
                            End If
                            If bIncludeIPAddress Then
                                tmpCompName = tmpCompName & " [" & objRecordset("IP Address").Value & "]"
                            End If
                            compList(intEntriesRead) = tmpCompName
                            intEntriesRead = intEntriesRead + 1
                            objRecordset.MoveNext()

                        End While

                        ' Set only when at least one row was read. A profile with no matching rows
                        ' reports False.
                        bGetCompList = True
                    End If


                    If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(objRecordset, True)

                    Else
                        mGlob.CloseRecordsetEx(objRecordset)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objDBConnection)
                Else
                    mGlob.CloseDBConnectionEx(objDBConnection)
                End If
            End If

ReturnBack:
            GetProfileSelectedComputerList = bGetCompList
            If Not objRecordset Is Nothing Then

                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(objRecordset, True)

                Else
                    mGlob.CloseRecordsetEx(objRecordset)
                End If
            End If

            If Not objDBConnection Is Nothing Then

                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objDBConnection)

                Else
                    mGlob.CloseDBConnectionEx(objDBConnection)
                End If
            End If

            Exit Function
ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "GetProfileSelectedComputerList", Nothing)

            End If
            Resume ReturnBack
        End Function


        ''' <summary>
        ''' Only defaults are set here. Initialize must still be called before the profile
        ''' operations.
        ''' </summary>
        Public Sub New() 'Constructor
            Call InitMembers()
        End Sub
        Private Function ImportComputerListFromFile(ByVal strFileName As Object, ByRef vardDestinationCollection As Object) As Boolean
            'This method validates the file entries and stores the valid file entries 
            'in a object.
            Dim cnt As Short
            ' Reads DOMAIN\HOST entries from a text file into a host collection. Each entry is
            ' checked for syntax and then resolved. An entry whose resolved domain differs, or
            ' cannot be determined, is still added with a nonzero code and a message. Returns True
            ' when at least one AddHost call succeeded.
            On Error GoTo ErrorHandler
            Dim TextArray() As String = Nothing
            Dim bImportSuccess As Boolean
            Dim intRetCode As Integer
            Dim objCoreObj As DomainDataManager
            Dim strDomainName As String
            Dim strMsg As String
            Dim strNextLine As String = ""
            Dim strHostName As String
            Dim strTempDomain As String = ""
            Dim varExtendedErrList As Object = True

            bImportSuccess = False

            ' Runs only with a non-blank file name and a destination object. Otherwise it returns
            ' False without opening anything.
            If Len(Trim(CStr(strFileName))) > 0 And Not vardDestinationCollection Is Nothing Then
                objCoreObj = New DomainDataManager
                objCoreObj.AppPath = AppPath
                objCoreObj.ErrorLogFileName = ErrorLogFileName
                ' The destination is emptied first, so an import replaces earlier entries rather
                ' than extending them.
                vardDestinationCollection.RemoveAll()
                cnt = FreeFile()
                FileOpen(cnt, CStr(strFileName), OpenMode.Input)
                Do While Not EOF(cnt)
                    ' Input reads one delimited field at a time, so commas separate entries as
                    ' well as line breaks.
                    Input(cnt, strNextLine)
                    intRetCode = 0
                    strMsg = Nothing
                    ' Exactly one backslash is required. "CORP\PC1" splits into two parts; "PC1"
                    ' (one part) and "CORP\SUB\PC1" (three parts) are skipped without a message.
                    TextArray = Split(strNextLine, "\")
                    If UBound(TextArray) = 1 Then
                        strDomainName = Trim(TextArray(0))
                        strHostName = Trim(TextArray(1))
                        'Now check the validity of Domain Name and Host Name.
                        If Me.IsValidHostName(strDomainName) Then
                            If Me.IsValidHostName(strHostName) Then
                                ' GetComputerDomainName looks up the host's actual domain into
                                ' strTempDomain. On failure, varExtendedErrList supplies a code
                                ' and a message.
                                If objCoreObj.GetComputerDomainName(strHostName, False, "", "", strTempDomain, varExtendedErrList) Then
                                    If Not NTFSManagerCommon.mGlob.ISEmpty(Trim(strTempDomain)) Then
                                        ' The comparison ignores case, so "corp" matches "CORP". A
                                        ' mismatch sets code -1 with a message naming the host and
                                        ' domain in upper case.
                                        If Not (LCase(strTempDomain) = LCase(strDomainName)) Then
                                            intRetCode = -1
                                            strMsg = "The computer " & NTFSManagerCommon.mGlob.Quotes(UCase(strHostName)) & " does not belong to " & NTFSManagerCommon.mGlob.Quotes(UCase(strDomainName)) & " domain."
                                        End If
                                    Else
                                        intRetCode = -1
                                        strMsg = "Unable to determine the domain name to which the computer belongs."
                                    End If
                                Else
                                    If Not IsNothing(varExtendedErrList) Then
                                        ' The extended error list is read by position: element 0
                                        ' is the code, element 1 the message.
                                        intRetCode = varExtendedErrList(0)
                                        strMsg = varExtendedErrList(1)
                                    End If
                                End If
                                ' Entries are added whatever their code.
                                ' SaveProfileFromHostInfoMgrObject later skips items whose
                                ' ErrorNumber is nonzero.
                                If vardDestinationCollection.AddHost(strDomainName, strHostName, intRetCode, strMsg) Then
                                    bImportSuccess = True
                                End If
                            End If
                        End If
                    End If
                    If Not IsNothing(TextArray) Then
                        TextArray = Nothing
                    End If
                    strNextLine = Nothing
                Loop
            End If

ReturnBack:
            ImportComputerListFromFile = bImportSuccess
            ' The file number is closed on every exit, including after errors.
            If Not cnt = 0 Then FileClose(cnt)
            If Not IsNothing(TextArray) Then
                TextArray = Nothing
            End If
            Exit Function

ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "ImportComputerListFromFile", Nothing)
            End If
            'If the file contains invalid entries then return failure.
            bImportSuccess = False
            Resume ReturnBack

        End Function
        ''' <summary>
        ''' Rejects blank values and any value containing a space or a backslash. "PC1" passes,
        ''' while "PC 1" and "CORP\PC1" fail. No other characters and no length limit are checked.
        ''' </summary>
        Private Function IsValidHostName(ByVal strValidHostName As String) As Boolean

            Dim iStart As Short
            Dim bValidHost As Boolean = False
            iStart = 0
            If ISEmpty(Trim(strValidHostName)) Then
                bValidHost = False
            Else
                iStart = InStr(strValidHostName, " ")
                If iStart <> 0 Then
                    bValidHost = False
                Else
                    iStart = 0
                    iStart = InStr(strValidHostName, "\")
                    If iStart <> 0 Then
                        bValidHost = False
                    Else
                        bValidHost = True
                    End If
                End If
            End If
            Return bValidHost
        End Function
        Friend Function CreateProfileFromImportedList(ByVal strProfileName As String, ByVal profileType As ScanProfileTypeEnum, ByVal creationDisposition As ScanProfileCreationDispositionEnum, ByVal strDataSource As String, ByRef varHostInfo As Object) As Boolean
            'This method is used to save the profile details obtained from the 
            'imported computer or IP address list into the database.

            Dim bCreateProfile As Boolean = False
            ' Saves an imported computer or IP list from the entries held in varHostInfo, storing
            ' strDataSource on every detail row. Unlike the other Create paths, no
            ' ValidateProfileAdditionalInfo check runs. A failed detail save raises
            ' spErrorImportFailed.
            Dim ErrorType As ScanProfileErrorConstants
            Dim strDestinationDB As String
            Dim strErrDescription As String

            If Not IsInitialized() Then
                strErrDescription = ERR_MSG_NOINIT
                Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, CLASS_NAME, strErrDescription)
            End If
            If (ISEmpty(Trim(strProfileName))) Then
                strErrDescription = ERR_MSG_INVALIDPROFILENAME
                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
            End If
            If Not (profileType = ScanProfileTypeEnum.spTypeImportedIPAddressList) And Not (profileType = ScanProfileTypeEnum.spTypeImportedComputerList) Then
                strErrDescription = ERR_MSG_INVALIDPROFILE
                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
            End If

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then

                strDestinationDB = mGlob.CurrentPath(dBProfilesFileName, True)
            Else
                strDestinationDB = "NTFSSecurityManager-" & My.Computer.Name
            End If

            If (creationDisposition = ScanProfileCreationDispositionEnum.spDispositionCreateNew) Then
                If ScanProfileExists(strProfileName) Then
                    strErrDescription = "A Profile called " & NTFSManagerCommon.mGlob.Quotes(strProfileName) & " already exists."
                    Err.Raise(ScanProfileErrorConstants.spErrorProfileAlreadyExists, CLASS_NAME, strErrDescription)
                End If
            End If
            ' Imported types have their old detail rows deleted inside
            ' SaveProfileFromHostInfoMgrObject, and only when varHostInfo is set. A Nothing
            ' varHostInfo returns False and ends in spErrorImportFailed.
            bCreateProfile = SaveProfileDetailsInDB(strDestinationDB, strProfileName, profileType, strDataSource, Nothing, varHostInfo)
            If (bCreateProfile) Then
                If (creationDisposition = ScanProfileCreationDispositionEnum.spDispositionCreateNew) Then

                    ' Only a new profile gets a header row, with HostDatabaseName as its Version.
                    bCreateProfile = SaveProfileInDB(strDestinationDB, strProfileName, profileType, HostDatabaseName, False)
                End If
            Else
                strErrDescription = ERR_MSG_IMPORTFAILED
                ErrorType = ScanProfileErrorConstants.spErrorImportFailed
                Err.Raise(ErrorType, CLASS_NAME, strErrDescription)
            End If
            CreateProfileFromImportedList = bCreateProfile
        End Function


        Private Function ValidateProfileAdditionalInfo(ByRef profileType As ScanProfileTypeEnum, ByRef varSource As Object, Optional ByRef vardDestination As Object = Nothing) As Boolean
            'This method checks whether the variant values passed in the CreateProfile.FromDomainList
            'CreateProfile.FromComputerList methods are valid or not.
            ValidateProfileAdditionalInfo = False
            ' Checks the runtime type of the extra argument for each profile type. A mismatch
            ' raises spErrorInvalidArgument with a type-specific message; success returns True. OS
            ' filters need a Short or Integer mask >= 0 and, with domains, an Object or String
            ' array free of backslashes. A selected list needs an Object or String array, and an
            ' imported computer list a String or Object. Other types return False without raising.
            Dim bSourceValid As Boolean
            Dim varTransfer As VariantType
            ' VarType inspects the boxed value. An Integer gives VariantType.Integer and a
            ' String() gives Array Or String. A Long mask such as 6L therefore fails the OS test.
            Dim SourceReady As VariantType = VarType(varSource)
            Dim strErrDescription As String

            If (profileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Or profileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains) Then
                bSourceValid = False
                If (SourceReady = VariantType.Short Or SourceReady = VariantType.Integer) Then
                    If (varSource >= 0) Then
                        bSourceValid = True
                    End If
                End If
                If Not bSourceValid Then
                    strErrDescription = ERR_MSG_INVALIDOSVERSIONMASK
                    Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
                End If

                If (profileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains) Then
                    If (bSourceValid) Then
                        bSourceValid = False

                        varTransfer = VarType(vardDestination)
                        ' The array flag is combined with the element type. An Integer array or a
                        ' plain String fails this test.
                        If (varTransfer = (VariantType.Array Or VariantType.Object) Or varTransfer = (VariantType.Array Or VariantType.String)) Then
                            bSourceValid = IsValidDomainList(vardDestination)
                        End If
                    End If
                    If Not bSourceValid Then
                        strErrDescription = ERR_MSG_INVALIDDOMAINLIST
                        Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
                    End If
                End If
            ElseIf (profileType = ScanProfileTypeEnum.spTypeSelectedComputerList) Then
                If (SourceReady = (VariantType.Array Or VariantType.Object) Or SourceReady = (VariantType.Array Or VariantType.String)) Then
                    bSourceValid = True
                Else
                    bSourceValid = False
                    strErrDescription = ERR_MSG_INVALIDCOMPLIST
                    Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
                End If
            ElseIf (profileType = ScanProfileTypeEnum.spTypeImportedComputerList) Then
                If (SourceReady = VariantType.String Or SourceReady = VariantType.Object) Then
                    bSourceValid = True
                Else
                    bSourceValid = False
                    strErrDescription = ERR_MSG_INVALIDFILENAME
                    Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
                End If
            End If

            ValidateProfileAdditionalInfo = bSourceValid
        End Function
        Public Function GetProfileType(ByVal strProfileName As String, ByRef profileType As ScanProfileTypeEnum) As Boolean
            'This method retrieves the selected profile's type from the database.
            'Collect the profile type and check for the valid profile type.
            Dim bGetProfileType As Boolean = False
            ' Raises when the object is uninitialized or the name is not in the profiles table.
            ' Otherwise it reads Profile Type, and returns False with spTypeUnknown when that read
            ' fails.
            Dim strErrDescription As String

            ' Assigning Nothing to the Boolean result gives False.
            GetProfileType = Nothing
            profileType = ScanProfileTypeEnum.spTypeUnknown

            If Not IsInitialized() Then
                strErrDescription = ERR_MSG_NOINIT
                Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, CLASS_NAME, ERR_MSG_NOINIT)
            End If
            If (IsNothing(Trim(strProfileName))) Then
                strErrDescription = ERR_MSG_INVALIDPROFILENAME
                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
            Else
                If Not ScanProfileExists(strProfileName) Then
                    strErrDescription = "The profile " & NTFSManagerCommon.mGlob.Quotes(strProfileName) & " was not found."
                    Err.Raise(ScanProfileErrorConstants.spErrorProfileNotFound, CLASS_NAME, strErrDescription)
                End If
            End If

            bGetProfileType = GetProfileTypeFromDB(CStr(IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath(dBProfilesFileName, True), "NTFSSecurityManager-" & My.Computer.Name)), strProfileName, profileType)
            GetProfileType = bGetProfileType
        End Function
        Private Function GetProfileTypeFromDB(ByVal strDatabaseName As String, ByVal strProfileName As String, ByRef profileType As ScanProfileTypeEnum) As Boolean
            ' Reads the header row's Profile Type for the name and casts it to
            ' ScanProfileTypeEnum. No row or an error returns False and leaves spTypeUnknown. The
            ' stored number is taken as is, so a value outside the enum passes through unchanged.
            On Error GoTo ErrorHandler
            Dim objDBConnection As Object = Nothing
            Dim objRecordset As Object = Nothing
            Dim bDBConnectionOpened As Boolean
            Dim bRecordsetOpened As Boolean
            Dim bGetProfileType As Boolean

            bDBConnectionOpened = False
            bRecordsetOpened = False
            GetProfileTypeFromDB = False
            bGetProfileType = False
            profileType = ScanProfileTypeEnum.spTypeUnknown

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                bDBConnectionOpened = mGlob.OpenConnection(objDBConnection, strDatabaseName)
            Else
                bDBConnectionOpened = mGlob.OpenDBConnectionEx(objDBConnection, strDatabaseName)
            End If
            If bDBConnectionOpened Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    bRecordsetOpened = mGlob.OpenRecordSet(objRecordset, "SELECT [Profile Type] FROM [tblSavedProfiles] WHERE [Profile Name]=" & NTFSManagerCommon.mGlob.Quotes(strProfileName), objDBConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
                Else
                    bRecordsetOpened = mGlob.OpenRecordsetEx(objDBConnection, objRecordset, "SELECT [Profile Type] FROM [SCPRCOMPtblSavedProfiles] WHERE [Profile Name]=" & NTFSManagerCommon.mGlob.Quotes(strProfileName))
                End If
                If bRecordsetOpened Then
                    If Not objRecordset.EOF Then
                        profileType = objRecordset("Profile Type").Value
                        bGetProfileType = True
                    End If

                    If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(objRecordset, True)

                    Else
                        mGlob.CloseRecordsetEx(objRecordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objDBConnection)

                Else
                    mGlob.CloseDBConnectionEx(objDBConnection)
                End If
            End If

ReturnBack:
            GetProfileTypeFromDB = bGetProfileType
            If Not objRecordset Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(objRecordset, True)

                Else
                    mGlob.CloseRecordsetEx(objRecordset)
                End If
            End If
            If Not objDBConnection Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objDBConnection)

                Else
                    mGlob.CloseDBConnectionEx(objDBConnection)
                End If
            End If
            Exit Function
ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "GetProfileTypeFromDB", Nothing)

            End If
            bGetProfileType = False
            Resume ReturnBack


        End Function
        Public Function DeleteProfile(ByVal strProfileName As String) As Boolean
            'This method checks for the specified profile name and deletes the 
            'profile from the database.
            Dim strErrDescription As String
            DeleteProfile = False
            If IsInitialized() Then
                If Not IsNothing(strProfileName) Then
                    If ScanProfileExists(strProfileName) Then
                        DeleteProfile = DeleteProfileFromDB(CStr(IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath(dBProfilesFileName, True), "NTFSSecurityManager-" & My.Computer.Name)), strProfileName)
                    Else
                        strErrDescription = "The profile " & NTFSManagerCommon.mGlob.Quotes(strProfileName) & " was not found."
                        Err.Raise(ScanProfileErrorConstants.spErrorProfileNotFound, CLASS_NAME, strErrDescription)
                    End If
                Else
                    strErrDescription = ERR_MSG_INVALIDPROFILENAME
                    Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
                End If
            Else
                strErrDescription = ERR_MSG_NOINIT
                Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, CLASS_NAME, strErrDescription)
            End If
        End Function
        Private Function DeleteProfileFromDB(ByVal strDatabaseName As String, ByVal strProfileName As String) As Boolean
            ' Runs two DELETE statements on one connection, the header table first and then the
            ' details. True means both statements ran without raising, not that any rows matched.
            On Error GoTo ErrorHandler
            Dim objDBConnection As Object = Nothing
            Dim bDBConnectionOpened As Boolean
            Dim bProfileDeleted As Boolean

            bDBConnectionOpened = False
            bProfileDeleted = False

            Dim strDBProfileTable As String = String.Empty
            Dim strDBSelProfileDetailTable As String = String.Empty

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                bDBConnectionOpened = mGlob.OpenConnection(objDBConnection, strDatabaseName)
                strDBProfileTable = "[tblSavedProfiles]"
                strDBSelProfileDetailTable = "[tblSavedProfileDetails]"
            Else
                bDBConnectionOpened = mGlob.OpenDBConnectionEx(objDBConnection, strDatabaseName)

                strDBProfileTable = "[SCPRCOMPtblSavedProfiles]"
                strDBSelProfileDetailTable = "[SCPRCOMPtblSavedProfileDetails]"
            End If

            If bDBConnectionOpened Then
                ' adExecuteNoRecords tells ADO that the command returns no rows.
                objDBConnection.Execute("DELETE FROM " & strDBProfileTable & " WHERE [Profile Name]=" & NTFSManagerCommon.mGlob.Quotes(strProfileName), , NTFSManagerCommon.mGlob.adExecuteNoRecords)
                objDBConnection.Execute("DELETE FROM " & strDBSelProfileDetailTable & " WHERE [Profile Name]=" & NTFSManagerCommon.mGlob.Quotes(strProfileName), , NTFSManagerCommon.mGlob.adExecuteNoRecords)
                bProfileDeleted = True

                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objDBConnection)

                Else
                    mGlob.CloseDBConnectionEx(objDBConnection)
                End If
            End If

ReturnBack:
            DeleteProfileFromDB = bProfileDeleted
            If Not objDBConnection Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objDBConnection)

                Else
                    mGlob.CloseDBConnectionEx(objDBConnection)
                End If
            End If
            Exit Function
ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "DeleteProfileFromDB", Nothing)

            End If
            bProfileDeleted = False
            Resume ReturnBack
        End Function
        Private Function SaveProfileInDB(ByVal strDatabaseName As String, ByVal strProfileName As String, ByVal profileType As ScanProfileTypeEnum, ByVal strVersion As String, Optional ByVal bObsolete As Boolean = False) As Boolean
            'This method imports the basic profile information.
            'Inserts a record in the database table for the profile
            On Error GoTo ErrorHandler
            ' Inserts the header row of a new profile: the name, the numeric type, the Obsolete
            ' flag and, when non-empty, the Version text. It does not look for an existing row
            ' with that name; the callers run ScanProfileExists first.
            Dim objDBConnection As Object = Nothing
            Dim objRecordset As Object = Nothing
            Dim bDBConnectionOpened As Boolean
            Dim bRecordsetOpened As Boolean
            Dim bSaveProfile As Boolean

            bDBConnectionOpened = False
            bRecordsetOpened = False
            bSaveProfile = False

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                bDBConnectionOpened = mGlob.OpenConnection(objDBConnection, strDatabaseName)
                If bDBConnectionOpened Then
                    ' An empty rowset from the 1=2 filter serves only as the target for AddNew.
                    bRecordsetOpened = mGlob.OpenRecordSet(objRecordset, "SELECT * FROM [tblSavedProfiles] WHERE 1=2", objDBConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic)
                End If
            Else
                bDBConnectionOpened = mGlob.OpenDBConnectionEx(objDBConnection, strDatabaseName)
                If bDBConnectionOpened Then
                    bRecordsetOpened = mGlob.OpenRecordsetEx(objDBConnection, objRecordset, "SELECT * FROM [SCPRCOMPtblSavedProfiles] WHERE 1=2")
                End If
            End If
            If bDBConnectionOpened Then
                If bRecordsetOpened Then
                    objRecordset.AddNew()
                    objRecordset("Profile Name") = strProfileName
                    ' The enum is stored as its number (1 to 5), which GetProfileTypeFromDB casts
                    ' back.
                    objRecordset("Profile Type") = profileType
                    ' GetSavedProfiles lists only rows whose Obsolete flag is false. Every call in
                    ' this class passes False.
                    objRecordset("Obsolete") = bObsolete
                    If Not NTFSManagerCommon.mGlob.ISEmpty(strVersion) Then
                        objRecordset("Version") = strVersion
                    End If
                    objRecordset.Update()

                    bSaveProfile = True

                    If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(objRecordset, True)

                    Else
                        mGlob.CloseRecordsetEx(objRecordset)
                    End If

                End If


                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objDBConnection)

                Else
                    mGlob.CloseDBConnectionEx(objDBConnection)
                End If
            End If

ReturnBack:
            SaveProfileInDB = bSaveProfile

            If Not objRecordset Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(objRecordset, True)

                Else
                    mGlob.CloseRecordsetEx(objRecordset)
                End If
            End If
            If Not objDBConnection Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objDBConnection)

                Else
                    mGlob.CloseDBConnectionEx(objDBConnection)
                End If
            End If
            Exit Function
ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "SaveProfileInDB", Nothing)

            End If
            bSaveProfile = False
            Resume ReturnBack
        End Function
        Private Function SaveProfileDetailsInDB(ByVal strDBPathName As String, ByVal strProfileName As String, ByVal profileType As ScanProfileTypeEnum, ByVal varProfileInfo As Object, ByVal varDomainList As Object, ByRef varHostInfo As Object) As Boolean
            'This method performs the functionality of exporting host/domain/host&domain list 
            'into DB.
            On Error GoTo ErrorHandler
            ' Replaces a profile's detail rows by dispatching on type. varProfileInfo is the mask,
            ' the computer array or the data source, depending on type. For OS-filter and
            ' selected-list types all existing detail rows for the name are deleted here first.
            ' The imported types leave that delete to SaveProfileFromHostInfoMgrObject.
            Dim objDBConnection As Object = Nothing
            Dim bSaveProfileDetails As Boolean

            bSaveProfileDetails = False

            If Not profileType = ScanProfileTypeEnum.spTypeImportedComputerList And Not profileType = ScanProfileTypeEnum.spTypeImportedIPAddressList Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    If mGlob.OpenConnection(objDBConnection, strDBPathName) Then
                        ' The delete runs on its own connection, which is closed before the
                        ' type-specific save opens another.
                        objDBConnection.Execute("DELETE * FROM [tblSavedProfileDetails] WHERE [Profile Name]=" & NTFSManagerCommon.mGlob.Quotes(strProfileName))
                        mGlob.CloseConnection(objDBConnection)
                    End If
                Else
                    If mGlob.OpenDBConnectionEx(objDBConnection, strDBPathName) Then
                        objDBConnection.Execute("DELETE FROM [SCPRCOMPtblSavedProfileDetails] WHERE [Profile Name]=" & NTFSManagerCommon.mGlob.Quotes(strProfileName))
                        mGlob.CloseDBConnectionEx(objDBConnection)
                    End If
                End If
            End If

            If profileType = ScanProfileTypeEnum.spTypeImportedComputerList Then
                bSaveProfileDetails = SaveProfileFromHostInfoMgrObject(strDBPathName, strProfileName, profileType, varProfileInfo, varHostInfo)
            ElseIf profileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Then
                bSaveProfileDetails = SaveOSTypeProfile(strDBPathName, strProfileName, profileType, varProfileInfo, varDomainList)
            ElseIf profileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains Then
                bSaveProfileDetails = SaveOSTypeProfile(strDBPathName, strProfileName, profileType, varProfileInfo)
            ElseIf profileType = ScanProfileTypeEnum.spTypeSelectedComputerList Then
                bSaveProfileDetails = SaveSelectedComputerList(strDBPathName, strProfileName, profileType, varProfileInfo)
            ElseIf profileType = ScanProfileTypeEnum.spTypeImportedIPAddressList Then
                bSaveProfileDetails = SaveProfileFromHostInfoMgrObject(strDBPathName, strProfileName, profileType, varProfileInfo, varHostInfo)
            End If

ReturnBack:
            SaveProfileDetailsInDB = bSaveProfileDetails

            ' This close covers an error raised while the delete connection was still open.
            If Not objDBConnection Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objDBConnection)

                Else
                    mGlob.CloseDBConnectionEx(objDBConnection)
                End If
            End If

            Exit Function

ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "SaveProfileDetailsInDB", Nothing)

            End If
            bSaveProfileDetails = False
            Resume ReturnBack
        End Function
        ''' <summary>
        ''' Writes one detail row per domain for spTypeGenericOSFilterWithDomains, each row carrying
        ''' the same mask. Otherwise a single row without a domain is written. For example, mask 6
        ''' with {"CORP","LAB"} gives rows (CORP, 6) and (LAB, 6); without domains, one row (no
        ''' domain, 6).
        ''' </summary>
        Private Function SaveOSTypeProfile(ByVal strDBPathName As String, ByVal strProfileName As String, ByVal profileType As ScanProfileTypeEnum, ByVal varOSVersion As Object, Optional ByRef varDomainList As Object = Nothing) As Boolean
            On Error GoTo ErrorHandler
            Dim bSaveProfile As Boolean
            Dim intCount As Integer
            Dim intUpperBound As Integer
            Dim objDBConnection As Object = Nothing
            Dim objRecordset As Object = Nothing
            Dim bDBConnectionOpened As Boolean
            Dim bRecordsetOpened As Boolean

            bDBConnectionOpened = False
            bRecordsetOpened = False
            bSaveProfile = False

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                bDBConnectionOpened = mGlob.OpenConnection(objDBConnection, strDBPathName)
                If bDBConnectionOpened Then
                    bRecordsetOpened = mGlob.OpenRecordSet(objRecordset, "SELECT * FROM [tblSavedProfileDetails]", objDBConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic)
                End If
            Else
                bDBConnectionOpened = mGlob.OpenDBConnectionEx(objDBConnection, strDBPathName)
                If bDBConnectionOpened Then
                    bRecordsetOpened = mGlob.OpenRecordsetEx(objDBConnection, objRecordset, "SELECT * FROM [SCPRCOMPtblSavedProfileDetails]")
                End If
            End If

            If bDBConnectionOpened Then
                If bRecordsetOpened Then
                    If profileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Then
                        ' UBound gives the last index. An empty domain array gives -1, so no rows
                        ' are written but the function still returns True.
                        intUpperBound = UBound(varDomainList)
                    Else
                        intUpperBound = 0
                    End If
                    For intCount = 0 To intUpperBound
                        objRecordset.AddNew()
                        objRecordset("Profile Name") = strProfileName
                        objRecordset("Profile Type") = profileType
                        ' CInt converts the boxed mask. A value that cannot convert raises and is
                        ' logged as a failed save.
                        objRecordset("OS Type Mask") = CInt(varOSVersion)
                        If profileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Then
                            objRecordset("Domain Name") = varDomainList(intCount)
                        End If
                        objRecordset.Update()
                    Next
                    bSaveProfile = True

                    If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(objRecordset, True)
                    Else
                        mGlob.CloseRecordsetEx(objRecordset)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objDBConnection)
                Else
                    mGlob.CloseDBConnectionEx(objDBConnection)
                End If
            End If

ReturnBack:
            SaveOSTypeProfile = bSaveProfile
            If Not objRecordset Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(objRecordset, True)
                Else
                    mGlob.CloseRecordsetEx(objRecordset)
                End If
            End If
            If Not objDBConnection Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objDBConnection)
                Else
                    mGlob.CloseDBConnectionEx(objDBConnection)
                End If
            End If
            Exit Function
ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "SaveOSTypeProfile", Nothing)
            End If
            bSaveProfile = False
            Resume ReturnBack
        End Function
        ''' <summary>
        ''' Writes one detail row per DOMAIN\HOST entry, split at the first backslash. "CORP\PC1"
        ''' stores CORP and PC1; "CORP\SUB\PC1" stores CORP and SUB\PC1. Blank entries and entries
        ''' without a backslash are skipped. Returns True only when at least one row was written, so
        ''' a list of bare host names fails.
        ''' </summary>
        Private Function SaveSelectedComputerList(ByVal strDBPathName As String, ByVal strProfileName As String, ByVal profileType As ScanProfileTypeEnum, ByRef varCompList As Object) As Boolean
            On Error GoTo ErrorHandler
            Dim bSaveProfile As Boolean
            Dim bDBConnectionOpened As Boolean
            Dim iSeparatorPos As Short
            Dim intCount As Integer
            Dim intUpperBound As Integer
            Dim objDBConnection As Object = Nothing
            Dim objRecordset As Object = Nothing
            Dim bRecordsetOpened As Boolean
            Dim strDomainName As String
            Dim strHostName As String

            bDBConnectionOpened = False
            bRecordsetOpened = False
            bSaveProfile = False
            intUpperBound = 0

            ' Only a Nothing list is skipped here. UBound then gives the last index of the array.
            If Not IsNothing(varCompList) Then
                intUpperBound = UBound(varCompList)
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    bDBConnectionOpened = mGlob.OpenConnection(objDBConnection, strDBPathName)
                    If bDBConnectionOpened Then
                        bRecordsetOpened = mGlob.OpenRecordSet(objRecordset, "SELECT * FROM [tblSavedProfileDetails] WHERE 1=2", objDBConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic)
                    End If
                Else
                    bDBConnectionOpened = mGlob.OpenDBConnectionEx(objDBConnection, strDBPathName)
                    If bDBConnectionOpened Then
                        bRecordsetOpened = mGlob.OpenRecordsetEx(objDBConnection, objRecordset, "SELECT * FROM [SCPRCOMPtblSavedProfileDetails] WHERE 1=2")
                    End If
                End If

                If bDBConnectionOpened Then
                    If bRecordsetOpened Then
                        For intCount = 0 To intUpperBound
                            If Len(Trim(varCompList(intCount))) > 0 Then
                                ' InStr from position 1 returns the 1-based index of the first
                                ' backslash, or 0 when there is none. Mid with length pos-1 takes
                                ' the text before it, and Mid from pos+1 takes the rest.
                                iSeparatorPos = InStr(1, varCompList(intCount), "\")
                                If iSeparatorPos <> 0 Then
                                    strDomainName = Mid(varCompList(intCount), 1, iSeparatorPos - 1)
                                    strHostName = Mid(varCompList(intCount), iSeparatorPos + 1)
                                    objRecordset.AddNew()
                                    objRecordset("Profile Name") = strProfileName
                                    objRecordset("Profile Type") = profileType
                                    objRecordset("Domain Name") = strDomainName
                                    objRecordset("Host Name") = strHostName
                                    objRecordset.Update()
                                    bSaveProfile = True
                                End If
                            End If
                        Next

                        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                            mGlob.CloseRecordset(objRecordset, True)
                        Else
                            mGlob.CloseRecordsetEx(objRecordset)
                        End If
                    End If

                    If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        mGlob.CloseConnection(objDBConnection)
                    Else
                        mGlob.CloseDBConnectionEx(objDBConnection)
                    End If
                End If
            End If

ReturnBack:
            SaveSelectedComputerList = bSaveProfile
            If Not objRecordset Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(objRecordset, True)
                Else
                    mGlob.CloseRecordsetEx(objRecordset)
                End If
            End If
            If Not objDBConnection Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objDBConnection)
                Else
                    mGlob.CloseDBConnectionEx(objDBConnection)
                End If
            End If
            Exit Function
ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "SaveSelectedComputerList", Nothing)
            End If
            bSaveProfile = False
            Resume ReturnBack
        End Function
        ''' <summary>
        ''' Counts header rows in the profiles table whose Profile Name equals the given text,
        ''' through DomainDataManager.GetRecordCount. Any nonzero count means True.
        ''' ScanProfileExists uses it as its existence test.
        ''' </summary>
        Private Function DomainExistsInDB(ByVal strDBPathName As String, ByVal DomainName As String) As Boolean
            Dim objKnownDomainInfo As DomainDataManager
            Dim strSelectCriteria As String
            Dim strDBKnownDomainTable As String = String.Empty
            objKnownDomainInfo = New DomainDataManager
            objKnownDomainInfo.AppPath = AppPath
            objKnownDomainInfo.ErrorLogFileName = ErrorLogFileName
            ' The manager receives the paths and this instance as ProfileObject before it is
            ' queried.
            objKnownDomainInfo.ProfileObject = Me

            strSelectCriteria = "[Profile Name]=" & NTFSManagerCommon.mGlob.Quotes(DomainName)
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                strDBKnownDomainTable = "[tblSavedProfiles]"
            Else
                strDBKnownDomainTable = "[SCPRCOMPtblSavedProfiles]"
            End If

            If Not objKnownDomainInfo.GetRecordCount(strDBKnownDomainTable, strDBPathName, strSelectCriteria) = 0 Then
                DomainExistsInDB = True
            Else
                DomainExistsInDB = False
            End If
        End Function
        ''' <summary>
        ''' Raises when the object is uninitialized. Otherwise returns True when the profiles table
        ''' holds a row with exactly this name in the active backend. Obsolete rows count too,
        ''' unlike the list from GetSavedProfiles.
        ''' </summary>
        Public Function ScanProfileExists(ByVal strProfileName As String) As Boolean
            Dim strErrDescription As String
            ScanProfileExists = False
            If IsInitialized() Then
                If Not IsNothing(Trim(strProfileName)) Then
                    ScanProfileExists = DomainExistsInDB(CStr(IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath(dBProfilesFileName, True), "NTFSSecurityManager-" & My.Computer.Name)), strProfileName)
                Else
                    strErrDescription = ERR_MSG_INVALIDPROFILENAME
                    Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
                End If
            Else
                strErrDescription = ERR_MSG_NOINIT
                Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, CLASS_NAME, strErrDescription)
            End If
        End Function
        ''' <summary>
        ''' Counts detail rows matching the profile name, the numeric type and the domain name; one
        ''' or more means the domain belongs to the profile. Errors are logged and treated as not
        ''' found.
        ''' </summary>
        Private Function IsDomainExistsInProfile(ByVal strProfileName As String, ByVal profileType As ScanProfileTypeEnum, ByVal strDomainName As String) As Boolean
            On Error GoTo ErrorHandler
            Dim bDomainExists As Boolean
            Dim RecordCount As Integer
            Dim objCriteriaInfo As DomainDataManager
            Dim strDBProfileTable As String = String.Empty

            objCriteriaInfo = New DomainDataManager
            objCriteriaInfo.AppPath = AppPath
            objCriteriaInfo.ErrorLogFileName = ErrorLogFileName
            objCriteriaInfo.ProfileObject = Me


            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                strDBProfileTable = "[tblSavedProfileDetails]"
            Else
                strDBProfileTable = "[SCPRCOMPtblSavedProfileDetails]"
            End If
            ' The type is concatenated as its number, for example [Profile Type] = 3 for the
            ' with-domains filter.
            RecordCount = objCriteriaInfo.GetRecordCount(strDBProfileTable, CStr(IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath(dBProfilesFileName, True), "NTFSSecurityManager-" & My.Computer.Name)), "[Profile Name] = " & NTFSManagerCommon.mGlob.Quotes(strProfileName) & " AND [Profile Type] = " & profileType & " AND [Domain Name] = " & NTFSManagerCommon.mGlob.Quotes(strDomainName))
            If (RecordCount > 0) Then
                bDomainExists = True
            Else
                bDomainExists = False
            End If
ReturnBack:
            objCriteriaInfo = Nothing
            IsDomainExistsInProfile = bDomainExists
            Exit Function
ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "IsDomainExistsInProfile", Nothing)

            End If
            bDomainExists = False
            Resume ReturnBack
        End Function

        'This function will verify whether profile database tables exists are not
        Private Function ProfileTablesExists() As Boolean
            ' For MDB, only checks that the profiles file exists. For SQL, checks through
            ' CheckSQLExistence that the machine-named database exists, not that its tables do.
            Dim strdbpath As String
            strdbpath = CStr(IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath(dBProfilesFileName, True), "NTFSSecurityManager-" & My.Computer.Name))
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then

                If Len(Dir(strdbpath, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then
                    ProfileTablesExists = False
                Else
                    ProfileTablesExists = True
                End If
            Else

                If Not ScanUtilities.CheckSQLExistence(strdbpath, pErrorLogFileName) Then

                    ProfileTablesExists = False
                Else
                    ProfileTablesExists = True
                End If
            End If
        End Function

        ''' <summary>
        ''' True only when AppPath and the error log name are both set and the profile store is
        ''' present. Most entry points check it, so removing the store after Initialize makes them
        ''' raise spErrorObjectNotInitialized.
        ''' </summary>
        Private Function IsInitialized() As Boolean
            Dim bInitialized As Boolean = False
            If Not ISEmpty(Trim(ProfilesDatabaseName)) Then
                If Not ISEmpty(Trim(pErrorLogFileName)) Then
                    If ProfileTablesExists() Then
                        bInitialized = True
                    End If
                End If
            End If
            IsInitialized = bInitialized
        End Function

        ''' <summary>
        ''' Raises when the object is uninitialized. Otherwise returns True with a name array sorted
        ''' by Profile Name, or False with Nothing when no non-obsolete profile exists or the read
        ''' fails.
        ''' </summary>
        Public Function GetSavedProfiles(ByRef varListOfProfiles As Object) As Boolean
            Dim strErrDescription As String
            GetSavedProfiles = False
            If IsInitialized() Then
                GetSavedProfiles = GetSavedProfileListFromDB(CStr(IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath(dBProfilesFileName, True), "NTFSSecurityManager-" & My.Computer.Name)), varListOfProfiles)
            Else
                strErrDescription = ERR_MSG_NOINIT
                Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, CLASS_NAME, ERR_MSG_NOINIT)
            End If
        End Function

        Private Function GetSavedProfileListFromDB(ByVal strDatabaseName As String, ByRef varListOfProfiles As Object) As Boolean
            On Error GoTo ErrorHandler
            Dim bGetProfiles As Boolean
            Dim bDBConnectionOpened As Boolean
            Dim intCount As Integer
            Dim objDBConnection As Object = Nothing
            Dim objRecordset As Object = Nothing
            Dim bRecordsetOpened As Boolean

            bDBConnectionOpened = False
            bRecordsetOpened = False
            intCount = 0
            If Not IsNothing(varListOfProfiles) Then
                varListOfProfiles = Nothing
            End If
            bGetProfiles = False

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                bDBConnectionOpened = mGlob.OpenConnection(objDBConnection, strDatabaseName)
            Else
                bDBConnectionOpened = mGlob.OpenDBConnectionEx(objDBConnection, strDatabaseName)
            End If

            If bDBConnectionOpened Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    ' The Obsolete test is written per dialect: false for the Access file and 0
                    ' for the SQL bit column.
                    bRecordsetOpened = mGlob.OpenRecordSet(objRecordset, "SELECT [Profile Name] FROM [tblSavedProfiles] WHERE [Obsolete]=false ORDER BY [Profile Name]", objDBConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
                Else
                    bRecordsetOpened = mGlob.OpenRecordsetExWithLocation(objDBConnection, objRecordset, "SELECT [Profile Name] FROM [SCPRCOMPtblSavedProfiles] WHERE [Obsolete]=0 ORDER BY [Profile Name]", mGlob.CursorLocationEnum.adUseClient)
                End If
                If bRecordsetOpened Then
                    If Not objRecordset.EOF Then
                        ' The array is sized from RecordCount and filled in order. The result
                        ' turns True only when at least one row exists.
                        ReDim varListOfProfiles(objRecordset.RecordCount - 1)
                        bGetProfiles = True
                    End If
                    While Not objRecordset.EOF
                        varListOfProfiles(intCount) = objRecordset("Profile Name").Value
                        intCount = intCount + 1
                        objRecordset.MoveNext()
                    End While

                    If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(objRecordset, True)
                    Else
                        mGlob.CloseRecordsetEx(objRecordset)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objDBConnection)
                Else
                    mGlob.CloseDBConnectionEx(objDBConnection)
                End If
            End If

ReturnBack:
            GetSavedProfileListFromDB = bGetProfiles
            If Not objRecordset Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(objRecordset, True)
                Else
                    mGlob.CloseRecordsetEx(objRecordset)
                End If
            End If
            If Not objDBConnection Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objDBConnection)
                Else
                    mGlob.CloseDBConnectionEx(objDBConnection)
                End If
            End If
            Exit Function
ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "GetSavedProfileListFromDB", Nothing)
            End If
            bGetProfiles = False
            Resume ReturnBack
        End Function

        ''' <summary>
        ''' Returns the distinct Domain Name values among the profile's detail rows, in upper case.
        ''' It works for every profile type whose rows carry domain names.
        ''' </summary>
        Private Function GetProfileSelectedDomainList(ByVal strProfileName As Object, ByRef varDomainList As Object) As Boolean
            On Error GoTo ErrorHandler
            Dim bGetDomainList As Boolean
            Dim bDBConnectionOpened As Boolean
            Dim intCount As Short
            Dim objDBConnection As Object = Nothing
            Dim objRecordset As Object = Nothing
            Dim bRecordsetOpened As Boolean
            Dim strDomainName As String
            Dim strDatabaseName As String
            Dim strCriteria As String = String.Empty

            bDBConnectionOpened = False
            bRecordsetOpened = False
            bGetDomainList = False
            intCount = 0
            If Not IsNothing(varDomainList) Then
                varDomainList = Nothing
            End If

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                strCriteria = "SELECT DISTINCT([Domain Name]) FROM [tblSavedProfileDetails] WHERE [Profile Name] = " & NTFSManagerCommon.mGlob.Quotes(strProfileName)
            Else
                strCriteria = "SELECT DISTINCT([Domain Name]) FROM [SCPRCOMPtblSavedProfileDetails] WHERE [Profile Name] = " & NTFSManagerCommon.mGlob.Quotes(strProfileName)
            End If

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                strDatabaseName = mGlob.CurrentPath(dBProfilesFileName, True)
                bDBConnectionOpened = mGlob.OpenConnection(objDBConnection, strDatabaseName)
                If bDBConnectionOpened Then
                    bRecordsetOpened = mGlob.OpenRecordSet(objRecordset, strCriteria, objDBConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
                End If
            Else
                strDatabaseName = "NTFSSecurityManager-" & My.Computer.Name
                bDBConnectionOpened = mGlob.OpenDBConnectionEx(objDBConnection, strDatabaseName)
                If bDBConnectionOpened Then
                    bRecordsetOpened = mGlob.OpenRecordsetExWithLocation(objDBConnection, objRecordset, strCriteria, mGlob.CursorLocationEnum.adUseClient)
                End If
            End If

            If bDBConnectionOpened Then
                If bRecordsetOpened Then
                    If Not objRecordset.EOF Then
                        ReDim varDomainList(objRecordset.RecordCount - 1)
                        While Not objRecordset.EOF
                            ' UCase is applied before Nvl, so a stored "corp" comes back as
                            ' "CORP".
                            strDomainName = NTFSManagerCommon.mGlob.Nvl(UCase(objRecordset("Domain Name").Value), Nothing)
                            varDomainList(intCount) = strDomainName
                            intCount = intCount + 1
                            objRecordset.MoveNext()
                        End While
                        bGetDomainList = True
                    End If

                    If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(objRecordset, True)
                    Else
                        mGlob.CloseRecordsetEx(objRecordset)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objDBConnection)
                Else
                    mGlob.CloseDBConnectionEx(objDBConnection)
                End If
            End If

ReturnBack:
            GetProfileSelectedDomainList = bGetDomainList
            If Not objRecordset Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(objRecordset, True)
                Else
                    mGlob.CloseRecordsetEx(objRecordset)
                End If
            End If
            If Not objDBConnection Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objDBConnection)
                Else
                    mGlob.CloseDBConnectionEx(objDBConnection)
                End If
            End If
            Exit Function
ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "GetProfileSelectedDomainList", Nothing)
            End If
            Resume ReturnBack
        End Function

        ''' <summary>
        ''' For stored-domain types, returns the profile's own distinct domains and raises
        ''' spErrorProfileDomainListReadFailed when none can be read. For
        ''' spTypeGenericOSFilterWithoutDomains, which stores none, it returns the domains reported
        ''' by the helper instead. varEntriesRead receives the count.
        ''' </summary>
        Public Function GetProfileDomainList(ByVal strProfileName As String, ByRef varDomainList As Object, ByRef varEntriesRead As Object) As Boolean
            Dim profileType As ScanProfileTypeEnum
            Dim bGetDomainList As Boolean = False
            Dim strErrDescription As String

            If Not IsNothing(varDomainList) Then
                varDomainList = Nothing
            End If

            If Not IsInitialized() Then
                strErrDescription = ERR_MSG_NOINIT
                Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, CLASS_NAME, strErrDescription)
            End If
            If IsNothing(Trim(strProfileName)) Then
                strErrDescription = ERR_MSG_INVALIDPROFILENAME
                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
            End If
            If Not ScanProfileExists(strProfileName) Then
                strErrDescription = "The profile " & NTFSManagerCommon.mGlob.Quotes(strProfileName) & " was not found."
                Err.Raise(ScanProfileErrorConstants.spErrorProfileNotFound, CLASS_NAME, strErrDescription)
            End If

            If GetProfileType(strProfileName, profileType) Then
                Select Case profileType
                    Case ScanProfileTypeEnum.spTypeImportedComputerList, ScanProfileTypeEnum.spTypeSelectedComputerList, _
                         ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains, ScanProfileTypeEnum.spTypeImportedIPAddressList
                        If GetProfileSelectedDomainList(strProfileName, varDomainList) Then
                            If Not IsNothing(varDomainList) Then
                                ' For example, {"CORP","LAB"} gives a count of 2.
                                varEntriesRead = UBound(varDomainList) + 1
                                bGetDomainList = True
                            End If
                        Else
                            strErrDescription = "Unable to retrieve domain list for " & NTFSManagerCommon.mGlob.Quotes(strProfileName) & " profile."
                            Err.Raise(ScanProfileErrorConstants.spErrorProfileDomainListReadFailed, CLASS_NAME, strErrDescription)
                        End If
                    Case ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains
                        ' GetDomains supplies its own result, so a helper failure returns False
                        ' here without raising.
                        bGetDomainList = GetDomains(varDomainList, varEntriesRead)
                End Select
            End If
            GetProfileDomainList = bGetDomainList
        End Function

        ''' <summary>
        ''' Opens ScanProfilePreviewForm modally for an existing profile and returns True once the
        ''' form closes. Uninitialized state and blank or missing names raise instead.
        ''' </summary>
        Public Function ShowPreview(ByVal strProfileName As String) As Boolean
            Dim bShowPreview As Boolean
            Dim frmPreview As ScanProfilePreviewForm
            Dim strErrDescription As String
            bShowPreview = False

            If Not IsInitialized() Then
                strErrDescription = ERR_MSG_NOINIT
                Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, CLASS_NAME, ERR_MSG_NOINIT)
            End If
            If NTFSManagerCommon.mGlob.ISEmpty(Trim(strProfileName)) Then
                strErrDescription = ERR_MSG_INVALIDPROFILENAME
                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strErrDescription)
            End If

            If ScanProfileExists(strProfileName) Then
                ' IsDialogActive reads True while the preview is open.
                pInvokeInProgress = True
                frmPreview = New ScanProfilePreviewForm
                frmPreview.ProfileObject = Me
                frmPreview.ProfileName = strProfileName
                frmPreview.AppPath = AppPath
                frmPreview.ErrorLogFileName = ErrorLogFileName
                frmPreview.ShowDialog()
                bShowPreview = True
            Else
                strErrDescription = "The profile " & NTFSManagerCommon.mGlob.Quotes(strProfileName) & " was not found."
                Err.Raise(ScanProfileErrorConstants.spErrorProfileNotFound, CLASS_NAME, strErrDescription)
            End If
            ShowPreview = bShowPreview
            pInvokeInProgress = False
            frmPreview = Nothing
        End Function

        ''' <summary>
        ''' Refills objHostInfo from a profile's saved detail rows, adding each entry with code 0.
        ''' strDatabaseName comes from the caller, not from the fixed profile store path. Returns
        ''' True once the rowset was read, even with zero rows.
        ''' </summary>
        Private Function LoadImportedListFromDB(ByVal strProfileName As String, ByVal profileType As ScanProfileTypeEnum, ByVal strDatabaseName As String, ByVal strTableName As String, ByRef objHostInfo As HostInfoStore) As Boolean
            Dim bLoaded As Boolean
            On Error GoTo ErrorHandler
            Dim bDBConnectionOpened As Boolean
            Dim objDBConnection As Object = Nothing
            Dim objRecordset As Object = Nothing
            Dim bRecordsetOpened As Boolean

            bDBConnectionOpened = False
            bRecordsetOpened = False
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                bDBConnectionOpened = mGlob.OpenConnection(objDBConnection, strDatabaseName)
            Else
                bDBConnectionOpened = mGlob.OpenDBConnectionEx(objDBConnection, strDatabaseName)
            End If

            If bDBConnectionOpened Then
                Dim strDomainName As String
                Dim strHostName As String
                Dim strIPAddress As String
                Dim strCriteria As String = "SELECT * FROM " & strTableName & " WHERE [Profile Name] = " & NTFSManagerCommon.mGlob.Quotes(strProfileName)
                ' The collection is cleared only after the connection opened, so a failed open
                ' leaves its previous contents.
                objHostInfo.RemoveAll()
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    bRecordsetOpened = mGlob.OpenRecordSet(objRecordset, strCriteria, objDBConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
                Else
                    bRecordsetOpened = mGlob.OpenRecordsetEx(objDBConnection, objRecordset, strCriteria)
                End If
                If bRecordsetOpened Then
                    While Not objRecordset.EOF
                        ' A NULL IP Address, as on computer-list rows, becomes Nothing.
                        If Not IsDBNull(objRecordset("IP Address").Value) Then
                            strIPAddress = objRecordset("IP Address").Value
                        Else
                            strIPAddress = Nothing
                        End If
                        strDomainName = objRecordset("Domain Name").Value
                        strHostName = objRecordset("Host Name").Value
                        objHostInfo.AddIPAddress(strIPAddress, strDomainName, strHostName, 0, Nothing)
                        objRecordset.MoveNext()
                    End While
                    bLoaded = True
                End If
            End If

ReturnBack:
            ' These close calls run on every exit, including when nothing was opened.
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                mGlob.CloseRecordset(objRecordset, True)
            Else
                mGlob.CloseRecordsetEx(objRecordset)
            End If
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(objDBConnection)
            Else
                mGlob.CloseDBConnectionEx(objDBConnection)
            End If
            LoadImportedListFromDB = bLoaded
            Exit Function
ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "LoadImportedListFromDB", Nothing)
            End If
            bLoaded = False
            Resume ReturnBack
        End Function

        ''' <summary>
        ''' Same as LoadImportedListFromDB, but adds each Domain Name and Host Name pair through
        ''' AddHost with code 0 and ignores the IP column.
        ''' </summary>
        Private Function LoadComputerListFromDB(ByVal strProfileName As String, ByVal profileType As ScanProfileTypeEnum, ByVal strDatabaseName As String, ByVal strTableName As String, ByRef objHostInfo As HostInfoStore) As Boolean
            Dim bLoaded As Boolean
            On Error GoTo ErrorHandler
            Dim bDBConnectionOpened As Boolean
            Dim objDBConnection As Object = Nothing
            Dim objRecordset As Object = Nothing
            Dim bRecordsetOpened As Boolean

            bDBConnectionOpened = False
            bRecordsetOpened = False
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                bDBConnectionOpened = mGlob.OpenConnection(objDBConnection, strDatabaseName)
            Else
                bDBConnectionOpened = mGlob.OpenDBConnectionEx(objDBConnection, strDatabaseName)
            End If

            If bDBConnectionOpened Then
                Dim strDomainName As String
                Dim strHostName As String
                Dim strCriteria As String = "SELECT * FROM " & strTableName & " WHERE [Profile Name] = " & NTFSManagerCommon.mGlob.Quotes(strProfileName)
                objHostInfo.RemoveAll()
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    bRecordsetOpened = mGlob.OpenRecordSet(objRecordset, strCriteria, objDBConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
                Else
                    bRecordsetOpened = mGlob.OpenRecordsetEx(objDBConnection, objRecordset, strCriteria)
                End If
                If bRecordsetOpened Then
                    While Not objRecordset.EOF
                        strDomainName = objRecordset("Domain Name").Value
                        strHostName = objRecordset("Host Name").Value
                        objHostInfo.AddHost(strDomainName, strHostName, 0, Nothing)
                        objRecordset.MoveNext()
                    End While
                    bLoaded = True
                End If
            End If

ReturnBack:
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                mGlob.CloseRecordset(objRecordset, True)
            Else
                mGlob.CloseRecordsetEx(objRecordset)
            End If
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(objDBConnection)
            Else
                mGlob.CloseDBConnectionEx(objDBConnection)
            End If
            LoadComputerListFromDB = bLoaded
            Exit Function
ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "LoadComputerListFromDB", Nothing)
            End If
            bLoaded = False
            Resume ReturnBack
        End Function

        ''' <summary>
        ''' Reads IP addresses from a text file into the destination collection, one delimited field
        ''' at a time. Fields failing IsValidIPAddress are skipped silently. Valid ones are resolved
        ''' to a domain and host; an address that cannot be resolved is still added, with empty
        ''' names and the code and message from the extended error list. Returns True once any
        ''' AddIPAddress succeeds.
        ''' </summary>
        Private Function ImportIPAddressListFromFile(ByVal strFileName As Object, ByRef vardDestinationCollection As Object) As Boolean
            Dim cnt As Short
            On Error GoTo ErrorHandler
            Dim bImportSuccess As Boolean
            Dim intRetCode As Integer
            Dim objHelper As DomainDataManager
            Dim strMsg As String
            Dim strNextLine As String = ""
            Dim strDomainName As String = ""
            Dim strHostName As String = ""
            Dim varExtendedErrList As Object = Nothing

            bImportSuccess = False

            If Len(Trim(CStr(strFileName))) > 0 And Not vardDestinationCollection Is Nothing Then
                objHelper = New DomainDataManager
                objHelper.AppPath = AppPath
                objHelper.ErrorLogFileName = ErrorLogFileName
                vardDestinationCollection.RemoveAll()
                cnt = FreeFile()
                FileOpen(cnt, CStr(strFileName), OpenMode.Input)
                Do While Not EOF(cnt)
                    Input(cnt, strNextLine)
                    intRetCode = 0
                    strMsg = Nothing
                    ' The names are reset for each field, so a failed lookup cannot carry over the
                    ' previous field's domain and host.
                    strDomainName = ""
                    strHostName = ""
                    If objHelper.IsValidIPAddress(strNextLine) Then
                        If Not objHelper.LookupIPAddress(strNextLine, False, strDomainName, strHostName, varExtendedErrList) Then
                            If Not IsNothing(varExtendedErrList) Then
                                intRetCode = varExtendedErrList(0)
                                strMsg = varExtendedErrList(1)
                                ' Cleared so that a later failed lookup which leaves the list
                                ' untouched cannot reuse this code and message.
                                varExtendedErrList = Nothing
                            End If
                        End If
                        If vardDestinationCollection.AddIPAddress(strNextLine, strDomainName, strHostName, intRetCode, strMsg) Then
                            bImportSuccess = True
                        End If
                    End If
                Loop
            End If

ReturnBack:
            ImportIPAddressListFromFile = bImportSuccess
            objHelper = Nothing
            If Not IsNothing(varExtendedErrList) Then
                varExtendedErrList = Nothing
            End If
            If Not cnt = 0 Then FileClose(cnt)
            Exit Function

ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "ImportIPAddressListFromFile", Nothing)
            End If
            bImportSuccess = False
            Resume ReturnBack
        End Function

        ''' <summary>
        ''' Fills varDestination for the two imported profile types, from a text file (varSource is
        ''' the file name) or from a saved profile (varSource is the database name). Other types or
        ''' sources leave it untouched and return False. The wait cursor shows during the work and
        ''' is restored at ReturnBack on every path.
        ''' </summary>
        Friend Function ImportData(ByVal strProfileName As String, ByVal profileType As ScanProfileTypeEnum, ByRef varDestination As Object, ByVal importSource As ScanProfileConstants.ImportDataSource, ByVal varSource As Object) As Boolean
            On Error GoTo ErrorHandler
            Dim bImportSuccess As Boolean = False
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim strTableName As String
            Select Case profileType
                Case ScanProfileTypeEnum.spTypeImportedComputerList
                    If importSource = ScanProfileConstants.ImportDataSource.ImportDataFromTextFile Then
                        bImportSuccess = ImportComputerListFromFile(varSource, varDestination)
                    ElseIf importSource = ScanProfileConstants.ImportDataSource.ImportDataFromDatabase Then
                        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                            strTableName = "[tblSavedProfileDetails]"
                        Else
                            strTableName = "[SCPRCOMPtblSavedProfileDetails]"
                        End If
                        ' Both imported types load through LoadImportedListFromDB, which adds
                        ' entries with AddIPAddress. For computer-list rows the address is
                        ' Nothing.
                        bImportSuccess = LoadImportedListFromDB(strProfileName, profileType, CStr(varSource), strTableName, varDestination)
                    End If
                Case ScanProfileTypeEnum.spTypeImportedIPAddressList
                    If importSource = ScanProfileConstants.ImportDataSource.ImportDataFromTextFile Then
                        bImportSuccess = ImportIPAddressListFromFile(varSource, varDestination)
                    ElseIf importSource = ScanProfileConstants.ImportDataSource.ImportDataFromDatabase Then
                        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                            strTableName = "[tblSavedProfileDetails]"
                        Else
                            strTableName = "[SCPRCOMPtblSavedProfileDetails]"
                        End If
                        bImportSuccess = LoadImportedListFromDB(strProfileName, profileType, CStr(varSource), strTableName, varDestination)
                    End If
            End Select
ReturnBack:
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            ImportData = bImportSuccess
            Exit Function
ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "ImportData", Nothing)
            End If
            bImportSuccess = False
            Resume ReturnBack
        End Function

        Friend Function GetProfileIPAddressList(ByVal strProfileName As String, ByVal strDomainName As String, ByRef varComputerList As Object, ByRef varEntriesRead As Object, ByVal getOption As ScanProfileConstants.AddressInfoKind) As Boolean
            ' For spTypeImportedIPAddressList profiles only, returns the stored entries, with
            ' addresses in brackets when getOption asks for them. Any other type returns False
            ' without an error, and a failed read raises spErrorProfileComputerListReadFailed.
            Dim bGetList As Boolean
            bGetList = False
            varEntriesRead = 0
            If Not IsNothing(varComputerList) Then
                varComputerList = Nothing
            End If
            Dim profileType As ScanProfileTypeEnum
            If GetProfileType(strProfileName, profileType) AndAlso profileType = ScanProfileTypeEnum.spTypeImportedIPAddressList Then
                bGetList = GetProfileSelectedComputerList(strProfileName, profileType, strDomainName, varComputerList, getOption)
                If bGetList Then
                    varEntriesRead = UBound(varComputerList) + 1
                Else
                    Dim strErrDescription As String
                    If IsNothing(Trim(strDomainName)) Then
                        strErrDescription = "Unable to retrieve computer list for" & NTFSManagerCommon.mGlob.Quotes(strProfileName) & " profile."
                    Else
                        strErrDescription = "Unable to retrieve computer list for " & NTFSManagerCommon.mGlob.Quotes(strDomainName) & " domain in " & NTFSManagerCommon.mGlob.Quotes(strProfileName) & " profile."
                    End If
                    Err.Raise(ScanProfileErrorConstants.spErrorProfileComputerListReadFailed, CLASS_NAME, strErrDescription)
                End If
            End If
            GetProfileIPAddressList = bGetList
        End Function
#Region " Helper Methods "

        '*********************************************************************************
        '* NAME:     ValidateCreationDisposition
        '* PURPOSE:  Checks if the supplied creation disposition is an allowed value.
        '* PARAMS:   enumDisposition - Creation disposition to be tested
        '* RETURNS:  True (valid) / False (invalid)
        '*********************************************************************************
        Private Function ValidateCreationDisposition(ByVal enumDisposition As ScanProfileCreationDispositionEnum) As Boolean
            ' And joins the two inequalities, so the test is true only when the value is neither 1
            ' nor 2, such as 0 or 3.
            If ((enumDisposition <> ScanProfileCreationDispositionEnum.spDispositionCreateNew) And _
                (enumDisposition <> ScanProfileCreationDispositionEnum.spDispositionEditExisting)) Then
                ValidateCreationDisposition = False
            Else
                ValidateCreationDisposition = True
            End If
        End Function

        'This function validates the domain list values and returns false, if a domain contains a backslash.
        Private Function IsValidDomainList(ByRef arrDomainList As Object) As Boolean
            ' A Nothing list returns False, the default of the Boolean result. An empty array
            ' returns True because the loop never runs, and a non-array makes UBound raise, which
            ' is logged and gives False. For example, {"CORP","LAB"} passes and {"CORP\LAB"}
            ' fails.
            On Error GoTo ErrorHandler
            Dim stCount As Integer
            Dim bValidDomainList As Boolean = Nothing

            IsValidDomainList = Nothing
            If IsNothing(arrDomainList) Then
                Exit Function
            End If
            bValidDomainList = True

            For stCount = 0 To UBound(arrDomainList)
                If (InStr(arrDomainList(stCount), "\") > 0) Then
                    bValidDomainList = False
                    Exit For
                End If
            Next

ReturnBack:
            IsValidDomainList = bValidDomainList
            Exit Function

ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "IsValidDomainList", Nothing)

            End If
            bValidDomainList = False
            Resume ReturnBack
        End Function
        ''' <summary>
        ''' The opposite test: every entry must contain a backslash. {"CORP\PC1"} passes and
        ''' {"CORP\PC1","PC2"} fails. Nothing gives False, an empty array True, and a non-array
        ''' False through the handler.
        ''' </summary>
        Private Function IsValidComputerList(ByRef arrCompList As Object) As Boolean
            On Error GoTo ErrorHandler
            Dim stCount As Integer
            Dim bValidCompList As Boolean = Nothing

            IsValidComputerList = Nothing
            If IsNothing(arrCompList) Then
                Exit Function
            End If
            bValidCompList = True

            For stCount = 0 To UBound(arrCompList)
                If (InStr(arrCompList(stCount), "\") = 0) Then
                    bValidCompList = False
                    Exit For
                End If
            Next

ReturnBack:
            IsValidComputerList = bValidCompList
            Exit Function

ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "IsValidComputerList", Nothing)

            End If
            bValidCompList = False
            Resume ReturnBack
        End Function

        '* NAME:     ValidateDialogStyle
        '* PURPOSE:  Checks if the supplied dialog style is an allowed value.
        '* PARAMS:   enumDialogResult - Dialog style to be tested
        '* RETURNS:  True (valid) / False (invalid)

        Private Function ValidateDialogStyle(ByVal enumDialogResult As ScanProfileDialogStyleEnum) As Boolean
            ' Valid values are 0, 1 and 2. ShowProfileMgrDialog falls back to ApplyCancel for
            ' anything else.
            If ((enumDialogResult <> ScanProfileDialogStyleEnum.spDialogStyleApplyCancel) And _
                (enumDialogResult <> ScanProfileDialogStyleEnum.spDialogStyleClose) And _
                (enumDialogResult <> ScanProfileDialogStyleEnum.spDialogStyleOKCancel)) Then
                ValidateDialogStyle = False
            Else
                ValidateDialogStyle = True
            End If
        End Function

        '* NAME:     ValidateProfileType
        '* PURPOSE:  Checks if the supplied profile type is within an allowed range of values.
        '* PARAMS:   varProfileType - Profile type to be tested
        '* RETURNS:  True (valid) / False (invalid)
        '*********************************************************************************
        Private Function ValidateProfileType(ByVal varProfileType As ScanProfileTypeEnum) As Boolean
            ' Types 1 to 5 are valid. spTypeUnknown (0) and any other number are not.
            Dim bValidProfileType As Boolean
            Select Case varProfileType
                Case ScanProfileTypeEnum.spTypeImportedComputerList, ScanProfileTypeEnum.spTypeSelectedComputerList, _
                     ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains, ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains, _
                     ScanProfileTypeEnum.spTypeImportedIPAddressList
                    bValidProfileType = True
                Case Else
                    bValidProfileType = False
            End Select
            ValidateProfileType = bValidProfileType
        End Function

        'This is a helper method used to save the imported list from the host info obj.
        Private Function SaveProfileFromHostInfoMgrObject(ByVal strDBPathName As String, ByVal strProfileName As String, ByVal profileType As ScanProfileTypeEnum, ByVal varDataSource As Object, ByRef varHostConnEnum As Object) As Boolean
            ' Replaces the profile's detail rows with the entries of the host info collection. It
            ' deletes the old rows, walks the collection's enumerator, and writes one row per item
            ' with ErrorNumber 0, putting the data source on every row and the address on IP
            ' lists. Returns True once the enumerator opened, even if every item was skipped; a
            ' Nothing collection returns False and deletes nothing.
            Dim bProfileSaved As Boolean
            Dim intEnumHandle As Short
            On Error GoTo ErrorHandler
            Dim bDBConnectionOpened As Boolean
            Dim objDBConnection As Object = Nothing
            Dim objHostInfoItem As HostInfoItem
            Dim objRecordset As Object = Nothing
            Dim bRecordsetOpened As Boolean
            Dim strTableName As String = String.Empty

            bDBConnectionOpened = False
            bRecordsetOpened = False

            If Not varHostConnEnum Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    bDBConnectionOpened = mGlob.OpenConnection(objDBConnection, strDBPathName)
                    strTableName = "[tblSavedProfileDetails]"
                Else
                    bDBConnectionOpened = mGlob.OpenDBConnectionEx(objDBConnection, strDBPathName)
                    strTableName = "[SCPRCOMPtblSavedProfileDetails]"
                End If

                If bDBConnectionOpened Then
                    ' Deleting before inserting makes an edit replace the old list instead of
                    ' adding to it.
                    objDBConnection.Execute("DELETE FROM " & strTableName & "  WHERE [Profile Name] = " & NTFSManagerCommon.mGlob.Quotes(strProfileName), , NTFSManagerCommon.mGlob.adExecuteNoRecords)
                    If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        bRecordsetOpened = mGlob.OpenRecordSet(objRecordset, "SELECT * FROM " & strTableName & " WHERE 1=2", objDBConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic)
                    Else
                        bRecordsetOpened = mGlob.OpenRecordsetEx(objDBConnection, objRecordset, "SELECT * FROM " & strTableName & " WHERE 1=2")
                    End If
                    If bRecordsetOpened Then
                        ' OpenHostInfoEnum sets the handle, and each GetNextHostInfoItem call
                        ' advances it. The handle reads -1 after the last call, and the item
                        ' returned by that call is not written.
                        If varHostConnEnum.OpenHostInfoEnum(intEnumHandle) Then
                            Do
                                objHostInfoItem = varHostConnEnum.GetNextHostInfoItem(intEnumHandle)
                                If intEnumHandle <> -1 Then
                                    ' Items carrying any nonzero ErrorNumber are left out of the
                                    ' saved profile.
                                    If objHostInfoItem.ErrorNumber = 0 Then
                                        objRecordset.AddNew()
                                        objRecordset("Profile Name") = strProfileName
                                        objRecordset("Profile Type") = profileType
                                        objRecordset("Domain Name") = objHostInfoItem.DomainName
                                        objRecordset("Host Name") = objHostInfoItem.HostName
                                        objRecordset("Data Source") = varDataSource
                                        If profileType = ScanProfileTypeEnum.spTypeImportedIPAddressList Then
                                            objRecordset("IP Address") = objHostInfoItem.IPAddress
                                        End If
                                        objRecordset.Update()
                                    End If
                                End If
                                objHostInfoItem = Nothing
                            Loop While intEnumHandle <> -1
                            bProfileSaved = True
                        End If
                    End If
                End If
            End If

ReturnBack:
            ' Closed unconditionally, whether or not the recordset and connection were opened.
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                mGlob.CloseRecordset(objRecordset, True)
            Else
                mGlob.CloseRecordsetEx(objRecordset)
            End If
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(objDBConnection)
            Else
                mGlob.CloseDBConnectionEx(objDBConnection)
            End If
            SaveProfileFromHostInfoMgrObject = bProfileSaved
            Exit Function
ErrorHandler:
            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, Err.Number, Err.Description, "ScanProfile", "SaveProfileFromHostInfoMgrObject", Nothing)
            End If
            bProfileSaved = False
            Resume ReturnBack
        End Function

        Private Function CreateSavedProfilesDatabase(ByVal strDatabaseName As String) As Boolean
            ' Creates the profiles store with its header and detail tables. MDB: acts only when
            ' the file is absent, creating the file and then both tables. SQL: a missing database
            ' is created with both tables; an existing one gets both tables only when the header
            ' table is missing, and counts as success once the connection opens. Profile Name
            ' holds up to 150 characters; domain and host names hold 255.
            On Error GoTo ErrorHandler
            Dim objDBConnection As Object = Nothing
            Dim bDatabaseCreated As Boolean
            Dim intErrNumber As Integer
            Dim strErrDescription As String

            bDatabaseCreated = False
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                ' For MDB an existing file yields False. Initialize calls this only after finding
                ' the file absent.
                If Len(Dir(strDatabaseName, FileAttribute.ReadOnly Or FileAttribute.Hidden)) = 0 Then
                    If ScanUtilities.CreateMDB(strDatabaseName, pErrorLogFileName) Then
                        If mGlob.OpenConnection(objDBConnection, strDatabaseName) Then
                            objDBConnection.Execute("Create table [tblSavedProfiles] ([Profile Name] Text(150), [Profile Type] Number, [Version] Text(20), [Obsolete] YesNo)")
                            objDBConnection.Execute("Create table [tblSavedProfileDetails] ([Profile Name] Text(150), [Profile Type] Number, [OS Type Mask] Number, [Domain Name] Text(255), [Host Name] Text(255), [IP Address] Text(100), [Data Source] Text(255))")
                            bDatabaseCreated = True
                        End If
                    End If
                End If
            Else
                If Not ScanUtilities.CheckSQLExistence(strDatabaseName, pErrorLogFileName) Then
                    If ScanUtilities.CreateSQLDatabase(strDatabaseName, pErrorLogFileName) Then
                        If (mGlob.OpenDBConnectionEx(objDBConnection, strDatabaseName)) Then
                            objDBConnection.Execute("Create table [SCPRCOMPtblSavedProfiles] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Version] nvarchar(20), [Obsolete] bit)")
                            objDBConnection.Execute(("Create table [SCPRCOMPtblSavedProfileDetails] ([Profile Name] nvarchar(150), [Profile Type] Integer, [OS Type Mask] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255), [IP Address] nvarchar(100), [Data Source] nvarchar(255))"))
                            bDatabaseCreated = True
                        End If

                    End If
                Else
                    If (mGlob.OpenDBConnectionEx(objDBConnection, strDatabaseName)) Then
                        ' Only SCPRCOMPtblSavedProfiles is probed. The details table is created
                        ' alongside it under the same condition.
                        If (Not ScanUtilities.ResourceTableExistsSQL(objDBConnection, "SCPRCOMPtblSavedProfiles", pErrorLogFileName)) Then
                            objDBConnection.Execute("Create table [SCPRCOMPtblSavedProfiles] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Version] nvarchar(20), [Obsolete] bit)")
                            objDBConnection.Execute(("Create table [SCPRCOMPtblSavedProfileDetails] ([Profile Name] nvarchar(150), [Profile Type] Integer, [OS Type Mask] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255), [IP Address] nvarchar(100), [Data Source] nvarchar(255))"))
                        End If
                        bDatabaseCreated = True
                    End If

                End If
            End If

ReturnBack:
            CreateSavedProfilesDatabase = bDatabaseCreated
            If Not objDBConnection Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objDBConnection)

                Else
                    mGlob.CloseDBConnectionEx(objDBConnection)
                End If
            End If
            Exit Function
ErrorHandler:
            ' The Err values are copied before the log call, which passes them on.
            intErrNumber = Err.Number
            strErrDescription = Err.Description

            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, intErrNumber, strErrDescription, "ScanProfile", "CreateSavedProfilesDatabase", Nothing)

            End If
            bDatabaseCreated = False
            Resume ReturnBack
        End Function
        Private Function CreateHostListDatabase(ByVal strDatabaseName As String) As Boolean
            ' Same pattern for the host list store: a servers table (domain and host) and a
            ' domains table. The SQL check probes only SCPRCOMPtblServers, and creates both tables
            ' when it is missing. LoadADDomainListforScanProfile adds rows to tblDomains.
            On Error GoTo ErrorHandler
            Dim objDBConnection As Object = Nothing
            Dim bDatabaseCreated As Boolean
            Dim intErrNumber As Integer
            Dim strErrDescription As String

            bDatabaseCreated = False
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                If Len(Dir(strDatabaseName, FileAttribute.ReadOnly Or FileAttribute.Hidden)) = 0 Then
                    If ScanUtilities.CreateMDB(strDatabaseName, pErrorLogFileName) Then
                        If mGlob.OpenConnection(objDBConnection, strDatabaseName) Then
                            objDBConnection.Execute("Create table [tblServers] ([Domain Name] Text(255), [Host Name] Text(255))")
                            objDBConnection.Execute("Create table [tblDomains] ([Domain Name] Text(255))")
                            bDatabaseCreated = True
                        End If
                    End If
                End If
            Else
                If Not ScanUtilities.CheckSQLExistence(strDatabaseName, pErrorLogFileName) Then
                    If ScanUtilities.CreateSQLDatabase(strDatabaseName, pErrorLogFileName) Then
                        If (mGlob.OpenDBConnectionEx(objDBConnection, strDatabaseName)) Then
                            objDBConnection.Execute("Create table [SCPRCOMPtblServers] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))")
                            objDBConnection.Execute(("Create table [SCPRCOMPtblDomains] ([Domain Name] nvarchar(255))"))
                            bDatabaseCreated = True
                        End If

                    End If
                Else
                    If (mGlob.OpenDBConnectionEx(objDBConnection, strDatabaseName)) Then
                        If (Not ScanUtilities.ResourceTableExistsSQL(objDBConnection, "SCPRCOMPtblServers", pErrorLogFileName)) Then
                            objDBConnection.Execute("Create table [SCPRCOMPtblServers] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))")
                            objDBConnection.Execute(("Create table [SCPRCOMPtblDomains] ([Domain Name] nvarchar(255))"))
                        End If
                        bDatabaseCreated = True
                    End If

                End If
            End If
ReturnBack:
            CreateHostListDatabase = bDatabaseCreated
            If Not objDBConnection Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objDBConnection)

                Else
                    mGlob.CloseDBConnectionEx(objDBConnection)
                End If
            End If
            Exit Function
ErrorHandler:
            intErrNumber = Err.Number
            strErrDescription = Err.Description

            If Not NTFSManagerCommon.mGlob.ISEmpty(pErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(pErrorLogFileName, intErrNumber, strErrDescription, "ScanProfile", "CreateHostListDatabase", Nothing)

            End If
            bDatabaseCreated = False
            Resume ReturnBack
        End Function
        Private Sub InitMembers()
            ' Defaults: a Cancel result, no dialog in progress, an unknown profile type, and Flags
            ' at SP_FLAG_TEST_COMPUTER_EXISTENCE (1) until a caller sets 0.
            pResultCode = ScanProfileDialogResultEnum.spDialogResultCancel
            pInvokeInProgress = False
            pProfileType = ScanProfileTypeEnum.spTypeUnknown
            pInvokeFlags = ScanProfileFlagsEnum.SP_FLAG_TEST_COMPUTER_EXISTENCE
        End Sub
#End Region
        Public Enum ServerEnumeration
            BrowserService = 0
            ActiveDirectory = 1
        End Enum

        Private Structure ProfileRecord
            Dim ProfileName As String
            Dim profileType As ScanProfileTypeEnum
            Dim DatbaseName As String
            Dim varProfileContents As Object
        End Structure

        ' ===============
        ' Profile Objects
        ' ===============

        ' Enumerations for the Scan Profile Manager
        ' -----------------------------------------
        'This enumeration describes the creation disposition for the Manager to establish the
        'context of the invocation
        Public Enum ScanProfileCreationDispositionEnum
            ''' <summary>
            ''' The only two values ValidateCreationDisposition accepts. The Create methods compare
            ''' against CreateNew to decide whether to insert a header row.
            ''' </summary>
            spDispositionCreateNew = 1
            spDispositionEditExisting = 2
        End Enum
        ' Enumerations for the Scan Profile Manager
        ' -----------------------------------------
        'This enumeration describes the result code indicating whether the dialog was
        'canceled by the user
        Public Enum ScanProfileDialogResultEnum
            ''' <summary>
            ''' Cancel is 0, so a result nothing ever sets reads as Cancel.
            ''' </summary>
            spDialogResultCancel = 0
            spDialogResultApply = 1
        End Enum

        ' Enumerations for the Scan Profile Manager
        ' -----------------------------------------
        'This enumeration indicates the style & buttons supported by the dialog
        Public Enum ScanProfileDialogStyleEnum
            ''' <summary>
            ''' ValidateDialogStyle accepts exactly these three values, and 0 is the fallback for an
            ''' invalid style.
            ''' </summary>
            spDialogStyleApplyCancel = 0
            spDialogStyleOKCancel = 1
            spDialogStyleClose = 2
        End Enum

        ' Enumerations for the ScanProfile Object
        ' -----------------------------------------
        Public Enum ScanProfileErrorConstants
            ''' <summary>
            ''' Consecutive error numbers, each one above the previous. They reach callers as
            ''' Err.Number through Err.Raise with CLASS_NAME as the source.
            ''' </summary>
            spErrorObjectNotInitialized = -2147221403
            spErrorInvalidArgument = -2147221402
            spErrorDatabaseCreationFailed = -2147221401
            spErrorProfileNotFound = -2147221400
            spErrorProfileSaveFailed = -2147221399
            spErrorImportFailed = -2147221398
            spErrorProfileAlreadyExists = -2147221397
            spErrorProfileComputerListReadFailed = -2147221396
            spErrorProfileDomainListReadFailed = -2147221395
            spErrorProfileOSVersionMaskReadFailed = -2147221394
            spErrorProfileTypeImmutable = -2147221393
        End Enum

        ' Enumerations for the ScanProfile Object
        ' -----------------------------------------
        Public Enum ScanProfileTypeEnum
            ''' <summary>
            ''' These numbers are stored in the Profile Type columns of both tables, so changing
            ''' them would misread profiles already saved.
            ''' </summary>
            spTypeUnknown = 0
            spTypeImportedComputerList = 1
            spTypeSelectedComputerList = 2
            spTypeGenericOSFilterWithDomains = 3
            spTypeGenericOSFilterWithoutDomains = 4
            spTypeImportedIPAddressList = 5
        End Enum

        ' Enumerations for the ScanProfile Object
        ' -----------------------------------------
        Public Enum ScanProfileFlagsEnum
            ''' <summary>
            ''' The Flags setter accepts exactly the range from this first member to the second.
            ''' </summary>
            SP_FLAG_DONT_CHECK_COMPUTER_EXISTENCE = 0
            SP_FLAG_TEST_COMPUTER_EXISTENCE = 1
        End Enum
        Public Enum AuthenticationMode
            WindowsAuthentication = 0
            SQLAuthentication = 1
        End Enum
        Public Enum DatabaseOption
            MDB = 0
            SQL = 1
        End Enum
    End Class
End Namespace
