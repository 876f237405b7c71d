' Manages named domain profiles, which are lists of domain names with a profile type, scan type
' and data source. They are kept either in a local Access file or in a per-computer SQL Server
' database, chosen by ADConnectionManager.BackEndDatabase. Initialize records the application and
' log paths and creates the store and its two tables when they are missing: a header table with
' one row per profile and a details table with one row per domain of a profile. Every public data
' method first confirms through CheckForDomainProfileDB that the store is present. Saving writes
' the detail rows first, replacing existing ones, and adds the header row only for a new profile;
' reads take the type from the header and the domains, scan type and data source from the details.
' Each database helper opens and closes its own connection, most failures are logged to the error
' log file, and a few public methods raise errors with DomainProfileErrorConstants codes instead.
Imports NTFSManagerCommon
Imports ShareSelection

Namespace NTFSManagerDomainScanner

''' <summary>
''' Allows you to manage User Defined Domain Profiles
''' </summary>
''' <remarks></remarks>
Public Class DomainProfile

    ''' <summary>
    ''' Passed as the source name to every WriteToLogFile call and every Err.Raise in the class, so
    ''' log entries and raised errors coming from here can be traced back to this class.
    ''' </summary>
    Private Const CLASS_NAME = "DomScanner-DomainProfile"


    ''' <summary>
    ''' Shown in a message box, or raised with spErrorObjectNotInitialized, whenever
    ''' CheckForDomainProfileDB returns False, that is, whenever the profile store cannot be found.
    ''' It names Initialize because Initialize is the method that creates the store.
    ''' </summary>
    Private Const INITIALIZE_CALLED_ERROR_DESC = "Initialize has not been called."

    ''' <summary>
    ''' The log file specified does not exist or the path name is invalid.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const APPLOG_ERROR_DESCRIPTION = "An invalid log file pathname was passed."

    ''' <summary>
    ''' The app specified does not exist or the path name is invalid.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const APP_ERROR_DESCRIPTION = "An invalid app pathname was passed."


    Private Const PROFILE_LIST_DB_CREATION_FAILED_ERROR_DESC = "Unable to create profile database."


    ''' <summary>
    ''' Used when a profile name is blank after trimming (save and read methods) or Nothing
    ''' (DeleteProfile). The save methods show it and return False; DeleteProfile raises it as
    ''' spErrorInvalidArgument.
    ''' </summary>
    Private Const INVALID_PROFILENAME_ERROR_DESC = "An invalid profile name was passed."


    Private Const INVALID_DISPOSITION_ERROR_DESC = "Invalid disposition value."

    Private Const INVALID_PROFILE_TYPE_ERROR_DESC = "Invalid Profile Type."

    Private Const INVALID_DOMAIN_LIST = "Invalid argument. Expected domain list."

    Private Const IMPORT_INVALID_FILE_NAME = "Invalid input. Expected file name."

    ''' <summary>
    ''' Shown by CreateProfileFromDomainList when its detail rows could not all be written.
    ''' </summary>
    Private Const SAVE_PROFILE_ERROR_DESC = "Unable to save profile details."

    ''' <summary>
    ''' Shown by SaveImportedDomainProfile when replacing the detail rows returns False, which
    ''' happens as soon as any single domain row fails to insert.
    ''' </summary>
    Private Const IMPORT_COMPUTER_LIST_FAIL = "Unable to import computer list. The file is either invalid or does not contain valid entries."


    Private Const INVALID_DOMAIN_NAME = "Invalid domain name."

    Private Const INVALID_VERSIONMASK_FOUND = "The Windows version mask is invalid."


    Private Const CANNOT_CHANGEPROFILETYPE_USER = "Profile type cannot be modified in edit operation."


    ''' <summary>
    ''' Domain profile type
    ''' </summary>
    ''' <remarks>
    ''' This enumeration is used to identify the profile type
    ''' </remarks>
    Public Enum DomainProfileTypeEnum
        ''' <summary>
        ''' Represents a IMPORTED COMPUTER LIST profile
        ''' </summary>
        ''' <remarks></remarks>
        spTypeImportedComputerList = 1

        ''' <summary>
        ''' Represents a SELECTED COMPUTER LIST profile
        ''' </summary>
        ''' <remarks></remarks>
        spTypeSelectedComputerList = 2

    End Enum


    ''' <summary>
    ''' ProfileCreationDisposition
    ''' </summary>
    ''' <remarks>
    ''' This enumeration is used to specify the disposition while saving a profile
    ''' </remarks>
    Public Enum DomainProfileCreationDispositionEnum
        ''' <summary>
        ''' Specifies a NEW profile to be saved
        ''' </summary>
        ''' <remarks></remarks>
        spDispositionCreateNew = 1

        ''' <summary>
        ''' Specifies an EXISTING profile to be updated
        ''' </summary>
        ''' <remarks></remarks>
        spDispositionEditExisting = 2

    End Enum

    ''' <summary>
    ''' Profile Scan Type
    ''' </summary>
    ''' <remarks>
    ''' This enumeration is used to specify how the domains of a profile are scanned
    ''' </remarks>
    Public Enum DomainProfileScanTypeEnum
        ''' <summary>
        ''' Returned by GetProfileScanTypeFromDB when no detail row is found. The values are stored
        ''' as plain integers in the numeric [Scan Type] column, so spTypeAD is written as 2 and
        ''' read back as 2.
        ''' </summary>
        spTypeUnknown = -1
        spTypeBrowserService = 1
        spTypeAD = 2
    End Enum

    ''' <summary>
    ''' Error numbers raised through Err.Raise by GetSavedDomainProfiles and DeleteProfile. Each
    ''' number is an offset from vbObjectError, which keeps these codes in the range reserved for
    ''' object-defined errors.
    ''' </summary>
    Public Enum DomainProfileErrorConstants

        ''' <summary>
        ''' Initialize method has not been called.
        ''' </summary>
        ''' <remarks></remarks>
        spErrorObjectNotInitialized = vbObjectError + 101

        ''' <summary>
        ''' An invalid argument value was passed.
        ''' </summary>
        ''' <remarks></remarks>
        spErrorInvalidArgument = vbObjectError + 102

        ''' <summary>
        ''' The profile list database could not be created
        ''' </summary>
        ''' <remarks></remarks>
        spErrorDatabaseCreationFailed = vbObjectError + 103

        ''' <summary>
        ''' The specified profile was not found in the profile database
        ''' </summary>
        ''' <remarks></remarks>
        spErrorProfileNotFound = vbObjectError + 104

        ''' <summary>
        ''' The profile could not be saved in the profile database
        ''' </summary>
        ''' <remarks></remarks>
        spErrorProfileSaveFailed = vbObjectError + 105

        spErrorImportFailed = vbObjectError + 106

        spErrorProfileAlreadyExists = vbObjectError + 107

        ''' <summary>
        ''' No value is given, so this member takes vbObjectError + 108, one more than
        ''' spErrorProfileAlreadyExists. The three after it follow as +109, +110 and +111, so
        ''' inserting or reordering members here shifts the codes of every member that follows.
        ''' </summary>
        spErrorProfileComputerListReadFailed

        spErrorProfileDomainListReadFailed

        spErrorProfileOSVersionMaskReadFailed

        spErrorProfileTypeImmutable

    End Enum


#Region "Private Declarations"

    ''' <summary>
    ''' Set by Initialize or the AppPath property and handed on to each dialog before it is shown;
    ''' CheckForDomainProfileDB looks at it before checking the store.
    ''' </summary>
    Private m_strAppPath As String
    ''' <summary>
    ''' Log file pathname used by every error path. When ISEmpty reports it empty, the database
    ''' helpers skip logging instead of writing to an unnamed file.
    ''' </summary>
    Private m_strLogFilePathName As String
    Private m_strDatabaseVersionNumber As String

#End Region

    ''' <summary>
    ''' Public Property AppPath 
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    ''' <remarks>
    ''' Identifies the Application Path
    ''' </remarks>
    Public Property AppPath() As String
        Get
            Return m_strAppPath
        End Get
        Set(ByVal Value As String)
            m_strAppPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Public Property ErrorLogFileName 
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    ''' <remarks>
    ''' Identifies the Log file pathname
    ''' </remarks>
    Public Property ErrorLogFileName() As String
        Get
            Return m_strLogFilePathName
        End Get
        Set(ByVal Value As String)
            m_strLogFilePathName = Value
        End Set
    End Property

    Friend Property ProductVersion() As String
        Get
            Return m_strDatabaseVersionNumber
        End Get
        Set(ByVal Value As String)
            m_strDatabaseVersionNumber = Value
        End Set
    End Property


#Region "Fields"


    ''' <summary>
    ''' The current profile type
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ProfileType As DomainProfileTypeEnum


