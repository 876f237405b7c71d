' Prepares the storage behind share profiles and opens the share-profile forms, working against
' either a local MDB file or a SQL database named from "NTFSSecurityManager-" plus the computer
' name, chosen by ADConnectionManager.BackEndDatabase. The profile methods first call
' InitializeShareProfileDB, which checks for the saved-profile store and the enumeration store and
' creates whichever is missing. Most of these methods then refill the shared m_objShareProfileinfo
' with AppPath, ErrorLogFileName, Create mode and the database location before handing it to
' frmShareProfile or to a query helper. Domain and computer lists come from a late-bound COM
' helper instead. Failures are caught and written to ErrorLogFileName rather than raised, so
' callers see only a False result or unchanged output, and AppPath and ErrorLogFileName should be
' set before any call.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.IO
Imports Microsoft.VisualBasic
Imports NTFSManagerCommon
Imports ShareSelection

Namespace NTFSManagerDomainScanner

Public Class ShareProfile
    Public Const MODULE_NAME As String = "ShareProfile"

    Private m_strAppPath As String
    Private m_strErrorLogFile As String
    Private m_strDatabasePath As String
    ''' <summary>
    ''' Shared by InvokeShareProfileDialog, GetSavedShareProfile, CreateNewAccountProfile,
    ''' EditExistingProfile and GetProfileDetails; each one overwrites AppPath, mode, log file and
    ''' DatabasePath before use, so nothing from an earlier call carries over in those four fields.
    ''' </summary>
    Private m_objShareProfileinfo As New ShareProfileInfo
    ''' <summary>
    ''' In MDB mode these names are file names resolved against the application folder; in SQL mode
    ''' the profile and enumeration tables instead live in one database and are told apart by
    ''' table-name prefixes.
    ''' </summary>
    Public Const ENTERPRISE_SHARE_PROFILE_DATABASE As String = "SavedShareProfile.dat"
    Public Const ENTERPRISE_SHARE_PROFILE_HOSTS_DB_NAME As String = "ShareprofileHost.lst"
    Public Const ENTERPRISE_ENUMERATOR As String = "Enumeration.ark"

    Private Const SHAREPROFILE_DB_CREATION_ERROR As String = "Unable to create profile database."
    Public iEnumerationMode As Integer = 0

    Public Enum AuthenticationMode
        WindowsAuthentication = 0
        SQLAuthentication = 1
    End Enum
    Public Enum DatabaseOption
        MDB = 0
        SQL = 1
    End Enum


#Region "Properties"
    ''' <summary>
    ''' Folder used to build the MDB file paths in the profile methods below.
    ''' </summary>
    Public Property AppPath() As String
        Get
            Return m_strAppPath
        End Get
        Set(ByVal Value As String)
            ' Skips the assignment when ISEmpty reports the trimmed value as empty, so assigning "
            ' " leaves the previous path in place rather than clearing it.
            If ISEmpty(Trim(Value)) = False Then
                m_strAppPath = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Target of every WriteToLogFile call in this class; GetDomains, EnumerateDomain and
    ''' CreateHostListDatabase skip logging when it is empty, while the other methods log
    ''' unconditionally.
    ''' </summary>
    Public Property ErrorLogFileName() As String
        Get
            Return m_strErrorLogFile
        End Get

        Set(ByVal Value As String)
            ' Same rule as AppPath: a blank or whitespace-only value is ignored and the old log
            ' file name is kept.
            If ISEmpty(Trim(Value)) = False Then
                m_strErrorLogFile = Value
            End If
        End Set
    End Property

    Friend Property ProfileFolder() As String
        Get
            Return m_strDatabasePath
        End Get

        Set(ByVal Value As String)
            ' Blank values are ignored here too, so the folder can only be replaced, never
            ' cleared, through this setter.
            If ISEmpty(Trim(Value)) = False Then
                m_strDatabasePath = Value
            End If
        End Set
    End Property
#End Region

