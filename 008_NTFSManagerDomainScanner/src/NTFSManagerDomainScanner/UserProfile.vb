' Manages saved account profiles for the domain scanner. It makes sure two stores exist on the
' configured back end: the saved-profile tables and the enumeration tables. For the MDB back end
' these are files resolved from the application path. For SQL they are databases named from a
' fixed prefix plus the local computer name. Each profile entry point first calls
' InitializeUserProfileDB, then refills the shared mobjUserProfileInfo and hands it to
' frmUserProfiles or ScanUtilities, so AppPath and ErrorLogFileName should be set before any call.
' Domain and computer lists come from a late-bound COM helper, and failures are written to the
' error log instead of being thrown.
Option Strict Off
Option Explicit On

Imports Pelvera.Windows.Application
Imports Pelvera.NTFSManager.Common
Imports Pelvera.NTFSManager.Analyser
Imports ShareSelection

Namespace NTFSManagerDomainScanner
''' <summary>
''' One instance owns a single UserProfileInfo. Every profile method overwrites its settings before
''' use, so successive calls on the same instance reuse and reset that one object.
''' </summary>
Public Class UserProfile

    ''' <summary>
    ''' Written as the module column of every log entry this class makes, next to the method name.
    ''' </summary>
    Public Const MODULE_NAME As String = "UserProfile"

#Region "Enum Declaration"

    ''' <summary>
    ''' Supplies the default for m_iServerEnumerator. The value is stored there as a plain Integer,
    ''' which Option Strict Off allows without a cast.
    ''' </summary>
    Public Enum ServerEnumeration
        BrowserService
        ActiveDirectory
    End Enum
    Public Enum DatabaseOption
        MDB
        SQL
    End Enum
    
    Public Enum AuthenticationMode
        WindowsAuthentication
        SQLAuthentication
    End Enum
    

#End Region

#Region "Public Constants"

    ''' <summary>
    ''' Saved-profile store for the MDB back end. Profile methods combine it with AppPath, while
    ''' InitializeUserProfileDB resolves it through mGlob.CurrentPath.
    ''' </summary>
    Public Const ENTERPRISE_USER_PROFILE_DATABASE As String = "SavedUserProfile.dat"
    Public Const ENTERPRISE_USER_PROFILE_HOSTS_DB_NAME As String = "UserprofileHost.lst"
    ''' <summary>
    ''' MDB file that CreateHostListDatabase_ fills with the enumeration tables (accounts, shares,
    ''' errors, status, comparison).
    ''' </summary>
    Public Const ENTERPRISE_ENUMERATOR As String = "Enumeration.ark"

#End Region

#Region "Variables Declaration"

    Private mAppPath As String
    Dim mErrorLogFileName As String
    Private mProfileFolder As String

    Private Const pUNABLE_TO_CREATE_PROFILE_DB As String = "Unable to create profile database."
    ''' <summary>
    ''' Created with the instance and shared by all profile methods. Each of them overwrites
    ''' AppPath, ErrorLogFileName, DatabasePath and the other settings before passing it on.
    ''' </summary>
    Dim mobjUserProfileInfo As New UserProfileInfo

    Public iEnumerationMode As Integer = 0

    ''' <summary>
    ''' Starts as BrowserService (0), the first member of ServerEnumeration.
    ''' </summary>
    Dim m_iServerEnumerator As Integer = ServerEnumeration.BrowserService
    Dim m_strDomainName As String = String.Empty
    Dim m_strHostName As String = String.Empty
    Dim m_intDefaultView As Integer = 0
    Dim mSentConnectionString As String = String.Empty

#End Region

#Region "Properties"

    Public Property AppPath() As String
        Get
            AppPath = mAppPath
        End Get
        Set(ByVal Value As String)
            ' A value that mGlob.ISEmpty rejects after trimming is ignored and the previous path
            ' is kept. An accepted value is stored as given, untrimmed. This means the property
            ' cannot be cleared once set.
            If Not NTFSManagerCommon.mGlob.ISEmpty(Trim(Value)) Then
                mAppPath = Value
            End If
        End Set
    End Property

    Public Property ErrorLogFileName() As String
        Get
            ErrorLogFileName = mErrorLogFileName
        End Get
        Set(ByVal Value As String)
            ' Same blank-value guard as AppPath. A blank name leaves the current log file in
            ' place.
            If Not NTFSManagerCommon.mGlob.ISEmpty(Trim(Value)) Then
                mErrorLogFileName = Value
            End If
        End Set
    End Property

    Friend Property ProfileFolder() As String
        Get
            ProfileFolder = mProfileFolder
        End Get
        Set(ByVal Value As String)
            ' Same guard again. A blank folder never replaces one already set.
            If Not NTFSManagerCommon.mGlob.ISEmpty(Trim(Value)) Then
                mProfileFolder = Value
            End If
        End Set
    End Property