#End Region

    Friend Property ProfileType() As DomainProfileTypeEnum
        Get
            Return m_ProfileType
        End Get
        Set(ByVal Value As DomainProfileTypeEnum)
            m_ProfileType = Value
        End Set
    End Property


    Public iEnumerationMode As Integer = 0
    ''' <summary>
    ''' Displays the ProfileManager dialog box
    ''' </summary>
    ''' <remarks>
    ''' Use this method to display the Profile Manager dialog box
    ''' </remarks>
    Public Sub ShowDomainProfileDialog()
        ' Hands the log and application paths to the manager form before ShowDialog, so the form
        ' works against the same log and application path. ShowDialog blocks until the user closes
        ' the form. Any error is logged under this class and swallowed, so the caller never sees a
        ' failure.
        Try
            Dim frmDomainProfileDialog As New frmDomainProfileManager()
            frmDomainProfileDialog.ErrorLogFileName = ErrorLogFileName
            frmDomainProfileDialog.AppPath = AppPath
            frmDomainProfileDialog.ShowDialog()
            frmDomainProfileDialog = Nothing
            Exit Sub
        Catch ex As Exception
            WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, CLASS_NAME, "ShowDomainProfileDialog", "")
            Exit Sub
        End Try
    End Sub


    ''' <summary>
    ''' Shows the profile manager in apply mode. Only when the user closes it with OK is the form's
    ''' ProfileName copied into strProfileName; on Cancel or an error the caller's variable keeps
    ''' whatever it held before, so callers should preset it and test for a change. Errors are
    ''' logged and not rethrown.
    ''' </summary>
    Public Sub ShowDomainProfileDialogForApply(ByRef strProfileName As String)
        Dim frmDomainProfileDialog As New frmDomainProfileManager()
        Try
            frmDomainProfileDialog.ErrorLogFileName = ErrorLogFileName
            frmDomainProfileDialog.AppPath = AppPath
            frmDomainProfileDialog.ShowApply = True
            If frmDomainProfileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                strProfileName = frmDomainProfileDialog.ProfileName
            End If
            frmDomainProfileDialog = Nothing
            Exit Sub
        Catch ex As Exception
            WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, CLASS_NAME, "ShowDomainProfileDialog", "")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Displays the New Profile dialog box
    ''' </summary>
    ''' <remarks>
    ''' Use this method to display the New Profile dialog box
    ''' </remarks>
    Public Sub ShowDomainNewProfileDialog()
        ' Opens the single-profile form with the create-new disposition, after handing it the log
        ' and application paths. Nothing is returned to the caller, and errors are logged and
        ' swallowed.
        Try
            Dim frmDomainProfileDialog As New frmDomainProfile()
            frmDomainProfileDialog.ErrorLogFileName = ErrorLogFileName
            frmDomainProfileDialog.AppPath = AppPath
            frmDomainProfileDialog.DomainProfileMode = DomainProfileCreationDispositionEnum.spDispositionCreateNew
            frmDomainProfileDialog.ShowDialog()
            frmDomainProfileDialog = Nothing
            Exit Sub
        Catch ex As Exception
            WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, CLASS_NAME, "ShowDomainNewProfileDialog", "")
            Exit Sub
        End Try
    End Sub


    ''' <summary>
    ''' Imports a list of domain names from a text file
    ''' </summary>
    ''' <param name="strFileName">File Name</param>
    ''' <param name="dctValidEntries">Valid Entries</param>
    ''' <param name="dctInvalidEntries">Invalid Entries</param>
    ''' <remarks>
    ''' Use this method to import a list of domain names from a text file
    ''' </remarks>
    Public Sub ImportDomainNamesFromTextFile(ByVal strFileName As String, _
    ByRef dctValidEntries As Dictionary(Of String, String), _
    ByRef dctInvalidEntries As Dictionary(Of String, String))

        Dim iFileNumber As Int16
        Dim strFileEntry As String = String.Empty
        Dim strComputerName As String = String.Empty
        Dim strRemarks As String = String.Empty
        Dim iCounter As Int16 = 0


        Try
            ' FreeFile supplies an unused file number; the Finally block closes it on every exit
            ' path, including when the loop stops through an error.
            iFileNumber = FreeFile()
            ' FileOpen raises if the file is missing or cannot be read. The Catch logs that, and
            ' the method returns with both dictionaries unchanged from how they were passed in.
            FileOpen(iFileNumber, strFileName, OpenMode.Input)

            Do While Not EOF(iFileNumber)
                ' Input reads one delimited field per call, so a line such as CORP,SALES yields
                ' two entries, CORP and SALES, and surrounding quotes are removed. Each field is
                ' then checked on its own.
                Input(iFileNumber, strFileEntry)
                iCounter = 0
                ' Reset for every entry, so a valid name is stored with Nothing as its remark and
                ' an invalid one with the message IsValidDomainName put into strRemarks.
                strRemarks = Nothing
                strComputerName = strFileEntry
                ' Blank fields are skipped entirely and appear in neither dictionary.
                If Not (String.IsNullOrEmpty(strComputerName)) Then
                    ' Example: a file holding CORP on one line and BAD\NAME on the next leaves
                    ' dctValidEntries = {CORP: Nothing} and dctInvalidEntries = {BAD\NAME: the
                    ' backslash message}.
                    If IsValidDomainName(strComputerName, strRemarks) Then
                        ' Duplicates are judged by the comparer of the dictionary the caller
                        ' created; with a default Dictionary that comparison is case-sensitive, so
                        ' CORP and corp are both kept. A second CORP is dropped, and the first
                        ' entry's remark stays.
                        If Not (dctValidEntries.ContainsKey(strComputerName)) Then
                            dctValidEntries.Add(strComputerName, strRemarks)
                        End If
                    Else
                        If Not (dctInvalidEntries.ContainsKey(strComputerName)) Then
                            dctInvalidEntries.Add(strComputerName, strRemarks)
                        End If
                    End If
                End If
            Loop

            Exit Sub

        Catch ex As Exception
            WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, CLASS_NAME, "ImportDomainNamesFromTextFile", "")
            Exit Sub
        Finally
            ' Runs after the Exit Sub in the Try as well as after the Catch, so the file number is
            ' released on both the normal and the error path.
            FileClose(iFileNumber)
        End Try
    End Sub


    ''' <summary>
    ''' Checks a name against a fixed list of rules in order and returns at the first one broken,
    ''' putting that rule's message in strmsg; strmsg is left untouched when the name passes.
    ''' Because the order decides the message, a 20-character name that also contains a backslash
    ''' reports the length rule, not the backslash rule.
    ''' </summary>
    Public Function IsValidDomainName(ByVal strDomainName As String, ByRef strmsg As String) As Boolean
        Dim blnValid As Boolean = False


        Try
            ' The 15-character limit is checked first, so ABCDEFGHIJKLMNOP (16 characters) fails
            ' here. A Nothing argument raises at this Length call; the Catch logs it and the
            ' method returns False with strmsg unchanged.
            If (strDomainName.Length > 15) Then
                strmsg = "Domain name cannot be greater than 15 characters"
                Return blnValid
            End If


            ' Each character test below rejects the listed character wherever it appears in the
            ' name, not only at the start or end.
            If (strDomainName).Contains("\") Then
                strmsg = "Domain name cannot contain backslash (\)"
                Return blnValid
            End If

            If (strDomainName).Contains("/") Then
                strmsg = "Domain name cannot contain slash mark (/)"
                Return blnValid
            End If

            If (strDomainName).Contains(":") Then
                strmsg = "Domain name cannot contain (:)"
                Return blnValid
            End If


            If (strDomainName).Contains("*") Then
                strmsg = "Domain name cannot contain (*)"
                Return blnValid
            End If

            If (strDomainName).Contains("?") Then
                strmsg = "Domain name cannot contain (?)"
                Return blnValid
            End If


            If (strDomainName).Contains("""") Then
                strmsg = "Domain name cannot contain """")"
                Return blnValid
            End If

            If (strDomainName).Contains("<") Then
                strmsg = "Domain name cannot contain (<)"
                Return blnValid
            End If

            If (strDomainName).Contains(">") Then
                strmsg = "Domain name cannot contain  (>)"
                Return blnValid
            End If

            If (strDomainName).Contains("|") Then
                strmsg = "Domain name cannot contain (|)"
                Return blnValid
            End If


            ' Only a leading dot is rejected; dots elsewhere, as in CORP.EAST, pass.
            If (strDomainName).StartsWith(".") Then
                strmsg = "Domain name cannot start with (.)"
                Return blnValid
            End If


            Dim iInd As Integer
            ' Only the space character is tested; a tab or other whitespace character passes this
            ' check.
            iInd = strDomainName.IndexOf(" ")

            If (iInd >= 0) Then
                strmsg = "Domain name cannot contain whitespaces"
                Return blnValid
            End If

            ' Reached for an empty string, because Nothing already raised at the Length check. An
            ' empty name contains none of the rejected characters, so it passes every earlier
            ' test, and this last check is what rejects it.
            If String.IsNullOrEmpty(strDomainName) Then
                strmsg = "Domain name cannot be empty"
                Return blnValid
            End If


            ' Set only when every rule passed. Any unexpected error jumps to the Catch with this
            ' still False, so an error counts as an invalid name.
            blnValid = True


        Catch ex As Exception
            WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, CLASS_NAME, "IsValidDomainName", "")
        End Try

        Return blnValid
    End Function


    ''' <summary>
    ''' Creates the profile database and the required tables if it does not 
    ''' already exist.
    ''' </summary>
    ''' <param name="strDatabaseName">The pathname of the profile database to be created</param>
    ''' <returns>True, if either the profile database already exists or 
    ''' was successfully created along with the required tables. False, 
    ''' otherwise</returns>
    ''' <remarks>
    ''' The database is created only if the pathname passed is valid. However,
    ''' if the database file already exists in the specified location, it is not 
    ''' recreated. Also, the required tables within the database are created only
    ''' if they are not found. The tables and the respective fields are 
    ''' <br />
    ''' tblDomainProfiles (Profile Name C(150), Profile Type N, Version Text(20)), 
    ''' tblDomainProfileDetails (Profile Name Cc (150), Profile Type N, 
    ''' Domain Name Text(255), Data Source Text(255), Scan Type N)<br />
    ''' Clients are not allowed to modify or access the database or the underlying
    ''' tables. Use only the provided interfaces to do the same.
    ''' </remarks>
    Private Function CreateDomainProfilesDatabase(ByVal strDatabaseName As String) As Boolean
        Dim objConnection As Object = Nothing
        Dim blnResult As Boolean
        Dim strErrorString As String
        Dim iErrorNumber As Integer
        Dim blnSuccess As Boolean = False

        ' Any runtime error from here on jumps to ErrTrap. ErrTrap logs the error, forces the
        ' result to False and resumes at ExitProc, so the connection is still closed.
        On Error GoTo ErrTrap

        blnResult = False
        ' Access back end: the file is created and both tables are added only when Dir$ finds no
        ' file at the path, including read-only or hidden ones. If the file is already there, none
        ' of the nested steps run and the result stays False. Initialize calls this only after it
        ' has found no file.
        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
            If (Len(Dir$(strDatabaseName, FileAttribute.ReadOnly Or FileAttribute.Hidden)) = 0) Then
                If (CreateMDB(strDatabaseName, m_strLogFilePathName)) Then
                    If (mGlob.OpenConnection(objConnection, strDatabaseName)) Then

                        ' The header table holds one row per profile (name, type, version). The
                        ' details table holds one row per domain of a profile, with the data
                        ' source and scan type repeated on each row.
                        objConnection.Execute("Create table [tblDomainProfiles] ([Profile Name] Text(150), [Profile Type] Number, [Version] Text(20))")

                        objConnection.Execute("Create table [tblDomainProfileDetails] ([Profile Name] Text(150), [Profile Type] Number, [Domain Name] Text(255), [Data Source] Text(255),[Scan Type] Number)")

                        blnSuccess = True

                    End If
                End If
            End If
        Else
            ' SQL Server back end with the database missing: the database is created first, then
            ' both tables are added under the SCPRDOMAIN-prefixed names that every SQL query in
            ' this class uses.
            If ShareSelection.ScanUtilities.CheckSQLExistence(strDatabaseName, m_strLogFilePathName) = False Then
                If CreateSQLDatabase(strDatabaseName, m_strLogFilePathName) Then
                    If mGlob.OpenDBConnectionEx(objConnection, strDatabaseName) Then

                        objConnection.Execute("Create table [SCPRDOMAINtblDomainProfiles] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Version] nvarchar(20))")

                        objConnection.Execute("Create table [SCPRDOMAINtblDomainProfileDetails] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Data Source] nvarchar(255),[Scan Type] Integer)")

                        blnSuccess = True
                    End If

                End If
            Else

                ' Database already present: only the header table's existence is tested, and both
                ' tables are created together when it is absent, so the two tables are expected to
                ' exist or be missing as a pair. A successful connection counts as success here
                ' even when no table had to be created.
                If mGlob.OpenDBConnectionEx(objConnection, strDatabaseName) Then
                    If ResourceTableExistsSQL(objConnection, "SCPRDOMAINtblDomainProfiles", m_strLogFilePathName) = False Then
                        objConnection.Execute("Create table [SCPRDOMAINtblDomainProfiles] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Version] nvarchar(20))")
                        objConnection.Execute("Create table [SCPRDOMAINtblDomainProfileDetails] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Data Source] nvarchar(255),[Scan Type] Integer)")

                    End If
                    blnSuccess = True
                End If
            End If
        End If

' Shared exit for the normal path and for ErrTrap's Resume. The close helper has to match the back
' end that opened the connection.
ExitProc:

        blnResult = blnSuccess
        If (Not objConnection Is Nothing) Then
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End If
        Return (blnResult)

ErrTrap:

        iErrorNumber = Err.Number
        strErrorString = Err.Description
        If (Not ISEmpty(m_strLogFilePathName)) Then
            WriteToLogFile(m_strLogFilePathName, iErrorNumber, strErrorString, CLASS_NAME, "CreateDomainProfilesDatabase", Nothing)
        End If
        blnSuccess = False
        Resume ExitProc
    End Function

    ''' <summary>
    ''' Saves the Profile information
    ''' </summary>
    ''' <param name="strDatabaseName">The pathname of the profile database to be saved</param>
    ''' <param name="strProfileName">The name of the profile to be saved</param>
    ''' <param name="profileType">The type of the profile to be saved</param>
    ''' <returns>True if successful, otherwise False</returns>
    ''' <remarks>
    ''' A new record is added for the profile
    ''' </remarks>
    Private Function SaveDomainProfileInDB(ByVal strDatabaseName As String _
                                    , ByVal strProfileName As String _
                                    , ByVal profileType As DomainProfileTypeEnum _
                                    , ByVal strVersion As String _
                                    , Optional ByVal blnFromDatabaseUpgradeModule As Boolean = False) As Boolean

        Dim db As Object = Nothing
        Dim rsProfileDetails As Object = Nothing
        Dim blnResult As Boolean
        Dim blnRecordset As Boolean
        Dim blnConnection As Boolean


        On Error GoTo ErrTrap

        blnConnection = False
        blnRecordset = False
        blnResult = False
        ' The connection is opened through the helper that matches the back end, and every later
        ' recordset and close call uses the same back end.
        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
            blnConnection = mGlob.OpenConnection(db, strDatabaseName)
        Else
            blnConnection = mGlob.OpenDBConnectionEx(db, strDatabaseName)
        End If

        If (blnConnection) Then
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                ' WHERE 1=2 matches no rows. It gives an empty recordset that carries the table's
                ' columns and is opened for update, so AddNew can append one header row without
                ' reading existing profiles.
                blnRecordset = mGlob.OpenRecordSet(rsProfileDetails, _
                    "SELECT * FROM [tblDomainProfiles] WHERE 1=2", db, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic)
            Else
                blnRecordset = mGlob.OpenRecordsetEx(db, rsProfileDetails, _
                    "SELECT * FROM [SCPRDOMAINtblDomainProfiles] WHERE 1=2")
            End If

        End If


        If (blnConnection) Then


            If (blnRecordset) Then


                ' AddNew followed by Update inserts exactly one row per call. This method does not
                ' look for an existing row with the same name; both callers test
                ' DomainProfileExists first when creating a new profile.
                rsProfileDetails.AddNew

                rsProfileDetails("Profile Name") = strProfileName

                rsProfileDetails("Profile Type") = profileType

                ' The Version column is left unset when strVersion is empty; both callers pass
                ' 2.2.
                If (Not ISEmpty(strVersion)) Then
                    rsProfileDetails("Version") = strVersion
                End If
                rsProfileDetails.Update
                blnResult = True

                If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                    mGlob.CloseRecordset(rsProfileDetails, True)
                Else
                    mGlob.CloseRecordsetEx(rsProfileDetails)
                End If


            End If

            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                mGlob.CloseConnection(db)
            Else
                mGlob.CloseDBConnectionEx(db)
            End If

        End If

ExitProc:
        ' Reached on both the normal and the error path. The recordset and connection are closed
        ' again here while still referenced, which covers an error that jumped to ErrTrap before
        ' the closes above had run.
        If (Not (rsProfileDetails Is Nothing)) Then
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                mGlob.CloseRecordset(rsProfileDetails, True)
            Else
                mGlob.CloseRecordsetEx(rsProfileDetails)
            End If
        End If

        If (Not (db Is Nothing)) Then
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                mGlob.CloseConnection(db)
            Else
                mGlob.CloseDBConnectionEx(db)
            End If
        End If
        Return (blnResult)

ErrTrap:

        If (Not ISEmpty(m_strLogFilePathName)) Then
            WriteToLogFile(m_strLogFilePathName, Err.Number, Err.Description, CLASS_NAME, "SaveDomainProfileInDB", Nothing)
        End If
        blnResult = False
        Resume ExitProc
    End Function

    ''' <summary>
    ''' Saves the Profile Details of the current profile in the profile database
    ''' </summary>
    ''' <param name="strDatabaseName">The pathname of the profile database to be saved</param>
    ''' <param name="strProfileName">The name of the profile to be saved</param>
    ''' <returns>True if successful, otherwise False</returns>
    ''' <remarks>
    ''' The existing details of the profile are replaced
    ''' </remarks>
    Private Function SaveDomainProfileDetailsInDB(ByVal strDatabaseName As String _
                        , ByVal strProfileName As String _
                        , ByVal profileType As DomainProfileTypeEnum _
                        , ByVal dctDomainList As Dictionary(Of String, String) _
                        , ByVal strdatasource As String _
                        , ByVal ScanType As DomainProfileScanTypeEnum) As Boolean

        Dim db As Object = Nothing
        Dim blnResult As Boolean
        Dim strComputerName As String


        On Error GoTo ErrTrap

        blnResult = False
        ' Existing detail rows for the name are removed first on a short-lived connection, so an
        ' edit replaces the whole domain list instead of merging with it. The delete runs whatever
        ' the profile type is.
        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
            If (mGlob.OpenConnection(db, strDatabaseName)) Then

                db.Execute("DELETE * FROM [tblDomainProfileDetails] WHERE [Profile Name]=" & Quotes(strProfileName))
                CloseConnection(db)
            End If
        Else
            If (mGlob.OpenDBConnectionEx(db, strDatabaseName)) Then
                db.Execute("DELETE FROM [SCPRDOMAINtblDomainProfileDetails] WHERE [Profile Name]=" & Quotes(strProfileName))
                mGlob.CloseDBConnectionEx(db)
            End If
        End If
        ' Only imported-list profiles get new rows here. For any other type the old rows have
        ' already been deleted and the method returns False.
        If (profileType = DomainProfileTypeEnum.spTypeImportedComputerList) Then

            blnResult = True
            ' Each key becomes one row, written by SaveDomainProfileInformation on its own
            ' connection; the dictionary's values (the remarks from the import) are not stored. A
            ' failed row sets the result to False, but the loop continues, so a partial list can
            ' remain. An empty dictionary leaves the profile with no detail rows and still returns
            ' True.
            For Each strComputerName In dctDomainList.Keys
                If Not SaveDomainProfileInformation(strDatabaseName, strProfileName, strComputerName, DomainProfileTypeEnum.spTypeImportedComputerList, strdatasource, ScanType) Then
                    blnResult = False
                End If

            Next

        End If