#Region "Method"
    Public Enum ServerEnumeration
        BrowserService = 0
        ActiveDirectory = 1
    End Enum

    ''' <summary>
    ''' Ensures both stores exist, then shows frmShareProfile modally in Create mode; the Boolean
    ''' from InitializeShareProfileDB is not consulted, so the dialog opens even if store creation
    ''' failed.
    ''' </summary>
    Public Sub InvokeShareProfileDialog()
        Dim objfrmProfile As frmShareProfile
        Dim lstDomains As New List(Of String)

        Try

            InitializeShareProfileDB()

            m_objShareProfileinfo.AppPath = AppPath
            m_objShareProfileinfo.ScanProfileMode = ShareProfileInfo.Modes.Create
            m_objShareProfileinfo.ErrorLogFile = ErrorLogFileName
            ' The location differs by back end: in MDB mode it is a file path under AppPath,
            ' otherwise it is a SQL database name, e.g. on a machine named HOST1 the value becomes
            ' "NTFSSecurityManager-HOST1".
            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                m_objShareProfileinfo.DatabasePath = Path.Combine(AppPath, ENTERPRISE_SHARE_PROFILE_DATABASE)
            Else
                m_objShareProfileinfo.DatabasePath = "NTFSSecurityManager-" & My.Computer.Name
            End If
            objfrmProfile = New frmShareProfile(m_objShareProfileinfo)
            objfrmProfile.ShowDialog()

        Catch ex As Exception
            WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "InvokeUserProfileDialog", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the profile manager form with its own fresh ShareProfileInfo instead of the shared
    ''' field, so no ScanProfileMode is set for it, and disposes the form once the modal dialog
    ''' closes.
    ''' </summary>
    Public Function InvokeShareProfileManager() As Boolean
        Dim objfrmProfManager As frmShareProfileManager
        Dim objshareprofileinfo As New ShareProfileInfo
        Try

            InitializeShareProfileDB()

            objshareprofileinfo.ErrorLogFile = ErrorLogFileName
            objshareprofileinfo.AppPath = AppPath
            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                objshareprofileinfo.DatabasePath = Path.Combine(AppPath, ENTERPRISE_SHARE_PROFILE_DATABASE)
            Else
                objshareprofileinfo.DatabasePath = "NTFSSecurityManager-" & My.Computer.Name
            End If
            objfrmProfManager = New frmShareProfileManager(objshareprofileinfo)
            objfrmProfManager.ShowDialog()
            objfrmProfManager.Dispose()

        Catch ex As Exception
            WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "InvokeUserProfileManager", Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Checks and, where needed, creates two stores in sequence and returns True only when both end
    ''' up present. Example: the profile store already exists (status True) but the enumeration
    ''' store is missing and its creation fails, so the result is True AndAlso False = False. If an
    ''' exception occurs, the value returned is whatever bInitStatus held at that point: False if it
    ''' happened before the first store was settled, otherwise the first store's status.
    ''' </summary>
    Public Function InitializeShareProfileDB() As Boolean

        Dim eResStatus As Boolean = False
        Dim status As Boolean = False
        Dim bInitStatus As Boolean
        Dim bResStatus As Boolean = False

        Dim strTable As String

        Try

            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                strTable = ENTERPRISE_SHARE_PROFILE_DATABASE
                ' Dir returns an empty string when no file matches; the attribute mask widens the
                ' match to read-only, hidden and system files, so such a file still counts as
                ' existing.
                If Len(Dir(CurrentPath(strTable, True), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then bResStatus = False Else bResStatus = True
            Else
                ' For SQL the store counts as present only if its table exists in the named
                ' database, so a database lacking the table also leads to the creation step below.
                bResStatus = CheckProfileTableExistence("NTFSSecurityManager-" & My.Computer.Name, ErrorLogFileName, "SCPRSHAREtblShareSavedProfileDetails")
            End If

            If bResStatus = False Then
                ' IIf evaluates both branches before choosing, so CurrentPath runs even in SQL
                ' mode; the chosen value is a file path for MDB and the database name for SQL.
                status = CreateSavedShareProfilesDatabase(IIf(ADConnectionManager.BackEndDatabase = DatabaseOption.MDB, CurrentPath(ENTERPRISE_SHARE_PROFILE_DATABASE, True), "NTFSSecurityManager-" & My.Computer.Name))
                If Not status Then
                    WriteToLogFile(ErrorLogFileName, Err.Number, SHAREPROFILE_DB_CREATION_ERROR, MODULE_NAME, "InitializeShareProfileDB", "")
                End If
            Else
                status = True
            End If

            bInitStatus = status

            ' The enumeration store is checked the same way but is keyed on a different file in
            ' MDB mode and on EnumerationtblShares in SQL mode.
            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                strTable = ENTERPRISE_ENUMERATOR
                If Len(Dir(CurrentPath(strTable, True), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then eResStatus = False Else eResStatus = True
            Else
                eResStatus = CheckProfileTableExistence("NTFSSecurityManager-" & My.Computer.Name, ErrorLogFileName, "EnumerationtblShares")
            End If

            If eResStatus = False Then
                status = CreateHostListDatabase(IIf(ADConnectionManager.BackEndDatabase = DatabaseOption.MDB, CurrentPath(ENTERPRISE_ENUMERATOR, True), "NTFSSecurityManager-" & My.Computer.Name))
                If status = False Then
                    WriteToLogFile(ErrorLogFileName, Err.Number, SHAREPROFILE_DB_CREATION_ERROR, MODULE_NAME, "InitializeShareProfileDB", "")
                End If
            Else
                status = True
            End If

            bInitStatus = bInitStatus AndAlso status

        Catch ex As Exception
            WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "InitializeShareProfileDB", "")
        End Try
        Return bInitStatus
    End Function

    ''' <summary>
    ''' Creates the saved-profile table. In MDB mode the file and table are made only when the file
    ''' is absent, and an existing file counts as success without its table being inspected. In SQL
    ''' mode a missing database is created together with the table, while an existing database gets
    ''' the table only if ResourceTableExistsSQL reports it absent; that branch ends True once the
    ''' database is found to exist.
    ''' </summary>
    Private Function CreateSavedShareProfilesDatabase(ByVal strdbPath As String) As Boolean
        Dim db As Object = Nothing
        Dim bstatus As Boolean
        Dim err_no As Integer
        Dim err_desc As String
        bstatus = False
        Try
            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                If Len(Dir(strdbPath, FileAttribute.ReadOnly Or FileAttribute.Hidden)) = 0 Then 'create db
                    If CreateMDB(strdbPath, ErrorLogFileName) Then
                        If OpenConnection(db, strdbPath) Then
                            ' Columns hold a profile name, a share path and a domain name, one row
                            ' per share saved under a profile.
                            db.Execute("Create table [tblShareSavedProfileDetails] ([Profile Name] Text(150), [Share Path] Text(255), [Domain Name] text(255))")
                            bstatus = True
                        End If
                        CloseConnection(db)
                    End If
                Else
                    bstatus = True
                End If
            Else
                If ShareSelection.ScanUtilities.CheckSQLExistence(strdbPath, ErrorLogFileName) = False Then
                    If CreateSQLDatabase(strdbPath, ErrorLogFileName) Then
                        If OpenDBConnectionEx(db, strdbPath) Then
                            ' The SQL table carries the SCPRSHARE prefix so it can share one
                            ' database with the Enumeration-prefixed tables from
                            ' CreateHostListDatabase.
                            db.Execute("Create table [SCPRSHAREtblShareSavedProfileDetails] ([Profile Name] nvarchar(150), [Share Path] nvarchar(255), [Domain Name] nvarchar(255))")
                            bstatus = True
                        End If
                    End If
                Else
                    If OpenDBConnectionEx(db, strdbPath) Then
                        If ResourceTableExistsSQL(db, "SCPRSHAREtblShareSavedProfileDetails", ErrorLogFileName) = False Then
                            db.Execute("Create table [SCPRSHAREtblShareSavedProfileDetails] ([Profile Name] nvarchar(150), [Share Path] nvarchar(255), [Domain Name] nvarchar(255))")
                            bstatus = True
                        End If
                    End If
                    bstatus = True
                End If
            End If
        Catch ex As Exception
            err_no = Err.Number
            err_desc = Err.Description
            WriteToLogFile(ErrorLogFileName, err_no, err_desc, MODULE_NAME, "CreateSavedShareProfilesDatabase", Nothing)
        Finally
            ' Closes with the helper that matches the back end, which also covers the case where
            ' Execute throws after the connection has opened.
            If Not db Is Nothing Then
                If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                    CloseConnection(db)
                Else
                    CloseDBConnectionEx(db)
                End If
            End If
        End Try
        Return bstatus
    End Function

    ''' <summary>
    ''' Creates the five enumeration tables (accounts, shares, errors, report status, comparison
    ''' values). In MDB mode an existing file leaves the result False, since there is no Else
    ''' branch; InitializeShareProfileDB only calls this after finding the file absent. In SQL mode
    ''' the tables get an "Enumeration" prefix.
    ''' </summary>
    Private Function CreateHostListDatabase(ByVal strdbPath As String) As Boolean
        Dim db As Object = Nothing
        Dim bstatus As Boolean
        Dim err_no As Integer
        Dim err_desc As String
        bstatus = False
        Try
            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                If Len(Dir(strdbPath, FileAttribute.ReadOnly Or FileAttribute.Hidden)) = 0 Then 'create db
                    If CreateMDB(strdbPath, ErrorLogFileName) Then
                        If OpenConnection(db, strdbPath) Then
                            ' adExecuteNoRecords is the ADO option telling the provider that the
                            ' command returns no rows; Memo columns give unbounded text in the
                            ' MDB, matching nvarchar(max) on SQL.
                            db.execute("Create Table [tblAllAccounts] ([DomainName] Text(255),[ServerName] Text(255), [Account Name] Text(255), [Account Type] Text(25),[Account SID] Text(255))", , adExecuteNoRecords)
                            db.execute("Create Table [tblShares]      ([DomainName] Text(255), [ServerName] Text(255), [Share Name] Text(255), [Share Path] Text(255))", , adExecuteNoRecords)
                            db.execute("Create Table [tblError]  (Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)", , adExecuteNoRecords)
                            db.execute("Create Table [tblStatus] (Src Text(255), ReportName Text(255), ReportStatus Text(2),[ReportDate] Text(100))", , adExecuteNoRecords)
                            ' Sno orders rows of the comparison table, whose six Value columns
                            ' hold the compared values for each category and property.
                            db.execute("Create Table [tblComparison] (Category Text(255), Property Text(255), Value1 Memo, Value2 Memo, Value3 Memo, Value4 Memo, Value5 Memo, Value6 Memo, Sno Integer)", , adExecuteNoRecords)
                            bstatus = True
                        End If
                        CloseConnection(db)
                    End If
                End If
            Else
                If ShareSelection.ScanUtilities.CheckSQLExistence(strdbPath, ErrorLogFileName) = False Then
                    If CreateSQLDatabase(strdbPath, ErrorLogFileName) Then
                        If OpenDBConnectionEx(db, strdbPath) Then
                            db.execute("Create Table [EnumerationtblAllAccounts] ([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(255), [Account Type] nvarchar(25),[Account SID] nvarchar(255))", , adExecuteNoRecords)
                            db.execute("Create Table [EnumerationtblShares]([DomainName] nvarchar(255), [ServerName] nvarchar(255), [Share Name] nvarchar(255), [Share Path] nvarchar(255))", , adExecuteNoRecords)
                            db.execute("Create Table [EnumerationtblError]  (Src nvarchar(255), ReportName nvarchar(255), ErrorNumber Integer, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , adExecuteNoRecords)
                            db.execute("Create Table [EnumerationtblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2),[ReportDate] nvarchar(100))", , adExecuteNoRecords)
                            db.execute("Create Table [EnumerationtblComparison] (Category nvarchar(255), Property nvarchar(255), Value1 nvarchar(max), Value2 nvarchar(max), Value3 nvarchar(max), Value4 nvarchar(max), Value5 nvarchar(max), Value6 nvarchar(max), Sno Integer)", , adExecuteNoRecords)
                            bstatus = True
                            CloseDBConnectionEx(db)
                        End If
                    End If
                Else
                    If OpenDBConnectionEx(db, strdbPath) Then
                        ' Only EnumerationtblAllAccounts is probed: if it exists, none of the five
                        ' tables is created, and if it is missing all five are created, so a
                        ' database already holding any of the other four makes its Create fail and
                        ' the Catch returns False.
                        If ResourceTableExistsSQL(db, "EnumerationtblAllAccounts", ErrorLogFileName) = False Then
                            db.execute("Create Table [EnumerationtblAllAccounts] ([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(255), [Account Type] nvarchar(25),[Account SID] nvarchar(255))", , adExecuteNoRecords)
                            db.execute("Create Table [EnumerationtblShares]([DomainName] nvarchar(255), [ServerName] nvarchar(255), [Share Name] nvarchar(255), [Share Path] nvarchar(255))", , adExecuteNoRecords)
                            db.execute("Create Table [EnumerationtblError]  (Src nvarchar(255), ReportName nvarchar(255), ErrorNumber Integer, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , adExecuteNoRecords)
                            db.execute("Create Table [EnumerationtblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2),[ReportDate] nvarchar(100))", , adExecuteNoRecords)
                            db.execute("Create Table [EnumerationtblComparison] (Category nvarchar(255), Property nvarchar(255), Value1 nvarchar(max), Value2 nvarchar(max), Value3 nvarchar(max), Value4 nvarchar(max), Value5 nvarchar(max), Value6 nvarchar(max), Sno Integer)", , adExecuteNoRecords)
                            CloseDBConnectionEx(db)
                        End If
                        bstatus = True
                    End If
                    bstatus = True
                End If
            End If
        Catch ex As Exception
            err_no = Err.Number
            err_desc = Err.Description
            ' Logging is skipped when no log file name has been set; the result is forced to False
            ' either way.
            If Not String.IsNullOrEmpty(ErrorLogFileName) Then
                WriteToLogFile(ErrorLogFileName, err_no, err_desc, MODULE_NAME, "CreateHostListDatabase", Nothing)
            End If
            bstatus = False
        Finally
            If Not db Is Nothing Then

                If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                    CloseConnection(db)
                Else
                    CloseDBConnectionEx(db)
                End If

            End If
        End Try
        Return bstatus
    End Function

    ''' <summary>
    ''' Delegates to a COM helper created by ProgID and late-bound through Object, passing the two
    ''' ByRef outputs through for it to fill, and returns the helper's own Boolean result.
    ''' </summary>
    Public Function GetDomains(ByRef varDomains As Object, ByRef varEntriesRead As Object) As Boolean

        Dim objScanHelper As Object
        Dim status As Boolean


        ' Any error, including a failed CreateObject, jumps to ErrHandler, which logs, forces
        ' False and resumes at ExitHandler so the helper reference is released on every path.
        On Error GoTo ErrHandler

        status = False
        objScanHelper = CreateObject("NTFSManagerDomainScannerHelper.ScanProfileHelper")

        If ISEmpty(ErrorLogFileName) = False Then
            objScanHelper.ErrorLogFileName = ErrorLogFileName
        End If
        status = objScanHelper.GetDomainList(varDomains, varEntriesRead)
ExitHandler:
        GetDomains = status
        objScanHelper = Nothing
        Exit Function
ErrHandler:
        If ISEmpty(ErrorLogFileName) = False Then WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetDomains", Nothing)
        status = False
        Resume ExitHandler
    End Function

    ''' <summary>
    ''' Fills strComputerNames and varEntriesRead for one domain through the same COM helper,
    ''' passing lMode through unchanged.
    ''' </summary>
    Friend Function EnumerateDomain(ByVal strDomainName As String, ByRef strComputerNames As Object, ByRef varEntriesRead As Object, ByVal lMode As Integer) As Boolean

        Dim objScanHelper As Object
        Dim status As Boolean

        On Error GoTo ErrHandler


        ' Clears the output first so that a failed call leaves Nothing instead of a list from an
        ' earlier call.
        If Not IsNothing(strComputerNames) Then strComputerNames = Nothing

        status = False
        objScanHelper = CreateObject("NTFSManagerDomainScannerHelper.ScanProfileHelper")

        If ISEmpty(ErrorLogFileName) = False Then
            objScanHelper.ErrorLogFileName = ErrorLogFileName
        End If
        objScanHelper.GetComputerList(strDomainName, varEntriesRead, strComputerNames, lMode)
        ' Success here means only that GetComputerList returned without raising an error; its
        ' return value is not read.
        status = True
ExitHandler:
        objScanHelper = Nothing
        EnumerateDomain = status
        Exit Function

ErrHandler:
        If ISEmpty(ErrorLogFileName) = False Then WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "EnumerateDomain", Nothing)
        status = False
        Resume ExitHandler

    End Function

    ''' <summary>
    ''' Fills lstProfileList with the saved profile names read by GetShareSavedProfileListFromDB
    ''' from the configured store; on failure the list is left as the helper left it and the error
    ''' is logged.
    ''' </summary>
    Public Sub GetSavedShareProfile(ByRef lstProfileList As List(Of String))
        Dim lstDomains As New List(Of String)
        Try

            InitializeShareProfileDB()

            m_objShareProfileinfo.AppPath = AppPath
            m_objShareProfileinfo.ScanProfileMode = ShareProfileInfo.Modes.Create
            m_objShareProfileinfo.ErrorLogFile = ErrorLogFileName

            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                m_objShareProfileinfo.DatabasePath = Path.Combine(AppPath, ENTERPRISE_SHARE_PROFILE_DATABASE)
            Else
                m_objShareProfileinfo.DatabasePath = "NTFSSecurityManager-" & My.Computer.Name
            End If

            Dim objfrmProfile As New frmShareProfile(m_objShareProfileinfo)
            GetShareSavedProfileListFromDB(m_objShareProfileinfo.DatabasePath, lstProfileList, m_objShareProfileinfo.ErrorLogFile)

        Catch ex As Exception
            WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetSavedUserProfile", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares both stores and refreshes the shared profile info in Create mode without showing
    ''' any form.
    ''' </summary>
    Public Sub CreateNewAccountProfile(ByRef strNewProfileName As String)
        Try

            InitializeShareProfileDB()

            m_objShareProfileinfo.AppPath = AppPath
            m_objShareProfileinfo.ScanProfileMode = ShareProfileInfo.Modes.Create
            m_objShareProfileinfo.ErrorLogFile = ErrorLogFileName

            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                m_objShareProfileinfo.DatabasePath = Path.Combine(AppPath, ENTERPRISE_SHARE_PROFILE_DATABASE)
            Else
                m_objShareProfileinfo.DatabasePath = "NTFSSecurityManager-" & My.Computer.Name
            End If
            Dim objfrmProfile As New frmShareProfile(m_objShareProfileinfo)
            objfrmProfile = Nothing

        Catch ex As Exception
            WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CreateNewAccountProfile", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the stores and shared info in the same way as InvokeShareProfileDialog but does not
    ''' show the form; the result stays at its initial False.
    ''' </summary>
    Public Function EditExistingProfile(ByVal ProfileName As String) As Boolean
        Dim objfrmProfile As frmShareProfile
        Dim bstatus As Boolean = False
        Try

            InitializeShareProfileDB()

            m_objShareProfileinfo.AppPath = AppPath
            m_objShareProfileinfo.ScanProfileMode = ShareProfileInfo.Modes.Create
            m_objShareProfileinfo.ErrorLogFile = ErrorLogFileName

            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                m_objShareProfileinfo.DatabasePath = Path.Combine(AppPath, ENTERPRISE_SHARE_PROFILE_DATABASE)
            Else
                m_objShareProfileinfo.DatabasePath = "NTFSSecurityManager-" & My.Computer.Name
            End If

            objfrmProfile = New frmShareProfile(m_objShareProfileinfo)
        Catch ex As Exception
            WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "InvokeUserProfileDialog", Nothing)
        End Try
        Return bstatus
    End Function

    ''' <summary>
    ''' Loads the saved shares of one profile into dctAccount and returns True only when at least
    ''' one was found, e.g. a profile with 3 saved shares gives True and an empty profile gives
    ''' False.
    ''' </summary>
    Public Function GetProfileDetails(ByVal profilename As String, ByRef dctAccount As List(Of ShareDomainWrapper)) As Boolean


        Dim bStatus As Boolean = False

        Try
            InitializeShareProfileDB()

            m_objShareProfileinfo.AppPath = AppPath
            m_objShareProfileinfo.ScanProfileMode = ShareProfileInfo.Modes.Create
            m_objShareProfileinfo.ErrorLogFile = ErrorLogFileName

            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                m_objShareProfileinfo.DatabasePath = Path.Combine(AppPath, ENTERPRISE_SHARE_PROFILE_DATABASE)
            Else
                m_objShareProfileinfo.DatabasePath = "NTFSSecurityManager-" & My.Computer.Name
            End If

            dctAccount = GetShareProfileSavedShares(profilename, m_objShareProfileinfo.DatabasePath)

            ' If GetShareProfileSavedShares returns Nothing, reading Count throws, which is caught
            ' and logged, and the method returns False.
            If dctAccount.Count > 0 Then
                bStatus = True
            End If
        Catch ex As Exception
            WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "InvokeUserProfileDialog", Nothing)
        End Try
        Return bStatus
    End Function

#End Region
End Class
End Namespace