#End Region

#Region "Methods"

#Region "InvokeUserProfileDialog"

    ''' <summary>
    ''' Makes sure both stores exist, points the shared profile info at the right back end, then
    ''' shows the profile list form modally and returns once it closes.
    ''' </summary>
    Public Sub InvokeUserProfileDialog()
        Dim lstAddedProfileNames As New List(Of String)
        Try
            ' Runs before the form is built so the tables it reads are in place. The Boolean
            ' result is not checked, so the dialog opens either way.
            InitializeUserProfileDB()
            mobjUserProfileInfo.AppPath = AppPath
            mobjUserProfileInfo.ScanProfileMode = UserProfileInfo.ProfileType.Server
            mobjUserProfileInfo.ErrorLogFileName = ErrorLogFileName
            mobjUserProfileInfo.ProductVersion = "2.0"
            ' Gives the form a back-reference to this instance along with the settings copied just
            ' above.
            mobjUserProfileInfo.ProfileObject = Me

            ' For MDB the store is AppPath joined with SavedUserProfile.dat, e.g. C:\App plus the
            ' name gives C:\App\SavedUserProfile.dat. For SQL it is a database name: a fixed
            ' prefix followed by My.Computer.Name.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                mobjUserProfileInfo.DatabasePath = System.IO.Path.Combine(
                    AppPath, ENTERPRISE_USER_PROFILE_DATABASE)
            Else
                mobjUserProfileInfo.DatabasePath = "NTFSSecurityManager-" & My.Computer.Name
            End If

            Dim obj As New frmUserProfiles(mobjUserProfileInfo)

            ' Loads the saved profiles before ShowDialog so the list is already filled when the
            ' form appears.
            obj.ReLoadProfiles()

            obj.ShowDialog()
            ' A form shown with ShowDialog is only hidden on close, not disposed, so it is
            ' released explicitly here.
            obj.Dispose()
        Catch e As Exception
            ' Inside a Catch block VB fills the Err object from the caught exception, so
            ' Err.Number and Err.Description describe e.
            ScanUtilities.WriteToLogFile(mErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "InvokeUserProfileDialog", Nothing)
        End Try
    End Sub

#End Region

#Region "InvokeUserProfileManager"

    ''' <summary>
    ''' Makes sure both stores exist, then shows the account profile form modally. Any exception is
    ''' logged rather than raised.
    ''' </summary>
    Public Function InvokeUserProfileManager() As Boolean
        Try
            InitializeUserProfileDB()
            Dim obj As New frmAccountProfile
            obj.ShowDialog()
        Catch e As Exception
            ScanUtilities.WriteToLogFile(mErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "InvokeUserProfileManager", Nothing)
        End Try
    End Function

#End Region