ExitProc:
        If (Not (db Is Nothing)) Then
            CloseConnection(db)
        End If
        Return (blnResult)

ErrTrap:

        If (Not ISEmpty(m_strLogFilePathName)) Then
            WriteToLogFile(m_strLogFilePathName, Err.Number, Err.Description, CLASS_NAME, "SaveDomainProfileDetailsInDB", Nothing)
        End If
        blnResult = False
        Resume ExitProc
    End Function

    ''' <summary>
    ''' Checks if a given profile name exists in the profile database
    ''' </summary>
    ''' <param name="strDatabaseName">The pathname of the profile database</param>
    ''' <param name="strProfileName">The profile name whose existence needs to be checked </param>
    ''' <returns>True, if the profile exists, False otherwise</returns>
    ''' <remarks></remarks>
    Private Function DomainProfileExistsInDB(ByVal strDatabaseName As String, ByVal strProfileName As String) As Boolean
        Dim blnResult As Boolean
        Dim strCriteria As String
        Dim strTableName As String = String.Empty

        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
            strCriteria = "[Profile Name]=" & Quotes(strProfileName)
            strTableName = "[tblDomainProfiles]"
        Else
            strCriteria = "[Profile Name]=" & Quotes(strProfileName)
            strTableName = "[SCPRDOMAINtblDomainProfiles]"
        End If
        ' Any nonzero count means the name is taken, so a name stored twice still reads as one
        ' existing profile. Whether the match ignores case depends on the comparison rules of the
        ' back-end database.
        If (mGlob.GetRecordCount(strTableName, strDatabaseName, strCriteria) <> 0) Then
            blnResult = True
        Else
            blnResult = False
        End If
        Return (blnResult)
    End Function
    ''' <summary>
    ''' Checks if the profile database is present
    ''' </summary>
    ''' <returns>True, if it is present. False, otherwise</returns>
    ''' <remarks>
    ''' The profile database is DomainProfiles.dat (if MS Access is used) or
    ''' the NTFSSecurityManager database of this computer (if Sql Server is used).
    ''' </remarks>
    Private Function IsDomainProfileDBReady() As Boolean
        Dim blnExists As Boolean
        Dim strDatabasePath As String
        Dim strCaptionText As String = "DomainProfiles.dat"

        ' IIf evaluates both branches, so CurrentPath runs even on the SQL back end. The value
        ' kept is either the DomainProfiles.dat path or a database name built from the machine
        ' name, such as NTFSSecurityManager-WS01 on a computer called WS01. The public methods
        ' rebuild this same pair of locations each time.
        strDatabasePath = IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, CurrentPath(strCaptionText, True), "NTFSSecurityManager-" & My.Computer.Name)
        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
            ' Dir$ with these attributes also finds read-only, hidden and system files; an empty
            ' result means there is no file.
            If (Len(Dir$(strDatabasePath, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0) Then
                blnExists = False
            Else
                blnExists = True
            End If
        Else
            ' On SQL Server only the database itself is tested here, not its tables; Initialize is
            ' the method that checks for the header table.
            If ShareSelection.ScanUtilities.CheckSQLExistence(strDatabasePath, m_strLogFilePathName) = False Then
                blnExists = False
            Else
                blnExists = True
            End If
        End If

        Return (blnExists)
    End Function

    ''' <summary>
    ''' Checks whether the profile database exists or not
    ''' </summary>
    ''' <returns>True, if exists, otherwise False</returns>
    ''' <remarks>
    ''' </remarks>
    Private Function CheckForDomainProfileDB() As Boolean
        Dim blnResult As Boolean
        blnResult = False

        If (Microsoft.VisualBasic.IsNothing(Trim(m_strAppPath))) Then
            GoTo ExitProc
        End If

        If (Microsoft.VisualBasic.IsNothing(Trim(m_strLogFilePathName))) Then
            GoTo ExitProc
        End If

        ' The decisive test is whether the store exists; True is returned only after this check
        ' passes.
        If (Not IsDomainProfileDBReady()) Then
            GoTo ExitProc

        End If

        blnResult = True
ExitProc:
        Return (blnResult)

    End Function


    ''' <summary>
    ''' Checks if a given profile exists
    ''' </summary>
    ''' <param name="strProfileName">The profile name</param>
    ''' <returns>True, if the profile exists, False otherwise</returns>
    ''' <remarks></remarks>
    Public Function DomainProfileExists(ByVal strProfileName As String) As Boolean
        Dim blnResult As Boolean

        blnResult = False
        ' Returns False both when the store is missing and when the name is missing, without
        ' showing a message, so a caller sees the same result as for a profile that simply does
        ' not exist.
        If (CheckForDomainProfileDB()) Then
            If Not (Microsoft.VisualBasic.IsNothing(Trim(strProfileName))) Then
                blnResult = DomainProfileExistsInDB(IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, CurrentPath("DomainProfiles.dat", True), _
                    "NTFSSecurityManager-" & My.Computer.Name), strProfileName)

            Else
                blnResult = False
            End If
        Else
            blnResult = False
        End If
        Return (blnResult)
    End Function


    ''' <summary>
    ''' Saves a domain of the current profile in the profile database
    ''' </summary>
    ''' <param name="strDatabaseName">The pathname of the profile database to be saved</param>
    ''' <param name="strProfileName">The name of the profile to be saved</param>
    ''' <returns>True if successful, otherwise False</returns>
    ''' <remarks>
    ''' A new record is added for the domain
    ''' </remarks>
    Private Function SaveDomainProfileInformation(ByVal strDatabaseName As String _
                        , ByVal strProfileName As String _
                        , ByVal strDomainName As String _
                        , ByVal profileType As DomainProfileTypeEnum _
                        , ByVal strdatasource As String _
                        , ByVal ScanType As Integer) As Boolean

        Dim blnSuccess As Boolean
        Dim iScanTypeFlag As Int16

        Dim db As Object = Nothing
        Dim rsProfileDetails As Object = Nothing
        Dim blnResult As Boolean
        Dim blnRecordset As Boolean
        Dim strTableName As String = String.Empty



        On Error GoTo ErrTrap

        blnResult = False
        blnRecordset = False
        ' The table name is chosen together with the connection, so the insert below targets the
        ' Access or the SQL details table to match the back end.
        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
            blnResult = mGlob.OpenConnection(db, strDatabaseName)
            strTableName = "[tblDomainProfileDetails]"
        Else
            blnResult = mGlob.OpenDBConnectionEx(db, strDatabaseName)
            strTableName = "[SCPRDOMAINtblDomainProfileDetails]"
        End If

        If (blnResult) Then
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                ' The same empty WHERE 1=2 recordset as in the header save, here on the details
                ' table, used only to append one row.
                blnRecordset = mGlob.OpenRecordSet(rsProfileDetails, _
                    "SELECT * FROM " & strTableName & " WHERE 1=2", db, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic)
            Else
                blnRecordset = mGlob.OpenRecordsetEx(db, rsProfileDetails, _
                    "SELECT * FROM " & strTableName & " WHERE 1=2")

            End If

            If (blnRecordset) Then
                If Not (iScanTypeFlag = -1) Then
                    rsProfileDetails.AddNew

                    ' One row carries the profile name and type, the domain, the data source and
                    ' the scan type. The calling loops pass the same data source and scan type for
                    ' every domain of a profile.
                    rsProfileDetails("Profile Name") = strProfileName

                    rsProfileDetails("Profile Type") = profileType

                    rsProfileDetails("Domain Name") = strDomainName

                    rsProfileDetails("Data Source") = strdatasource


                    rsProfileDetails("Scan Type") = ScanType


                    rsProfileDetails.Update
                End If

                ' Success means the recordset opened and the insert ran. An error inside AddNew or
                ' Update jumps to ErrTrap before this line, so the result then stays at its
                ' default of False.
                blnSuccess = True

            End If
        End If