#Region "InitializeUserProfileDB"

    ''' <summary>
    ''' Checks two stores in turn and creates whichever is missing. The saved-profile store comes
    ''' first, then the enumeration store. For MDB a store counts as present when its file exists.
    ''' For SQL the check is for a named table inside the computer-specific database.
    ''' </summary>
    Public Function InitializeUserProfileDB() As Boolean
        'Creates an empty profile database at the application path
        Dim blnResult As Boolean = False
        Dim tempStr As String
        Dim blnFileExist As Boolean = False
        Dim blnEnumeratorFileExist As Boolean = False

        Try
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                tempStr = ENTERPRISE_USER_PROFILE_DATABASE
                ' Dir returns an empty string when nothing matches. Passing ReadOnly, Hidden and
                ' System widens the match, so a file carrying those attributes still counts as
                ' present.
                If (Len(Dir(NTFSManagerCommon.mGlob.CurrentPath(tempStr, True), vbReadOnly Or vbHidden Or vbSystem)) = 0) Then
                    blnFileExist = False
                Else
                    blnFileExist = True
                End If
            Else
                ' For SQL the database name is the fixed prefix plus the computer name, and
                ' ScanUtilities decides existence from the given table name.
                blnFileExist = ScanUtilities.CheckProfileTableExistence("NTFSSecurityManager-" & My.Computer.Name, ErrorLogFileName, "SCPRUSERtblSavedProfiles")
            End If

            If Not blnFileExist Then
                ' IIf evaluates both branches before choosing, so CurrentPath is called even for
                ' SQL. Its Object result is narrowed to the String parameter because Option Strict
                ' is Off.
                blnResult = CreateSavedProfilesDatabase(
                        IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB,
                        NTFSManagerCommon.mGlob.CurrentPath(ENTERPRISE_USER_PROFILE_DATABASE, True), "NTFSSecurityManager-" & My.Computer.Name))
                If Not blnResult Then
                    ' A creation failure is logged with the fixed message instead of a
                    ' description, and execution continues to the enumeration store.
                    ScanUtilities.WriteToLogFile(mErrorLogFileName, Err.Number, pUNABLE_TO_CREATE_PROFILE_DB, MODULE_NAME, "InitializeUserProfileDB", String.Empty)
                End If
            Else
                blnResult = True
            End If

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                tempStr = ENTERPRISE_ENUMERATOR
                If (Len(Dir(NTFSManagerCommon.mGlob.CurrentPath(tempStr, True), vbReadOnly Or vbHidden Or vbSystem)) = 0) Then
                    blnEnumeratorFileExist = False
                Else
                    blnEnumeratorFileExist = True
                End If
            Else
                ' For SQL, the enumeration store counts as present when its shares table is found.
                blnEnumeratorFileExist = ScanUtilities.CheckProfileTableExistence("NTFSSecurityManager-" & My.Computer.Name, ErrorLogFileName, "EnumerationtblShares")
            End If

            If Not blnEnumeratorFileExist Then

                ' Called only when the enumeration check above found nothing. The same IIf choice
                ' picks a file path for MDB or the database name for SQL.
                blnResult = CreateHostListDatabase_(
                            IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB,
                            NTFSManagerCommon.mGlob.CurrentPath(ENTERPRISE_ENUMERATOR, True), "NTFSSecurityManager-" & My.Computer.Name))
                If Not blnResult Then
                    ScanUtilities.WriteToLogFile(mErrorLogFileName, Err.Number, pUNABLE_TO_CREATE_PROFILE_DB, MODULE_NAME, "InitializeUserProfileDB", String.Empty)
                End If
            Else
                blnResult = True
            End If
        Catch e As Exception
            ScanUtilities.WriteToLogFile(mErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "InitializeUserProfileDB", String.Empty)
        End Try
        InitializeUserProfileDB = blnResult
    End Function

#End Region

#Region "Create database"

    ''' <summary>
    ''' Builds the saved-profile schema: a header table of profiles and a detail table of accounts,
    ''' linked by profile name, type and scan profile name. With MDB an existing file is accepted as
    ''' it is. With SQL an existing database gets its tables only when the header table is missing.
    ''' </summary>
    Private Function CreateSavedProfilesDatabase(ByVal strDBName As String) As Boolean
        Dim blnFuncResult As Boolean = False
        Dim objConnection As Object = Nothing
        Dim intErrno As Integer
        Dim strError As String
        Try

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                ' An existing file returns True without opening it, so its tables are not
                ' inspected.
                If (Len(Dir(strDBName, vbReadOnly Or vbHidden)) = 0) Then
                    If ScanUtilities.CreateMDB(strDBName, mErrorLogFileName) Then
                        'open connection to the new database and add tables
                        If NTFSManagerCommon.mGlob.OpenConnection(objConnection, strDBName) Then

                            ' Jet DDL: Text(n) for strings, Number for the profile type and YesNo
                            ' for the three account-kind flags. The SQL branches use nvarchar,
                            ' Integer and bit for the same columns.
                            objConnection.Execute("Create table [tblUserSavedProfiles] ([Profile Name] Text(255), [Profile Type] Number,[Scan Profile Name] Text(255), [Version] Text(20),[Is UserAccount] YesNo,[Is LocalGroup] YesNo ,[Is GlobalGroup] YesNo,[Host Name] Text(255),[Domain Name] Text(255))")
                            objConnection.Execute("Create table [tblUserSavedProfileDetails] ([Profile Name] Text(150), [Profile Type] Number, [Scan Profile Name] Text(255), [Account Name] text(255) ,[Account Type] Text(150),[Host Name] Text(255))")
                            blnFuncResult = True
                        End If
                        NTFSManagerCommon.mGlob.CloseConnection(objConnection)
                    End If
                Else
                    blnFuncResult = True
                End If
            Else
                If Not ScanUtilities.CheckSQLExistence(strDBName, mErrorLogFileName) Then
                    'open connection to the new database and add tables
                    If ScanUtilities.CreateSQLDatabase(strDBName, mErrorLogFileName) Then
                        If NTFSManagerCommon.mGlob.OpenDBConnectionEx(objConnection, strDBName) Then
                            ' Same two tables for SQL, with names carrying the SCPRUSER prefix so
                            ' they can sit beside other tables in the shared database.
                            objConnection.Execute("Create table [SCPRUSERtblUserSavedProfiles] ([Profile Name] nvarchar(255), [Profile Type] Integer,[Scan Profile Name] nvarchar(255), [Version] nvarchar(20),[Is UserAccount] Bit,[Is LocalGroup] bit ,[Is GlobalGroup] bit,[Host Name] nvarchar(255),[Domain Name] nvarchar(255))")
                            objConnection.Execute("Create table [SCPRUSERtblUserSavedProfileDetails] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Scan Profile Name] nvarchar(255), [Account Name] nvarchar(255) ,[Account Type] nvarchar(150),[Host Name] nvarchar(255))")
                            blnFuncResult = True
                        End If
                    End If
                Else
                    If NTFSManagerCommon.mGlob.OpenDBConnectionEx(objConnection, strDBName) Then
                        ' Only the header table is checked. The detail table is created together
                        ' with it on the assumption that the two exist as a pair.
                        If Not ScanUtilities.ResourceTableExistsSQL(objConnection, "SCPRUSERtblUserSavedProfiles", mErrorLogFileName) Then
                            objConnection.Execute("Create table [SCPRUSERtblUserSavedProfiles] ([Profile Name] nvarchar(255), [Profile Type] Integer,[Scan Profile Name] nvarchar(255), [Version] nvarchar(20),[Is UserAccount] Bit,[Is LocalGroup] bit ,[Is GlobalGroup] bit,[Host Name] nvarchar(255),[Domain Name] nvarchar(255))")
                            objConnection.Execute("Create table [SCPRUSERtblUserSavedProfileDetails] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Scan Profile Name] nvarchar(255), [Account Name] nvarchar(255) ,[Account Type] nvarchar(150),[Host Name] nvarchar(255))")
                            blnFuncResult = True
                        End If
                    End If
                    ' An existing SQL database is reported as success whether or not tables had to
                    ' be added.
                    blnFuncResult = True
                End If
            End If
        Catch e As Exception
            ' Err is copied first so the values passed to the log are those of the caught
            ' exception.
            intErrno = Err.Number
            strError = Err.Description
            ScanUtilities.WriteToLogFile(mErrorLogFileName, intErrno, strError, MODULE_NAME, "CreateSavedProfilesDatabase", Nothing)
        Finally
            ' Runs on success and failure alike. It picks the close routine that matches the back
            ' end that opened the connection.
            If Not IsNothing(objConnection) Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    NTFSManagerCommon.mGlob.CloseConnection(objConnection)
                Else
                    NTFSManagerCommon.mGlob.CloseDBConnectionEx(objConnection)
                End If
            End If
        End Try
        CreateSavedProfilesDatabase = blnFuncResult
    End Function

    ' *******************************************************************************
    ' It creates database structure
    '
    ' Inputs:	strDBNAme -> Name of the database to be created
    '
    '			
    ' Returns:	Boolean -> Represents the function result
    ' *******************************************************************************
    Private Function CreateHostListDatabase(ByVal strDBName As String) As Boolean
        Dim blnFuncResult As Boolean = False
        Dim objConnection As Object = Nothing
        Dim intErrno As Integer
        Dim strError As String
        Try
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                If (Len(Dir(strDBName, vbReadOnly Or vbHidden)) = 0) Then
                    If ScanUtilities.CreateMDB(strDBName, mErrorLogFileName) Then
                        'open connection to the new database and add tables
                        If NTFSManagerCommon.mGlob.OpenConnection(objConnection, strDBName) Then

                            objConnection.Execute("Create table [tblServers] ([Domain Name] Text(255), [Host Name] Text(255))")
                            objConnection.Execute("Create table [tblDomains] ([Domain Name] Text(255))")
                            blnFuncResult = True
                        End If
                        NTFSManagerCommon.mGlob.CloseConnection(objConnection)
                    End If
                End If
            Else
                If Not ScanUtilities.CheckSQLExistence(strDBName, mErrorLogFileName) Then
                    'open connection to the new database and add tables
                    If ScanUtilities.CreateSQLDatabase(strDBName, mErrorLogFileName) Then
                        If NTFSManagerCommon.mGlob.OpenDBConnectionEx(objConnection, strDBName) Then

                            objConnection.Execute("Create table [SCPRUSERtblServers] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))")
                            objConnection.Execute("Create table [SCPRUSERtblDomains] ([Domain Name] nvarchar(255))")
                            blnFuncResult = True
                            NTFSManagerCommon.mGlob.CloseDBConnectionEx(objConnection)
                        End If
                    End If
                Else
                    If NTFSManagerCommon.mGlob.OpenDBConnectionEx(objConnection, strDBName) Then
                        If Not ScanUtilities.ResourceTableExistsSQL(objConnection, "SCPRUSERtblServers", mErrorLogFileName) Then
                            objConnection.Execute("Create table [SCPRUSERtblServers] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))")
                            objConnection.Execute("Create table [SCPRUSERtblDomains] ([Domain Name] nvarchar(255))")
                            blnFuncResult = True
                            NTFSManagerCommon.mGlob.CloseDBConnectionEx(objConnection)
                        End If
                    End If
                End If
                blnFuncResult = True
            End If
        Catch e As Exception
            intErrno = Err.Number
            strError = Err.Description
            If Not String.IsNullOrEmpty(mErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(mErrorLogFileName, intErrno, strError, MODULE_NAME, "CreateHostListDatabase", Nothing)
            End If
            blnFuncResult = False
        Finally
            If Not IsNothing(objConnection) Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    NTFSManagerCommon.mGlob.CloseConnection(objConnection)
                Else
                    NTFSManagerCommon.mGlob.CloseDBConnectionEx(objConnection)
                End If
            End If
        End Try

        CreateHostListDatabase = blnFuncResult
    End Function

    ''' <summary>
    ''' Builds the enumeration store with five tables: accounts with SIDs, shares with paths,
    ''' errors, report status, and a comparison table with six free-text value columns. In the MDB
    ''' branch nothing is created when the file already exists and the result stays False, but
    ''' InitializeUserProfileDB calls this only after finding the file missing.
    ''' </summary>
    Private Function CreateHostListDatabase_(ByVal strDBName As String) As Boolean
        Dim blnFuncResult As Boolean = False
        Dim objConnection As Object = Nothing
        Dim intErrno As Integer
        Dim strError As String
        Try
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                If (Len(Dir(strDBName, vbReadOnly Or vbHidden)) = 0) Then
                    If ScanUtilities.CreateMDB(strDBName, mErrorLogFileName) Then
                        'open connection to the new database and add tables
                        If NTFSManagerCommon.mGlob.OpenConnection(objConnection, strDBName) Then

                            ' adExecuteNoRecords (ADO's &H80) is the Execute option here. The DDL returns
                            ' no rows, so no recordset is built.
                            objConnection.execute("Create Table [tblAllAccounts] " & _
                                    "([DomainName] Text(255),[ServerName] Text(255), [Account Name] Text(255), " & _
                                    "[Account Type] Text(25),[Account SID] Text(255))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

                            objConnection.execute("Create Table [tblShares] " & _
                             "     ([DomainName] Text(255), [ServerName] Text(255), [Share Name] Text(255), [Share Path] Text(255))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
                            ' ErrorMessage is Memo so messages longer than 255 characters fit.
                            ' ErrorNumber is Long, which the SQL form maps to Integer.
                            objConnection.execute("Create Table [tblError] " & _
                                " (Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

                            objConnection.execute("Create Table [tblStatus] " & _
                     "(Src Text(255), ReportName Text(255), ReportStatus Text(2))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

                            ' Value1 to Value6 are Memo for unbounded text. The SQL branches use
                            ' nvarchar(max) for the same columns.
                            objConnection.execute("Create Table [tblComparison] " & _
                    "(Category Text(255), Property Text(255), Value1 Memo, Value2 Memo, Value3 Memo, Value4 Memo, Value5 Memo, Value6 Memo, Sno Integer)", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
                            blnFuncResult = True

                        End If
                        NTFSManagerCommon.mGlob.CloseConnection(objConnection)
                    End If
                End If
            Else
                If Not ScanUtilities.CheckSQLExistence(strDBName, mErrorLogFileName) Then
                    'open connection to the new database and add tables
                    If ScanUtilities.CreateSQLDatabase(strDBName, mErrorLogFileName) Then
                        If NTFSManagerCommon.mGlob.OpenDBConnectionEx(objConnection, strDBName) Then

                            ' The SQL names get the Enumeration prefix, which is what
                            ' InitializeUserProfileDB looks for when it checks
                            ' EnumerationtblShares.
                            objConnection.execute("Create Table [EnumerationtblAllAccounts] " & _
                                    "([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(255), " & _
                                    "[Account Type] nvarchar(25),[Account SID] nvarchar(255))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

                            objConnection.execute("Create Table [EnumerationtblShares]" & _
                             "([DomainName] nvarchar(255), [ServerName] nvarchar(255), [Share Name] nvarchar(255), [Share Path] nvarchar(255))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
                            objConnection.execute("Create Table [EnumerationtblError] " & _
                                " (Src nvarchar(255), ReportName nvarchar(255), ErrorNumber Integer, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

                            objConnection.execute("Create Table [EnumerationtblStatus] " & _
                "(Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

                            objConnection.execute("Create Table [EnumerationtblComparison] " & _
                    "(Category nvarchar(255), Property nvarchar(255), Value1 nvarchar(max), Value2 nvarchar(max), Value3 nvarchar(max), Value4 nvarchar(max), Value5 nvarchar(max), Value6 nvarchar(max), Sno Integer)", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
                            blnFuncResult = True
                            NTFSManagerCommon.mGlob.CloseDBConnectionEx(objConnection)
                        End If
                    End If
                Else

                    If NTFSManagerCommon.mGlob.OpenDBConnectionEx(objConnection, strDBName) Then
                        ' Only the accounts table is checked. If it exists, all five tables are
                        ' assumed to exist and none is created.
                        If Not ScanUtilities.ResourceTableExistsSQL(objConnection, "EnumerationtblAllAccounts", mErrorLogFileName) Then
                            objConnection.execute("Create Table [EnumerationtblAllAccounts] " & _
                                    "([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(255), " & _
                                    "[Account Type] nvarchar(25),[Account SID] nvarchar(255))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

                            objConnection.execute("Create Table [EnumerationtblShares]" & _
                             "([DomainName] nvarchar(255), [ServerName] nvarchar(255), [Share Name] nvarchar(255), [Share Path] nvarchar(255))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
                            objConnection.execute("Create Table [EnumerationtblError] " & _
                                " (Src nvarchar(255), ReportName nvarchar(255), ErrorNumber Integer, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

                            objConnection.execute("Create Table [EnumerationtblStatus] " & _
                "(Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

                            objConnection.execute("Create Table [EnumerationtblComparison] " & _
                    "(Category nvarchar(255), Property nvarchar(255), Value1 nvarchar(max), Value2 nvarchar(max), Value3 nvarchar(max), Value4 nvarchar(max), Value5 nvarchar(max), Value6 nvarchar(max), Sno Integer)", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
                            NTFSManagerCommon.mGlob.CloseDBConnectionEx(objConnection)
                        End If
                        ' Once the connection opens, an existing database counts as success
                        ' whether or not tables were created.
                        blnFuncResult = True
                    End If
                    blnFuncResult = True
                End If


            End If
        Catch e As Exception
            ' Errors from any Execute land here. The log entry is skipped when no log file name is
            ' set, and the result is forced to False.
            intErrno = Err.Number
            strError = Err.Description
            If Not String.IsNullOrEmpty(mErrorLogFileName) Then
                ScanUtilities.WriteToLogFile(mErrorLogFileName, intErrno, strError, MODULE_NAME, "CreateHostListDatabase", Nothing)
            End If
            blnFuncResult = False
        Finally
            ' Closes whatever connection is still held, using the close routine for the active
            ' back end.
            If Not IsNothing(objConnection) Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    NTFSManagerCommon.mGlob.CloseConnection(objConnection)
                Else
                    NTFSManagerCommon.mGlob.CloseDBConnectionEx(objConnection)
                End If
            End If
        End Try

        CreateHostListDatabase_ = blnFuncResult
    End Function


#End Region

#Region "Get Domains"

    ''' <summary>
    ''' Asks the COM helper, created by ProgID, for the domain list. Both outputs are late-bound
    ''' Objects whose contents and types are set by the helper. The method returns False if the
    ''' helper cannot be created or raises an error.
    ''' </summary>
    Public Function GetDomains(ByRef varDomains As Object, ByRef varEntriesRead As Object) As Boolean
        'function to get the domains present within this location
        ' Inputs: varDomains -> Collection of domains
        '         varEntriesRead -> Number of domains
        ' Outputs: boolean result if the operation succedded
        Dim blnResult As Boolean
        ' Classic error handling: any failure, including CreateObject when the ProgID is not
        ' registered, jumps to ErrLabel.
        On Error GoTo ErrLabel

        blnResult = False
        With CreateObject("NTFSManagerDomainScannerHelper.ScanProfileHelper")
            ' The helper's ErrorLogFileName is set only when this instance has one, otherwise it
            ' is left as the helper holds it.
            If Not NTFSManagerCommon.mGlob.ISEmpty(mErrorLogFileName) Then
                .ErrorLogFileName = mErrorLogFileName
            End If
            ' The helper fills varDomains and varEntriesRead through the ByRef arguments and
            ' reports success itself.
            blnResult = .GetDomainList(varDomains, varEntriesRead)
        End With

        GetDomains = blnResult
exitsub:
        Exit Function

ErrLabel:
        If Not NTFSManagerCommon.mGlob.ISEmpty(mErrorLogFileName) Then
            ScanUtilities.WriteToLogFile(mErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetDomains", Nothing)
        End If
        blnResult = False
        ' Resume clears the error state and leaves through exitsub. The function value is never
        ' assigned on this path, so it returns False.
        Resume exitsub
    End Function

#End Region

#Region "EnumerateDomain"

    ''' <summary>
    ''' Asks the COM helper for the computers in strDomain. intMode is passed through unchanged, and
    ''' its meaning is decided by the helper. Note that the helper takes the entry count before the
    ''' host list.
    ''' </summary>
    Friend Function EnumerateDomain(ByVal strDomain As String, ByRef varHosts As Object, ByRef varEntriesRead As Object, ByVal intMode As Integer) As Boolean
        'function to get the servers present within this location
        ' Inputs: strDomain -> Domain from which we need to enumerate
        '         varHosts -> Collection of servers
        ' Outputs: boolean result if the operation succedded

        Dim blnResult As Boolean

        On Error GoTo ErrLabel

        blnResult = False
        ' Clears any list from an earlier call, so a failed call does not hand back stale hosts.
        If Not IsNothing(varHosts) Then varHosts = Nothing

        With CreateObject("NTFSManagerDomainScannerHelper.ScanProfileHelper")
            If Not NTFSManagerCommon.mGlob.ISEmpty(mErrorLogFileName) Then
                .ErrorLogFileName = mErrorLogFileName
            End If
            blnResult = .GetComputerList(strDomain, varEntriesRead, varHosts, intMode)
        End With
' Both the normal path and the error path arrive here, so the result is assigned in one place.
exitsub:
        EnumerateDomain = blnResult
        Exit Function
ErrLabel:
        If Not NTFSManagerCommon.mGlob.ISEmpty(mErrorLogFileName) Then
            ScanUtilities.WriteToLogFile(mErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "EnumerateDomain", Nothing)
        End If
        blnResult = False
        ' Resume exits the handler and returns False through exitsub.
        Resume exitsub
    End Function

#End Region

#Region "GetSavedUserProfile"

    ''' <summary>
    ''' Configures the shared profile info the same way as the dialog methods, then has
    ''' ScanUtilities read the saved profile names from the chosen store into the caller's list.
    ''' </summary>
    Public Sub GetSavedUserProfile(ByRef lstProfileList As List(Of String))
        Dim lstAddedProfileNames As New List(Of String)
        Try
            InitializeUserProfileDB()
            mobjUserProfileInfo.AppPath = AppPath
            mobjUserProfileInfo.ScanProfileMode = UserProfileInfo.ProfileType.Server
            mobjUserProfileInfo.ErrorLogFileName = ErrorLogFileName
            mobjUserProfileInfo.ProductVersion = "2.0"
            mobjUserProfileInfo.ProfileObject = Me
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                mobjUserProfileInfo.DatabasePath = System.IO.Path.Combine(
                    AppPath, ENTERPRISE_USER_PROFILE_DATABASE)
            Else
                mobjUserProfileInfo.DatabasePath = "NTFSSecurityManager-" & My.Computer.Name
            End If

            Dim obj As New frmUserProfiles(mobjUserProfileInfo)

            ' Reads from the store chosen above, the MDB path or the SQL database name, and logs
            ' to the same file.
            ScanUtilities.GetUserSavedProfileListFromDB(mobjUserProfileInfo.DatabasePath, lstProfileList, mobjUserProfileInfo.ErrorLogFileName)


        Catch e As Exception
            ScanUtilities.WriteToLogFile(mErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetSavedUserProfile", Nothing)
        End Try
    End Sub

#End Region

#Region "Create New Account Profile"
    ''' <summary>
    ''' Configures the shared profile info and asks frmUserProfiles to create a profile without
    ''' showing it. strNewProfileName is ByRef, so a change the form method makes to it through a
    ''' ByRef parameter reaches the caller.
    ''' </summary>
    Public Sub CreateNewAccountProfile(ByRef strNewProfileName As String)
        Try
            InitializeUserProfileDB()
            mobjUserProfileInfo.AppPath = AppPath
            mobjUserProfileInfo.ScanProfileMode = UserProfileInfo.ProfileType.Server
            mobjUserProfileInfo.ErrorLogFileName = ErrorLogFileName
            mobjUserProfileInfo.ProductVersion = "2.0"
            mobjUserProfileInfo.ProfileObject = Me

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                mobjUserProfileInfo.DatabasePath = System.IO.Path.Combine(
                    AppPath, ENTERPRISE_USER_PROFILE_DATABASE)
            Else
                mobjUserProfileInfo.DatabasePath = "NTFSSecurityManager-" & My.Computer.Name
            End If

            Dim obj As New frmUserProfiles(mobjUserProfileInfo)
            obj.CreateNewAccountProfile(strNewProfileName)
            obj = Nothing
        Catch ex As Exception
            ScanUtilities.WriteToLogFile(mErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CreateNewAccountProfile", Nothing)

        End Try
    End Sub
#End Region

#Region "EditExistingProfile"
    ''' <summary>
    ''' Returns True only when frmUserProfiles.EditProfile reports success for the named profile.
    ''' Exceptions are logged and give False.
    ''' </summary>
    Public Function EditExistingProfile(ByVal ProfileName As String) As Boolean
        Dim blnFunresult As Boolean = False
        Dim objfrmUserProfiles As frmUserProfiles
        Try
            InitializeUserProfileDB()
            mobjUserProfileInfo.AppPath = AppPath
            mobjUserProfileInfo.ScanProfileMode = UserProfileInfo.ProfileType.Server
            mobjUserProfileInfo.ErrorLogFileName = ErrorLogFileName
            mobjUserProfileInfo.ProductVersion = "2.0"
            mobjUserProfileInfo.ProfileObject = Me
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                mobjUserProfileInfo.DatabasePath = System.IO.Path.Combine(
                    AppPath, ENTERPRISE_USER_PROFILE_DATABASE)
            Else
                mobjUserProfileInfo.DatabasePath = "NTFSSecurityManager-" & My.Computer.Name
            End If

            objfrmUserProfiles = New frmUserProfiles(mobjUserProfileInfo)


            If objfrmUserProfiles.EditProfile(ProfileName) Then
                blnFunresult = True
            End If

        Catch e As Exception
            ScanUtilities.WriteToLogFile(mErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "InvokeUserProfileDialog", Nothing)
        End Try
        EditExistingProfile = blnFunresult
    End Function
#End Region

#Region "GetProfileDetails"

    ''' <summary>
    ''' Loads the saved accounts of one profile into dctAccount through ScanUtilities. It returns
    ''' True only when the read succeeds and at least one key comes back. For example, a successful
    ''' read with 0 keys returns False, while 2 keys return True.
    ''' </summary>
    Public Function GetProfileDetails(ByVal profilename As String, _
                                       ByRef dctAccount As Dictionary(Of String, List(Of String))) As Boolean
        Dim blnresult As Boolean = False

        Try
            InitializeUserProfileDB()
            mobjUserProfileInfo.AppPath = AppPath
            mobjUserProfileInfo.ScanProfileMode = UserProfileInfo.ProfileType.Server
            mobjUserProfileInfo.ErrorLogFileName = ErrorLogFileName
            mobjUserProfileInfo.ProductVersion = "2.0"
            mobjUserProfileInfo.ProfileObject = Me
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                mobjUserProfileInfo.DatabasePath = System.IO.Path.Combine(
                    AppPath, ENTERPRISE_USER_PROFILE_DATABASE)
            Else
                mobjUserProfileInfo.DatabasePath = "NTFSSecurityManager-" & My.Computer.Name
            End If

            ' Reads from the store path set just above and logs to the profile info's error log
            ' file.
            If ScanUtilities.GetUserProfileSavedAccounts(profilename, mobjUserProfileInfo.DatabasePath, dctAccount, mobjUserProfileInfo.ErrorLogFileName) Then
                If dctAccount.Keys.Count > 0 Then blnresult = True
            End If
        Catch e As Exception
            ScanUtilities.WriteToLogFile(mErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "InvokeUserProfileDialog", Nothing)
        End Try

        Return blnresult
    End Function

#End Region

#End Region

End Class
End Namespace