ExitProc:
        ' Closing runs on both paths without checking whether the recordset or connection were
        ' ever opened.
        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
            mGlob.CloseRecordset(rsProfileDetails, True)
            mGlob.CloseConnection(db)
        Else
            mGlob.CloseRecordsetEx(rsProfileDetails)
            mGlob.CloseDBConnectionEx(db)
        End If

        Return (blnSuccess)

ErrTrap:

        If (Not ISEmpty(m_strLogFilePathName)) Then
            WriteToLogFile(m_strLogFilePathName, Err.Number, Err.Description, CLASS_NAME, "SaveDomainProfileInformation", Nothing)
        End If
        blnSuccess = False
        Resume ExitProc
    End Function

    ''' <summary>
    ''' Saves a profile from an imported list of domain names
    ''' </summary>
    ''' <param name="strProfileName">name of the profile</param>
    ''' <param name="profileType">profile type. Must be spTypeImportedComputerList</param>
    ''' <param name="creationDisposition">Specifies if the profile must be edited
    ''' or a new profile must be created</param>
    ''' <param name="strDataSource">The data source of the imported list</param>
    ''' <param name="dctDomainList">list of Domain Names to be added to the profile</param>
    ''' <param name="ScanType">The scan type of the profile</param>
    ''' <returns>True, if successful, otherwise false</returns>
    ''' <remarks></remarks>
    Friend Function SaveImportedDomainProfile(ByVal strProfileName As String _
                    , ByVal profileType As DomainProfileTypeEnum _
                    , ByVal creationDisposition As DomainProfileCreationDispositionEnum _
                    , ByVal strDataSource As String _
                    , ByVal dctDomainList As Dictionary(Of String, String) _
                    , ByVal ScanType As DomainProfileScanTypeEnum) As Boolean

        Dim blnSuccess As Boolean = False
        Dim blnResult As Boolean = False
        Dim strProfilePath As String
        Dim strMessage As String

        ' The checks run in order, and the first one that fails shows a message box and leaves the
        ' result False: the store must be present, the name must not be blank, and the type must
        ' be spTypeImportedComputerList.
        If (Not (CheckForDomainProfileDB())) Then
            strMessage = INITIALIZE_CALLED_ERROR_DESC
            MessageBox.Show(strMessage, "Domain Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ElseIf (String.IsNullOrEmpty(Trim(strProfileName))) Then
            strMessage = INVALID_PROFILENAME_ERROR_DESC
            MessageBox.Show(strMessage, "Domain Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ElseIf profileType <> DomainProfileTypeEnum.spTypeImportedComputerList Then
            strMessage = INVALID_PROFILE_TYPE_ERROR_DESC
            MessageBox.Show(strMessage, "Domain Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                strProfilePath = CurrentPath("DomainProfiles.dat", True)
            Else
                strProfilePath = "NTFSSecurityManager-" & My.Computer.Name
            End If

            ' A name clash matters only when creating. With spDispositionEditExisting the detail
            ' rows are replaced even if no profile of that name exists yet, and no header row is
            ' added for it.
            If (creationDisposition = DomainProfileCreationDispositionEnum.spDispositionCreateNew AndAlso DomainProfileExists(strProfileName)) Then
                strMessage = "A Profile called " & Quotes(strProfileName) & " already exists."
                MessageBox.Show(strMessage, "Domain Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                ' Details are written before the header, so a failed detail save adds no header
                ' for a new profile; detail rows inserted before the failure stay in the table.
                blnSuccess = SaveDomainProfileDetailsInDB(strProfilePath, strProfileName, profileType, dctDomainList, strDataSource, ScanType)
                If (blnSuccess) Then
                    If (creationDisposition = DomainProfileCreationDispositionEnum.spDispositionCreateNew) Then
                        ' The header row is created only for a new profile, so an edit keeps the
                        ' original header, including its profile type and version. Every new
                        ' profile is written with version 2.2.
                        blnSuccess = SaveDomainProfileInDB(strProfilePath, strProfileName, profileType, "2.2", False)
                    End If
                Else
                    strMessage = IMPORT_COMPUTER_LIST_FAIL
                    MessageBox.Show(strMessage, "Domain Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                blnResult = blnSuccess
            End If
        End If

        Return (blnResult)
    End Function

#Region "Methods and functions for Profile Manager"

    ''' <summary>
    ''' Creates a new Profile from a list of selected domains
    ''' </summary>
    ''' <param name="strProfileName">name of the profile</param>
    ''' <param name="profileType">profile type. One of the values from the 
    ''' DomainProfileTypeEnum enumeration</param>
    ''' <param name="creationDisposition">The disposition.. Spcifies if the 
    ''' specified profile must be edited or a new profile must be created. 
    ''' One of the values from the DomainProfileCreationDispositionEnum 
    ''' enumeration</param>
    ''' <param name="DomainList">list of Domain Names to be added to the 
    ''' profile</param>
    ''' <returns>True, if successful, otherwise false</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function CreateProfileFromDomainList(ByVal strProfileName As String _
                    , ByVal profileType As DomainProfileTypeEnum _
                    , ByVal creationDisposition As DomainProfileCreationDispositionEnum _
                    , ByRef DomainList As List(Of String) _
                    , ByVal ScanType As DomainProfileScanTypeEnum) As Boolean

        Dim strMessage As String
        Dim blnSuccess As Boolean = False
        Dim blnResult As Boolean = False
        Dim strProfilePath As String


        ' The same checks as the imported save, but each one returns False right after its
        ' message: the store must exist, the name must not be blank, and the type must be
        ' spTypeSelectedComputerList.
        If (Not (CheckForDomainProfileDB())) Then
            strMessage = INITIALIZE_CALLED_ERROR_DESC
            MessageBox.Show(strMessage, "Domain Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return (blnResult)
        End If

        If (String.IsNullOrEmpty(Trim(strProfileName))) Then
            strMessage = INVALID_PROFILENAME_ERROR_DESC
            MessageBox.Show(strMessage, "Domain Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return (blnResult)
        End If


        If profileType <> DomainProfileTypeEnum.spTypeSelectedComputerList Then
            strMessage = INVALID_PROFILE_TYPE_ERROR_DESC
            MessageBox.Show(strMessage, "Domain Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return (blnResult)
        End If


        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
            strProfilePath = CurrentPath("DomainProfiles.dat", True)
        Else
            strProfilePath = "NTFSSecurityManager-" & My.Computer.Name
        End If

        ' Example: creating a profile named Branch when Branch already exists shows the
        ' already-exists message and returns False with nothing written. Editing Branch instead
        ' replaces its detail rows and leaves its header row as it is.
        If (creationDisposition = DomainProfileCreationDispositionEnum.spDispositionCreateNew) Then
            If (DomainProfileExists(strProfileName)) Then
                strMessage = "A Profile called " & Quotes(strProfileName) & " already exists."
                MessageBox.Show(strMessage, "Domain Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return (blnResult)
            End If
        End If

        ' DomainList is passed ByRef but only read; each entry becomes one detail row with no data
        ' source.
        blnSuccess = SaveDomainProfDetailsForDomainList(strProfilePath, strProfileName, profileType, DomainList, ScanType)


        If (blnSuccess) Then
            If (creationDisposition = DomainProfileCreationDispositionEnum.spDispositionCreateNew) Then
                blnSuccess = SaveDomainProfileInDB(strProfilePath, strProfileName, profileType, "2.2", False)
            End If
        Else

            strMessage = SAVE_PROFILE_ERROR_DESC
            MessageBox.Show(strMessage, "Domain Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        blnResult = blnSuccess
        Return (blnResult)
    End Function


    ''' <summary>
    ''' Initializes the object and creates the profile database if it does not exist
    ''' </summary>
    ''' <param name="strAppPath">The application path</param>
    ''' <param name="strLogFilePathName">The log file pathname</param>
    ''' <param name="strProductVersionNumber">The product version number</param>
    ''' <returns>True if the profile database is available, otherwise False</returns>
    ''' <remarks></remarks>
    Public Function Initialize(ByVal strAppPath As String _
                    , ByVal strLogFilePathName As String _
                    , Optional ByVal strProductVersionNumber As String = "") As Boolean

        Dim blnExists As Boolean
        Dim blnResult As Boolean
        Dim blnSuccess As Boolean = False
        Dim strMessage As String

        blnExists = False
        blnResult = False
        blnSuccess = False
        ' The paths are stored before anything else, so the database helpers called below can log
        ' to the given file.
        AppPath = strAppPath
        ErrorLogFileName = strLogFilePathName

        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
            ' Access: the existence of the file is the test. SQL Server: the presence of the
            ' header table in the per-computer database is the test, so a database without that
            ' table also leads to creation.
            If (Len(Dir$(CurrentPath("DomainProfiles.dat", True), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0) Then
                blnExists = False
            Else
                blnExists = True
            End If
        Else
            blnExists = CheckProfileTableExistence("NTFSSecurityManager-" & My.Computer.Name, m_strLogFilePathName, "SCPRDOMAINtblDomainProfiles")
        End If

        If (Not blnExists) Then
            ' On SQL Server the creation routine adds only what is missing. For Access it is
            ' reached only here, after the file was not found.
            blnSuccess = CreateDomainProfilesDatabase(IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, CurrentPath("DomainProfiles.dat", True), _
                    "NTFSSecurityManager-" & My.Computer.Name))
            If (Not blnSuccess) Then
                strMessage = PROFILE_LIST_DB_CREATION_FAILED_ERROR_DESC
                If (Not ISEmpty(m_strLogFilePathName)) Then
                    ' The failure is logged here as well as inside the creation routine, which
                    ' logs its own error before returning False.
                    WriteToLogFile(m_strLogFilePathName, Err.Number, strMessage, CLASS_NAME, "Initialize", Nothing)
                End If
            End If
        Else
            ' Returns True without touching the store when it is already there. Call this first,
            ' because every other public data method looks for the store and otherwise reports
            ' that Initialize has not been called.
            blnSuccess = True
        End If

        Return (blnSuccess)
    End Function


    ''' <summary>
    ''' Saves the domain list of the current profile in the profile database
    ''' </summary>
    ''' <param name="strDatabaseName">The pathname of the profile database to be saved</param>
    ''' <param name="strProfileName">The name of the profile to be saved</param>
    ''' <returns>True if successful, otherwise False</returns>
    ''' <remarks>
    ''' The existing details of the profile are replaced
    ''' </remarks>
    Private Function SaveDomainProfDetailsForDomainList(ByVal strDatabaseName As String _
                        , ByVal strProfileName As String _
                        , ByVal profileType As DomainProfileTypeEnum _
                        , ByVal DomainList As List(Of String) _
                        , ByVal ScanType As DomainProfileScanTypeEnum) As Boolean

        Dim db As Object = Nothing
        Dim blnResult As Boolean
        Dim strDomainName As String


        On Error GoTo ErrTrap

        blnResult = False
        ' Old detail rows are deleted for every type except imported lists, and new rows are then
        ' written only for selected lists, so for a selected-list profile the whole domain list is
        ' replaced.
        If Not (profileType = DomainProfileTypeEnum.spTypeImportedComputerList) Then
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                If (mGlob.OpenConnection(db, strDatabaseName)) Then
                    db.Execute("DELETE * FROM [tblDomainProfileDetails] WHERE [Profile Name]=" & Quotes(strProfileName))
                    CloseConnection(db)
                End If
            Else
                If (mGlob.OpenDBConnectionEx(db, strDatabaseName)) Then
                    db.Execute("DELETE FROM [SCPRDOMAINtblDomainProfileDetails] WHERE [Profile Name]=" & Quotes(strProfileName))
                    mGlob.CloseDBConnectionEx(db)
                End If
            End If
        End If
        If (profileType = DomainProfileTypeEnum.spTypeSelectedComputerList) Then

            blnResult = True
            ' Each entry becomes one row with an empty data source and the given scan type.
            ' Repeated entries are inserted once each: the list {CORP, SALES, CORP} gives three
            ' rows, and GetProfileSelectedDomainList later returns CORP and SALES once each.
            For Each strDomainName In DomainList
                If Not SaveDomainProfileInformation(strDatabaseName, strProfileName, strDomainName, DomainProfileTypeEnum.spTypeImportedComputerList, "", ScanType) Then
                    ' A failed insert sets the result to False, but the remaining names are still
                    ' written.
                    blnResult = False
                End If

            Next

        End If


ExitProc:
        If (Not (db Is Nothing)) Then
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                mGlob.CloseConnection(db)
            Else
                mGlob.CloseDBConnectionEx(db)
            End If
        End If
        Return (blnResult)

ErrTrap:

        If (Not ISEmpty(m_strLogFilePathName)) Then
            WriteToLogFile(m_strLogFilePathName, Err.Number, Err.Description, CLASS_NAME, "SaveDomainProfDetailsForDomainList", Nothing)
        End If
        blnResult = False
        Resume ExitProc
    End Function

    ''' <summary>
    ''' Retrieves the List of domain names included in the specified profile
    ''' </summary>
    ''' <param name="strProfileName">The name of the profile for which the Domain
    ''' list is requested</param>
    ''' <param name="DomainList">The list of Domain names</param>
    ''' <returns>True if successful, otherwise False</returns>
    ''' <remarks>
    ''' </remarks>

    Public Function GetProfileDomainList(ByVal strProfileName As String _
                        , ByRef DomainList As List(Of String)) As Boolean

        Dim strMessage As String
        Dim blnResult As Boolean
        Dim blnSuccess As Boolean
        Dim profileType As DomainProfileTypeEnum

        blnResult = False
        blnSuccess = False

        ' The caller's list must not be Nothing, since Count is read with no error handler in this
        ' method. It is emptied so the result holds only this profile's domains.
        If DomainList.Count > 0 Then
            DomainList.Clear()
        End If

        ' These three checks only show a message and none of them returns, so execution continues
        ' to GetProfileType, which shows the same checks again.
        If (Not (CheckForDomainProfileDB())) Then
            strMessage = INITIALIZE_CALLED_ERROR_DESC
            MessageBox.Show(strMessage, "Domain Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        If (Microsoft.VisualBasic.IsNothing(Trim(strProfileName))) Then
            strMessage = INVALID_PROFILENAME_ERROR_DESC
            MessageBox.Show(strMessage, "Domain Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If


        If Not (DomainProfileExists(strProfileName)) Then
            strMessage = "The profile " & Quotes(strProfileName) & " was not found."
            MessageBox.Show(strMessage, "Domain Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        If (GetProfileType(strProfileName, profileType)) Then

            ' The two empty Case arms let both known types fall through to the domain lookup; any
            ' other stored type value skips to ExitProc and returns False.
            Select Case profileType

                Case DomainProfileTypeEnum.spTypeImportedComputerList

                Case DomainProfileTypeEnum.spTypeSelectedComputerList

                Case Else
                    GoTo ExitProc
            End Select

            ' Resolves to the List(Of String) overload, whose parameter types match exactly. It
            ' returns False when the profile has no detail rows, which leads to the retrieval
            ' message.
            If (GetProfileSelectedDomainList(strProfileName, DomainList)) Then
                blnSuccess = True
            Else
                strMessage = "Unable to retrieve domain list for " & Quotes(strProfileName) & " profile."
                MessageBox.Show(strMessage, "Domain Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If

ExitProc:
        blnResult = blnSuccess
        Return (blnResult)
    End Function

    ''' <summary>
    ''' Retrieves the profile type of the specified profile
    ''' </summary>
    ''' <param name="strProfileName">The name of the profile whose profile type
    ''' is in question</param>
    ''' <param name="profileType">Variable to hold the retrieved value</param>
    ''' <returns>True if successful, otherwise False</returns>
    ''' <remarks>
    ''' This methods will retrieve the profile type of the specified profile.
    ''' </remarks>
    Public Function GetProfileType(ByVal strProfileName As String _
                    , ByRef profileType As DomainProfileTypeEnum) As Boolean

        Dim strMessage As String
        Dim blnResult As Boolean
        Dim blnSuccess As Boolean

        blnResult = False
        blnSuccess = False

        ' Assigning Nothing to the enum sets it to 0, which matches no member; the caller gets 0
        ' back when the type cannot be read.
        profileType = Nothing

        ' As in GetProfileDomainList, these checks show messages but do not stop the lookup below.
        If (Not (CheckForDomainProfileDB())) Then
            strMessage = INITIALIZE_CALLED_ERROR_DESC
            MessageBox.Show(strMessage, "Domain Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        If (Microsoft.VisualBasic.IsNothing(Trim(strProfileName))) Then
            strMessage = INVALID_PROFILENAME_ERROR_DESC
            MessageBox.Show(strMessage, "Domain Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        If Not (DomainProfileExists(strProfileName)) Then
            strMessage = "The profile " & Quotes(strProfileName) & " was not found."
            MessageBox.Show(strMessage, "Domain Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        ' The result comes only from the database read: True when a header row for the name was
        ' found.
        blnSuccess = GetProfileTypeFromDB(IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, CurrentPath("DomainProfiles.dat", True), "NTFSSecurityManager-" & My.Computer.Name) _
            , strProfileName, profileType)

        blnResult = blnSuccess
        Return (blnResult)
    End Function


    ''' <summary>
    ''' Retrieves the profile type of the specified profile from the profile database
    ''' </summary>
    ''' <param name="strDatabaseName">The pathname of the profile database</param>
    ''' <param name="strProfileName">The name of the profile</param>
    ''' <param name="profileType">Profile Type Value</param>
    ''' <returns>True if successful, otherwise False</returns>
    ''' <remarks>
    ''' </remarks>
    Private Function GetProfileTypeFromDB(ByVal strDatabaseName As String _
                        , ByVal strProfileName As String _
                        , ByRef profileType As DomainProfileTypeEnum) As Boolean

        Dim db As Object = Nothing
        Dim rsProfileDetails As Object = Nothing
        Dim blnResult As Boolean
        Dim blnRecordset As Boolean
        Dim blnTypeRetrieved As Boolean

        On Error GoTo ErrTrap

        blnResult = False
        blnRecordset = False
        blnTypeRetrieved = False

        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
            blnResult = mGlob.OpenConnection(db, strDatabaseName)
        Else
            blnResult = mGlob.OpenDBConnectionEx(db, strDatabaseName)
        End If

        ' When the connection fails, nothing inside this block runs and ExitProc returns False.
        If (blnResult) Then

            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                ' The type is read from the first matching header row only, on a read-only
                ' forward-only cursor.
                blnRecordset = mGlob.OpenRecordSet(rsProfileDetails, _
                "SELECT [Profile Type] FROM [tblDomainProfiles] WHERE [Profile Name]=" & _
                                                    Quotes(strProfileName), db, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            Else
                blnRecordset = mGlob.OpenRecordsetEx(db, rsProfileDetails, _
                "SELECT [Profile Type] FROM [SCPRDOMAINtblDomainProfiles] WHERE [Profile Name]=" & _
                                                    Quotes(strProfileName))

            End If

            If (blnRecordset) Then
                If (rsProfileDetails.EOF = False) Then
                    ' The numeric column value is assigned to the enum directly, so a stored 2
                    ' becomes spTypeSelectedComputerList.
                    profileType = rsProfileDetails("Profile Type").Value
                    blnTypeRetrieved = True
                End If
                If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                    mGlob.CloseRecordset(rsProfileDetails, True)
                Else
                    mGlob.CloseRecordsetEx(rsProfileDetails)
                End If

            End If

            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                mGlob.CloseConnection(db)
            Else
                mGlob.CloseDBConnectionEx(db)
            End If

        End If
ExitProc:
        ' The result reports whether a value was read, not whether the connection opened, so a
        ' missing profile gives False with profileType left at 0.
        blnResult = blnTypeRetrieved
        If (Not (rsProfileDetails Is Nothing)) Then
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                mGlob.CloseRecordset(rsProfileDetails, True)
            Else
                mGlob.CloseRecordsetEx(rsProfileDetails)
            End If
        End If

        If (Not (db Is Nothing)) Then
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                mGlob.CloseConnection(db)
            Else
                mGlob.CloseDBConnectionEx(db)
            End If
        End If

        Return (blnResult)

ErrTrap:
        If (Not ISEmpty(m_strLogFilePathName)) Then
            WriteToLogFile(m_strLogFilePathName, Err.Number, Err.Description, CLASS_NAME, "GetProfileTypeFromDB", Nothing)
        End If
        blnTypeRetrieved = False
        Resume ExitProc
    End Function

    ''' <summary>
    ''' Retrieves the ScanType of a profile
    ''' </summary>
    ''' <param name="strDatabaseName">The pathname of the profile database</param>
    ''' <param name="strProfileName">The name of the profile</param>
    ''' <returns>True if successful, otherwise False</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function GetProfileScanTypeFromDB(ByVal strDatabaseName As String _
                        , ByVal strProfileName As String _
                        , ByRef ScanType As DomainProfileScanTypeEnum) As Boolean

        Dim db As Object = Nothing
        Dim rsProfileDetails As Object = Nothing
        Dim blnResult As Boolean
        Dim blnRecordset As Boolean
        Dim blnScanTypeRetrieved As Boolean



        On Error GoTo ErrTrap

        blnResult = False
        blnRecordset = False
        blnScanTypeRetrieved = False
        ' Preset so that a profile with no detail rows, or any failure, leaves spTypeUnknown (-1)
        ' in ScanType.
        ScanType = DomainProfileScanTypeEnum.spTypeUnknown
        ' Unlike the other public readers, this method neither checks the store nor builds its
        ' location, so the caller must pass the Access path or the SQL database name itself.
        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
            blnResult = mGlob.OpenConnection(db, strDatabaseName)
        Else
            blnResult = mGlob.OpenDBConnectionEx(db, strDatabaseName)
        End If

        If (blnResult) Then
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                ' The scan type is taken from the details table, not the header. Reading the first
                ' detail row is enough because the save methods write the same scan type on every
                ' row of a profile. A profile saved with an empty domain list has no rows, so this
                ' returns False.
                blnRecordset = mGlob.OpenRecordSet(rsProfileDetails, _
                "SELECT [Scan Type] FROM [tblDomainProfileDetails] WHERE [Profile Name]=" & _
                    Quotes(strProfileName), db, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            Else
                blnRecordset = mGlob.OpenRecordsetEx(db, rsProfileDetails, _
                "SELECT [Scan Type] FROM [SCPRDOMAINtblDomainProfileDetails] WHERE [Profile Name]=" & _
                    Quotes(strProfileName))
            End If

            If (blnRecordset) Then
                If (rsProfileDetails.EOF = False) Then
                    ScanType = rsProfileDetails("Scan Type").Value
                    blnScanTypeRetrieved = True
                End If
                If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                    mGlob.CloseRecordset(rsProfileDetails, True)
                Else
                    mGlob.CloseRecordsetEx(rsProfileDetails)
                End If


            End If
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                mGlob.CloseConnection(db)
            Else
                mGlob.CloseDBConnectionEx(db)
            End If

        End If
ExitProc:
        blnResult = blnScanTypeRetrieved
        If (Not (rsProfileDetails Is Nothing)) Then
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                mGlob.CloseRecordset(rsProfileDetails, True)
            Else
                mGlob.CloseRecordsetEx(rsProfileDetails)
            End If
        End If

        If (Not (db Is Nothing)) Then
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                mGlob.CloseConnection(db)
            Else
                mGlob.CloseDBConnectionEx(db)
            End If
        End If

        Return (blnResult)

ErrTrap:
        If (Not ISEmpty(m_strLogFilePathName)) Then
            WriteToLogFile(m_strLogFilePathName, Err.Number, Err.Description, CLASS_NAME, "GetProfileScanTypeFromDB", Nothing)
        End If
        blnScanTypeRetrieved = False
        Resume ExitProc
    End Function

    ''' <summary>
    ''' Appends the profile's distinct domain names, upper-cased, to the list passed in, without
    ''' clearing it first; GetProfileDomainList clears the list beforehand. Returns True only when
    ''' at least one row was read.
    ''' </summary>
    Private Function GetProfileSelectedDomainList(ByVal strProfileName As String _
                        , ByRef hshDomainList As List(Of String)) As Boolean


        Dim db As Object = Nothing
        Dim rsProfileDetails As Object = Nothing
        Dim blnResult As Boolean
        Dim blnRecordset As Boolean
        Dim blnDomainsRetrieved As Boolean
        Dim iIndex As Int16

        Dim strDomainName As String
        Dim strQuery As String = String.Empty
        Dim strProfilePath As String

        On Error GoTo ErrTrap

        blnResult = False
        blnRecordset = False
        blnDomainsRetrieved = False
        iIndex = 0

        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
            ' DISTINCT removes exact repeats in the database. The Contains check below also merges
            ' names that differ only in case, because each name is upper-cased before the test:
            ' rows corp and CORP give the single entry CORP.
            strQuery = "SELECT DISTINCT([Domain Name]) FROM [tblDomainProfileDetails] WHERE [Profile Name] = " _
                & Quotes(strProfileName)
        Else
            strQuery = "SELECT DISTINCT([Domain Name]) FROM [SCPRDOMAINtblDomainProfileDetails] WHERE [Profile Name] = " _
                & Quotes(strProfileName)
        End If
        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
            ' The store location is built here instead of being passed in, so this method reads
            ' the default store for the current back end.
            Dim strPath As String = "DomainProfiles.dat"
            strProfilePath = CurrentPath(strPath, True)
            blnResult = mGlob.OpenConnection(db, strProfilePath)
            If (blnResult) Then
                blnRecordset = mGlob.OpenRecordSet(rsProfileDetails, strQuery, db, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            End If
        Else
            strProfilePath = "NTFSSecurityManager-" + My.Computer.Name
            blnResult = mGlob.OpenDBConnectionEx(db, strProfilePath)
            If (blnResult) Then
                blnRecordset = mGlob.OpenRecordsetEx(db, rsProfileDetails, strQuery)

            End If
        End If
        ' The connection result decides whether the closes below run; when only the recordset
        ' failed to open, the connection is still closed here.
        If (blnResult) Then

            If (blnRecordset) Then

                If (rsProfileDetails.EOF = False) Then
                    Do While (rsProfileDetails.EOF = False)
                        strDomainName = Nvl(UCase$(rsProfileDetails("Domain Name").Value), Nothing)
                        If Not hshDomainList.Contains(strDomainName) Then
                            hshDomainList.Add(strDomainName)
                        End If
                        rsProfileDetails.MoveNext()
                    Loop
                    blnDomainsRetrieved = True

                End If


                If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                    mGlob.CloseRecordset(rsProfileDetails, True)
                Else
                    mGlob.CloseRecordsetEx(rsProfileDetails)
                End If

            End If

            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                mGlob.CloseConnection(db)
            Else
                mGlob.CloseDBConnectionEx(db)
            End If


        End If

ExitProc:
        If (Not (rsProfileDetails Is Nothing)) Then
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                mGlob.CloseRecordset(rsProfileDetails, True)
            Else
                mGlob.CloseRecordsetEx(rsProfileDetails)
            End If
        End If
        If (Not (db Is Nothing)) Then
            mGlob.CloseConnection(db)
        End If

        Return (blnDomainsRetrieved)

ErrTrap:

        If (Not ISEmpty(m_strLogFilePathName)) Then
            WriteToLogFile(m_strLogFilePathName, Err.Number, Err.Description, CLASS_NAME, "GetProfileSelectedDomainList", Nothing)
        End If
        ' An error after some names were added leaves them in the list, and the result is whatever
        ' blnDomainsRetrieved held when the error occurred.
        Resume ExitProc
    End Function

    ''' <summary>
    ''' Retrieves the List of profile names saved in the profile database
    ''' </summary>
    ''' <param name="ProfileList">
    ''' </param>
    ''' <returns>
    ''' </returns>
    ''' <remarks>
    ''' </remarks>

    Public Function GetSavedDomainProfiles(ByRef ProfileList As List(Of String)) As Boolean
        Dim blnSuccess As Boolean
        Dim strMessage As String

        blnSuccess = False
        ' The list is filled by GetSavedProfileListFromDB, which also clears it first.
        If (CheckForDomainProfileDB()) Then
            blnSuccess = GetSavedProfileListFromDB(IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, CurrentPath("DomainProfiles.dat", True), _
                "NTFSSecurityManager-" & My.Computer.Name), ProfileList)

        Else
            strMessage = INITIALIZE_CALLED_ERROR_DESC
            ' Unlike the save and read methods, a missing store is raised as an error with code
            ' spErrorObjectNotInitialized (vbObjectError + 101) instead of shown in a message box,
            ' so callers need an error handler.
            Err.Raise(DomainProfileErrorConstants.spErrorObjectNotInitialized, CLASS_NAME, strMessage)
        End If

        Return (blnSuccess)

    End Function

    ''' <summary>
    ''' Retrieves the List of profile names saved in the profile database
    ''' </summary>
    ''' <param name="strDatabaseName">The pathname of the profile database</param>
    ''' <param name="ProfileList">A collection of profile names</param>
    ''' <returns>True if successful, otherwise False</returns>
    ''' <remarks>
    ''' </remarks>
    Private Function GetSavedProfileListFromDB(ByVal strDatabaseName As String, ByRef ProfileList As List(Of String)) As Boolean

        Dim db As Object = Nothing

        Dim rsProfiles As Object = Nothing
        Dim blnResult As Boolean
        Dim blnRecordset As Boolean
        Dim iIndex As Int32


        On Error GoTo ErrTrap

        blnResult = False
        blnRecordset = False
        iIndex = 0

        ' A Nothing list raises here; ErrTrap logs that and the method returns False. Any earlier
        ' contents of the list are discarded.
        If ProfileList.Count > 0 Then
            ProfileList.Clear()
        End If

        ' The function name doubles as the result variable. It turns True only when the table has
        ' at least one row, so an empty store returns False with an empty list.
        GetSavedProfileListFromDB = False

        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
            blnResult = mGlob.OpenConnection(db, strDatabaseName)
        Else
            blnResult = mGlob.OpenDBConnectionEx(db, strDatabaseName)
        End If

        If (blnResult) Then

            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                ' ORDER BY returns the names sorted, and the list keeps that order.
                blnRecordset = mGlob.OpenRecordSet(rsProfiles, "SELECT [Profile Name] FROM [tblDomainProfiles] ORDER BY [Profile Name]", _
                        db, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            Else
                blnRecordset = mGlob.OpenRecordsetExWithLocation(db, rsProfiles, "SELECT [Profile Name] FROM [SCPRDOMAINtblDomainProfiles] ORDER BY [Profile Name]", CursorLocationEnum.adUseClient)
            End If

            If (blnRecordset) Then
                If (rsProfiles.EOF = False) Then
                    GetSavedProfileListFromDB = True
                End If
                Do While (rsProfiles.EOF = False)
                    ' Names already in the list are skipped, so a header table that holds the same
                    ' name twice still yields one entry.
                    If Not (ProfileList.Contains(rsProfiles("Profile Name").Value)) Then
                        ProfileList.Add(rsProfiles("Profile Name").Value)
                    End If
                    rsProfiles.MoveNext

                Loop

                If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                    mGlob.CloseRecordset(rsProfiles, True)
                Else
                    mGlob.CloseRecordsetEx(rsProfiles)
                End If

            End If

            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                mGlob.CloseConnection(db)
            Else
                mGlob.CloseDBConnectionEx(db)
            End If

        End If

ExitProc:
        If (Not (rsProfiles Is Nothing)) Then
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                mGlob.CloseRecordset(rsProfiles, True)
            Else
                mGlob.CloseRecordsetEx(rsProfiles)
            End If
        End If
        If (Not (db Is Nothing)) Then
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                mGlob.CloseConnection(db)
            Else
                mGlob.CloseDBConnectionEx(db)
            End If
        End If

        Return (GetSavedProfileListFromDB)

ErrTrap:

        If (Not ISEmpty(m_strLogFilePathName)) Then
            WriteToLogFile(m_strLogFilePathName, Err.Number, Err.Description, CLASS_NAME, "GetSavedProfileListFromDB", Nothing)
        End If
        GetSavedProfileListFromDB = False
        Resume ExitProc
    End Function

    ''' <summary>
    ''' Retrieves the List of domains included in the specified profile
    ''' </summary>
    ''' <param name="strProfileName">The name of the profile for which the domain
    ''' list is requested</param>
    ''' <param name="SelectedDomainList">An array holding the list of domains</param>
    ''' <returns>True if successful, otherwise False</returns>
    ''' <remarks>
    ''' </remarks>
    Private Function GetProfileSelectedDomainList(ByVal strProfileName As Object, ByRef SelectedDomainList As Object) As Boolean

        Dim db As Object = Nothing
        Dim rsProfileDetails As Object = Nothing
        Dim blnResult As Boolean
        Dim blnRecordset As Boolean
        Dim blnFilesRetrieved As Boolean
        Dim iIndex As Int16
        Dim strFileName As String
        Dim strQuery As String = String.Empty
        Dim strProfilePath As String

        On Error GoTo ErrTrap

        blnResult = False
        blnRecordset = False
        blnFilesRetrieved = False
        iIndex = 0

        ' The out argument is reset to Nothing first, so a profile with no rows, or an error
        ' before the array is built, hands back Nothing instead of an earlier array.
        If Not (IsNothing(SelectedDomainList)) Then
            SelectedDomainList = Nothing
        End If

        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
            strQuery = "SELECT DISTINCT([Domain Name]) FROM [tblDomainProfileDetails] WHERE [Profile Name] = " _
                & Quotes(strProfileName)
        Else
            strQuery = "SELECT DISTINCT([Domain Name]) FROM [SCPRDOMAINtblDomainProfileDetails] WHERE [Profile Name] = " _
                & Quotes(strProfileName)
        End If
        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then

            Dim strPath As String = "DomainProfiles.dat"
            strProfilePath = CurrentPath(strPath, True)
            blnResult = mGlob.OpenConnection(db, strProfilePath)

            If (blnResult) Then
                blnRecordset = mGlob.OpenRecordSet(rsProfileDetails, strQuery, db, CursorTypeEnum.adOpenForwardOnly, _
                            LockTypeEnum.adLockReadOnly)
            End If
        Else
            strProfilePath = "NTFSSecurityManager-" + My.Computer.Name
            blnResult = mGlob.OpenDBConnectionEx(db, strProfilePath)

            If (blnResult) Then
                ' A client-side cursor is used on SQL Server, so RecordCount is filled in before
                ' the loop below.
                blnRecordset = mGlob.OpenRecordsetExWithLocation(db, rsProfileDetails, strQuery, CursorLocationEnum.adUseClient)
            End If
        End If
        If (blnResult) Then

            If (blnRecordset) Then

                If (rsProfileDetails.EOF = False) Then
                    ' The array is sized from RecordCount before reading, giving indexes 0 to
                    ' count-1; three distinct rows, for example, make a three-element array filled
                    ' in query order with upper-cased names. Unlike the List overload, names that
                    ' differ only in case both stay in the array.
                    ReDim SelectedDomainList(rsProfileDetails.RecordCount - 1)
                    Do While (rsProfileDetails.EOF = False)
                        strFileName = Nvl(UCase$(rsProfileDetails("Domain Name").Value), Nothing)
                        SelectedDomainList(iIndex) = strFileName
                        iIndex = iIndex + 1
                        rsProfileDetails.MoveNext()
                    Loop
                    blnFilesRetrieved = True

                End If

                If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                    mGlob.CloseRecordset(rsProfileDetails, True)
                Else
                    mGlob.CloseRecordsetEx(rsProfileDetails)
                End If

            End If

            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                mGlob.CloseConnection(db)
            Else
                mGlob.CloseDBConnectionEx(db)
            End If

        End If
ExitProc:
        If (Not (rsProfileDetails Is Nothing)) Then
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                mGlob.CloseRecordset(rsProfileDetails, True)
            Else
                mGlob.CloseRecordsetEx(rsProfileDetails)
            End If
        End If
        If (Not (db Is Nothing)) Then
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                mGlob.CloseConnection(db)
            Else
                mGlob.CloseDBConnectionEx(db)
            End If
        End If
        Return (blnFilesRetrieved)

ErrTrap:

        If (Not ISEmpty(m_strLogFilePathName)) Then
            WriteToLogFile(m_strLogFilePathName, Err.Number, Err.Description, CLASS_NAME, "GetProfileSelectedDomainList", Nothing)
        End If
        Resume ExitProc
    End Function

    ''' <summary>
    ''' Delete specified profile from profile database
    ''' </summary>
    ''' <param name="strProfileName">The name of the profile to be deleted</param>
    ''' <returns>True if successful, otherwise False</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function DeleteProfile(ByVal strProfileName As String) As Boolean

        Dim strMessage As String
        Dim blnSuccess As Boolean = False

        ' Three failures are raised rather than returned: store missing
        ' (spErrorObjectNotInitialized), name Nothing (spErrorInvalidArgument) and profile not
        ' found (spErrorProfileNotFound, vbObjectError + 104). Only a failure inside the delete
        ' itself comes back as False.
        If (CheckForDomainProfileDB()) Then
            ' Only Nothing is rejected here. A blank name goes on to DomainProfileExists, is not
            ' found, and leads to the not-found error.
            If Not (IsNothing(strProfileName)) Then
                If (DomainProfileExists(strProfileName)) Then


                    blnSuccess = DeleteProfileFromDB(IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, CurrentPath("DomainProfiles.dat", True), _
                            "NTFSSecurityManager-" & My.Computer.Name), strProfileName)

                Else
                    strMessage = "The profile " & Quotes(strProfileName) _
                                        & " was not found."
                    Err.Raise(DomainProfileErrorConstants.spErrorProfileNotFound, CLASS_NAME, strMessage)
                End If
            Else
                strMessage = INVALID_PROFILENAME_ERROR_DESC
                Err.Raise(DomainProfileErrorConstants.spErrorInvalidArgument, CLASS_NAME, strMessage)
            End If
        Else
            strMessage = INITIALIZE_CALLED_ERROR_DESC
            Err.Raise(DomainProfileErrorConstants.spErrorObjectNotInitialized, CLASS_NAME, strMessage)
        End If

        Return (blnSuccess)
    End Function

    ''' <summary>
    ''' Deletes the specified profile from the profile database
    ''' </summary>
    ''' <param name="strDatabaseName">The pathname of the profile database to be saved</param>
    ''' <param name="strProfileName">The name of the profile to be deleted
    ''' </param>
    ''' <returns>True if successful, otherwise False</returns>
    ''' <remarks>
    ''' </remarks>
    Private Function DeleteProfileFromDB(ByVal strDatabaseName As String _
                                    , ByVal strProfileName As String) As Boolean

        Dim db As Object = Nothing
        Dim blnResult As Boolean
        Dim blnSuccess As Boolean
        Dim strProfileDetailsTable As String = String.Empty
        Dim strDomainProfileTable As String = String.Empty


        On Error GoTo ErrTrap

        blnResult = False
        blnSuccess = False
        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
            blnResult = mGlob.OpenConnection(db, strDatabaseName)
            strDomainProfileTable = "[tblDomainProfiles]"
            strProfileDetailsTable = "[tblDomainProfileDetails]"
        Else
            blnResult = mGlob.OpenDBConnectionEx(db, strDatabaseName)
            strDomainProfileTable = "[SCPRDOMAINtblDomainProfiles]"
            strProfileDetailsTable = "[SCPRDOMAINtblDomainProfileDetails]"
        End If
        If (blnResult) Then
            ' The header row goes first and the detail rows second, as two separate statements run
            ' with adExecuteNoRecords because no rows are returned. If the second statement
            ' raises, the header is already removed and ErrTrap returns False.
            db.Execute("DELETE FROM " & strDomainProfileTable & " WHERE [Profile Name]=" & Quotes(strProfileName), , adExecuteNoRecords)
            db.Execute("DELETE FROM " & strProfileDetailsTable & " WHERE [Profile Name]=" & Quotes(strProfileName), , adExecuteNoRecords)


            ' Success means both statements ran; a name with no matching rows still counts as
            ' deleted.
            blnSuccess = True

            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                mGlob.CloseConnection(db)
            Else
                mGlob.CloseDBConnectionEx(db)
            End If
        End If


ExitProc:
        If (Not (db Is Nothing)) Then
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                mGlob.CloseConnection(db)
            Else
                mGlob.CloseDBConnectionEx(db)
            End If
        End If
        Return (blnSuccess)

ErrTrap:

        If (Not ISEmpty(m_strLogFilePathName)) Then
            WriteToLogFile(m_strLogFilePathName, Err.Number, Err.Description, CLASS_NAME, "DeleteProfileFromDB", Nothing)
        End If
        blnSuccess = False
        Resume ExitProc
    End Function

    ''' <summary>
    ''' Function to fetch the data source name from the domain profile table
    ''' </summary>
    ''' <param name="strProfileName">The name of the profile</param>
    ''' <param name="strExternalDataSourceName">Variable to hold the data source name</param>
    ''' <returns>True if successful, otherwise False</returns>
    ''' <remarks></remarks>
    Public Function GetProfileDataSourceName(ByVal strProfileName As String, ByRef strExternalDataSourceName As String) As Boolean
        Dim db As Object = Nothing
        Dim rsProfileDetails As Object = Nothing
        Dim blnResult As Boolean
        Dim blnRecordset As Boolean
        Dim blnDataSrcDetails As Boolean


        On Error GoTo ErrTrap


        blnResult = False
        blnRecordset = False
        blnDataSrcDetails = False


        ' Reset to Nothing, so a profile with no detail rows, or a failed read, hands back Nothing
        ' with a False result.
        strExternalDataSourceName = Nothing
        Dim strFileName As String


        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
            Dim strPath As String = "DomainProfiles.dat"
            strFileName = CurrentPath(strPath, True)
            blnResult = mGlob.OpenConnection(db, strFileName)
        Else
            strFileName = "NTFSSecurityManager-" + My.Computer.Name
            blnResult = mGlob.OpenDBConnectionEx(db, strFileName)
        End If

        If (blnResult) Then
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                ' The data source is read from the first detail row. Every row of a profile gets
                ' the same value when saved, so one row is enough; selected-list profiles are
                ' saved with an empty data source.
                blnRecordset = mGlob.OpenRecordSet(rsProfileDetails, _
                    "SELECT [Data Source] FROM [tblDomainProfileDetails] WHERE [Profile Name]=" & _
                        Quotes(strProfileName), db, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            Else
                blnRecordset = mGlob.OpenRecordsetEx(db, rsProfileDetails, _
                    "SELECT [Data Source] FROM [SCPRDOMAINtblDomainProfileDetails] WHERE [Profile Name]=" & _
                        Quotes(strProfileName))
            End If

            If (blnRecordset) Then
                If (rsProfileDetails.EOF = False) Then
                    strExternalDataSourceName = rsProfileDetails("Data Source").Value
                    blnDataSrcDetails = True
                End If
                If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                    mGlob.CloseRecordset(rsProfileDetails, True)
                Else
                    mGlob.CloseRecordsetEx(rsProfileDetails)
                End If

            End If

            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                mGlob.CloseConnection(db)
            Else
                mGlob.CloseDBConnectionEx(db)
            End If

        End If

ExitProc:
        blnResult = blnDataSrcDetails
        If (Not (rsProfileDetails Is Nothing)) Then
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                mGlob.CloseRecordset(rsProfileDetails, True)
            Else
                mGlob.CloseRecordsetEx(rsProfileDetails)
            End If
        End If

        If (Not (db Is Nothing)) Then
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                mGlob.CloseConnection(db)
            Else
                mGlob.CloseDBConnectionEx(db)
            End If
        End If

        Return (blnResult)
' The handler does not reset the result flag. It resumes at ExitProc, which returns whatever
' blnDataSrcDetails held when the error occurred.
ErrTrap:
        If (Not ISEmpty(m_strLogFilePathName)) Then
            WriteToLogFile(m_strLogFilePathName, Err.Number, Err.Description, CLASS_NAME, "GetProfileDataSourceName", Nothing)
        End If

        Resume ExitProc
    End Function


#End Region

End Class


End Namespace
