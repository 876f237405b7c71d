' Prepares the SQL Server database behind one named resource of a scheduled task, creating the
' database and its tables as needed. CheckScheduleSQLDB turns the resource into a database name
' and asks DatabaseModule whether that database exists. For the settings-style resources on an
' existing database, it upgrades their tables and seeds defaults through one connection and
' returns. Every other path creates the database if it is missing, opens a second connection and,
' depending on the resource name, issues CREATE TABLE for each missing table named
' strTimeStampedName plus a fixed suffix. Errors are logged and not rethrown.
Option Strict Off
Option Explicit On


Imports Microsoft.VisualBasic.Compatibility
Imports NTFSManagerCommon
Imports System.Data.OleDb
Imports NTFSManagerCollector
Imports System.Data.SqlClient
Imports Data
Partial Public Class DataHandler

#Region "Check Schedule SQL DB"

    ''' <summary>
    ''' Ensures the database for AStr_Resource exists and holds the tables that resource needs, with
    ''' strTimeStampedName prepended to every table name it checks or creates. The result is True
    ''' only when the database already existed and the function leaves before the reset that follows
    ''' SkipToSaveResult: an early return, or an exception raised before that reset. It is False
    ''' when no database name is found, and on every path that goes through the table-creation
    ''' block.
    ''' </summary>
    Public Function CheckScheduleSQLDB(ByVal AStr_Resource As String, ByVal strTimeStampedName As String) As Boolean
        ''Data Handler Code properly changed for SQL
        Dim sSQLDBName As String = ""
        ' Starts True and is set False after CreateSQLDatabase succeeds, but it is then forced
        ' False, so the table-creation block runs on every path that reaches it.
        Dim bReturnToCondition As Boolean
        ' Connection used only on the early upgrade-and-seed path. It is a plain Object, so its
        ' Close call is bound at run time, which Option Strict Off allows.
        Dim rss As Object = Nothing
        ' Separate connection for the table-creation block. It is closed at
        ' SkipToIfScheduleNoSQLTablesNeeded on the normal path and again in the Catch block.
        Dim rst As Object = Nothing
        ' Holds the DatabaseModule.CheckSQLExistence answer until it is cleared before table
        ' creation. Its value at the end is what the function returns.
        Dim bDefaultTablesExist As Boolean
        ' The initial True only matters until the unconditional reset further down.
        bReturnToCondition = True
        rss = Nothing
        ' One Try covers the whole method, so any failure in lookup, upgrade, seeding or CREATE
        ' TABLE ends up in the single Catch below and the method still returns.
        Try
            ' A resource of "." is replaced by GStr_Resource before anything else. Both the
            ' database-name lookup and both Select Case blocks therefore see the replaced name,
            ' not ".".
            If AStr_Resource = "." Then
                AStr_Resource = GStr_Resource
            End If
            ' SingleSQLDbName maps the resource to the database that holds it. An empty or null
            ' result skips all the work below.
            sSQLDBName = SingleSQLDbName(AStr_Resource)
            ' When no database name is found, nothing is opened or created and the function
            ' returns False, because bDefaultTablesExist still has its default value.
            If Not String.IsNullOrEmpty(sSQLDBName) Then
                ''Check it is in default or already scheduled
                bDefaultTablesExist = DatabaseModule.CheckSQLExistence(sSQLDBName)
                ' Only these seven resource names get the upgrade path. Any other name goes
                ' straight to SkipToSaveResult with bDefaultTablesExist as it was reported.
                Select Case AStr_Resource
                    ''Extra Used in Schedule
                    Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule", "DomainList", "ServerList"
                        ' The upgrade path runs only for a database that already exists. A missing
                        ' database falls through to be created below.
                        If bDefaultTablesExist Then
                            ' If the connection cannot be opened, the function returns True at
                            ' once, without upgrading, seeding or creating any table.
                            If OpenDBConnectionEx(rss, sSQLDBName) = False Then Return bDefaultTablesExist
                            ' UpgradeScheduleTables is given the database name and prefix rather
                            ' than rss, and it runs while rss is held open.
                            UpgradeScheduleTables(sSQLDBName, AStr_Resource, strTimeStampedName)
                            ' Splits the seven names. The first five seed defaults and return;
                            ' DomainList and ServerList close the connection and carry on to the
                            ' shared creation code.
                            Select Case AStr_Resource
                                ''Used in Schedule
                                Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                                    If Not bDefaultTablesExist Then GoTo SkipToSaveResult
                                    ' Seeds default settings through the open rss connection. This
                                    ' only happens for a database that already existed, after its
                                    ' tables were upgraded.
                                    Call SeedDefaultSettings(rss)
                                    ' rss is closed directly here rather than through
                                    ' CloseDBConnectionEx. The function then returns True, so
                                    ' these five resources never reach the table-creation block
                                    ' while their database exists.
                                    rss.Close()
                                    rss = Nothing
                                    Return bDefaultTablesExist
                            End Select
                            ' Only DomainList and ServerList reach this line. Their connection is
                            ' closed before they fall through to SkipToSaveResult with
                            ' bDefaultTablesExist still True.
                            mGlob.CloseDBConnectionEx(rss)
                        End If
                End Select
' Reached by fall-through from DomainList and ServerList, by any resource outside the first
' Select, and by the five settings resources when their database is missing.
SkipToSaveResult:
                ' Creates the database only when it was reported missing. The outcome of
                ' CreateSQLDatabase is recorded in bReturnToCondition.
                If bDefaultTablesExist = False Then
                    If DatabaseModule.CreateSQLDatabase(sSQLDBName) Then
                        bReturnToCondition = False
                    End If
                End If
                ' From here on the function's result is False, whether the database existed, was
                ' just created, or could not be created.
                bDefaultTablesExist = False
                bReturnToCondition = False
                ' Always entered, because bReturnToCondition was just set False.
                If bReturnToCondition = False Then
                    ' If the connection fails, the jump skips all table work but still lands on
                    ' the CloseDBConnectionEx call at SkipToIfScheduleNoSQLTablesNeeded.
                    If OpenDBConnectionEx(rst, sSQLDBName) = False Then GoTo SkipToIfScheduleNoSQLTablesNeeded

                    ' Chooses which tables to create from the resolved resource name. Names not
                    ' listed here create nothing.
                    Select Case AStr_Resource
                        ' DomainList and ServerList create no tables here. They only needed the
                        ' upgrade above or the database creation.
                        Case "DomainList", "ServerList"
                        ' The five settings resources reach this point only when their database
                        ' was missing. The branch only opens and closes the connection and creates
                        ' no tables.
                        Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                        ' TempScheduleInfo also creates no tables. The branch exists so the name
                        ' is listed explicitly.
                        Case "TempScheduleInfo"
                            'Added for rescheduling
                        Case "Domains"
                            ''Start - Power Search
                            MakeDefaultScheduleSQLTables(rst, sSQLDBName, strTimeStampedName)
                            ' Every CREATE TABLE in this method is guarded by an existence check
                            ' on the prefixed name. Calling again with the same strTimeStampedName
                            ' creates only the tables still missing. For example, with a prefix of
                            ' S1_, this checks for S1_tblDomainSummary and creates it only if
                            ' absent.
                            If SqlObjectExists(rst, strTimeStampedName & "tblDomainSummary") = False Then _
                            rst.Execute("Create Table   [" & strTimeStampedName & "tblDomainSummary] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Attribute] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            If SqlObjectExists(rst, strTimeStampedName & "tblDomainSummaryHostsList") = False Then _
                            rst.Execute("Create Table   [" & strTimeStampedName & "tblDomainSummaryHostsList] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ' This tblServers has three narrow columns (25, 65 and 15 characters).
                            ' The Reports branch creates a two-column tblServers of 255 characters
                            ' under the same name. For a given prefix, whichever branch runs first
                            ' decides the shape, because the existence check skips the later one.
                            If SqlObjectExists(rst, strTimeStampedName & "tblServers") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblServers]([Domain Name] nvarchar(25), [Host Name] nvarchar(65), [Server Type] nvarchar(15))", , mGlob.adExecuteNoRecords)

                            ' The Domains form of tblDisk starts with [Domain Name]. The Resources
                            ' form below omits that column, so the two cannot both exist under one
                            ' prefix.
                            If SqlObjectExists(rst, strTimeStampedName & "tblDisk") = False Then _
                            rst.Execute("Create Table   [" & strTimeStampedName & "tblDisk]([Domain Name] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Share Type] nvarchar(30), Comment nvarchar(max), Provider nvarchar(255), Path nvarchar(max), [Current Uses] nvarchar(15), [Maximum Uses] nvarchar(15))", , mGlob.adExecuteNoRecords)

                            ' This security table names its host column [Server Name], unlike
                            ' [Host Name] in the Resources variant.
                            If SqlObjectExists(rst, strTimeStampedName & "tblDiskSecurity") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblDiskSecurity]([Domain Name] nvarchar(255),[Server Name] nvarchar(255), [SecShareName] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ' tblOther uses nvarchar(max) for Path, so paths are not limited to
                            ' 255 characters here.
                            If SqlObjectExists(rst, strTimeStampedName & "tblOther") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblOther]([Domain Name] nvarchar(255),[Host Name] nvarchar(255), [Resource Name] nvarchar(255), [Source Type] nvarchar(100), [Maximum Uses] nvarchar(100), Path nvarchar(max))", , mGlob.adExecuteNoRecords)

                            ''Start - Profile related table alteration schedule 
                            If SqlObjectExists(rst, strTimeStampedName & "tblProfileComputerList") = False Then _
                            rst.Execute("Create Table   [" & strTimeStampedName & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ''Profile related work sched End
                        Case "Resources", "Shares and Resources"

                            ''Start - Power Search
                            MakeDefaultScheduleSQLTables(rst, sSQLDBName, strTimeStampedName)
                            ' Resources and Shares and Resources share one branch. It first
                            ' creates the default schedule tables, then the host-level tables
                            ' without a domain column.
                            If SqlObjectExists(rst, strTimeStampedName & "tblDisk") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblDisk]     ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Share Type] nvarchar(30), Comment nvarchar(max), Provider nvarchar(255), Path nvarchar(max), [Current Uses] nvarchar(15), [Maximum Uses] nvarchar(15))", , mGlob.adExecuteNoRecords)
                            If SqlObjectExists(rst, strTimeStampedName & "tblDiskSecurity") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblDiskSecurity]       ([Host Name] nvarchar(255), [SecShareName] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            If SqlObjectExists(rst, strTimeStampedName & "tblOther") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblOther]              ([Host Name] nvarchar(255), [Resource Name] nvarchar(255), [Source Type] nvarchar(100), [Maximum Uses] nvarchar(100), Path nvarchar(max))", , mGlob.adExecuteNoRecords)
                            ' Printer Location is nvarchar(max), while the other printer columns
                            ' are capped at 255.
                            If SqlObjectExists(rst, strTimeStampedName & "tblPrinter") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblPrinter]            ([Host Name] nvarchar(255), [Printer Name] nvarchar(255), [Port Name] nvarchar(255), [Driver Name] nvarchar(255), Comment nvarchar(255), [Share Name] nvarchar(255), Location nvarchar(max))", , mGlob.adExecuteNoRecords)
                            ' Opens, Time and Idle Time are stored as bigint, so values written
                            ' here must be numeric rather than text.
                            If SqlObjectExists(rst, strTimeStampedName & "tblCurrent") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblCurrent]            ([Host Name] nvarchar(255), [Client] nvarchar(25), [User] nvarchar(255), [Opens] bigint, [Time] bigint, [Idle Time] bigint)", , mGlob.adExecuteNoRecords)
                            ' Read, Write and Create hold at most three characters each.
                            If SqlObjectExists(rst, strTimeStampedName & "tblOpenFiles") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblOpenFiles]          ([Host Name] nvarchar(255), [Open File] nvarchar(255), [Accessed By] nvarchar(255), [Locks] bigint, [Read] nvarchar(3), [Write] nvarchar(3), [Create] nvarchar(3))", , mGlob.adExecuteNoRecords)
                            ' Shares Path is capped at 255 characters, unlike the nvarchar(max)
                            ' Path columns in tblDisk and tblOther.
                            If SqlObjectExists(rst, strTimeStampedName & "tblShares") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblShares]             ([Host Name] nvarchar(255), [Shares Name] nvarchar(255), [Shares Path] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' tblFolders and tblFolderSecurity form a pair: folder rows keyed by
                            ' host and share, and the permission entries for those folders.
                            If SqlObjectExists(rst, strTimeStampedName & "tblFolders") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblFolders]            ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' Apply To and Inherited follow the same column layout as the
                            ' file-level security table below, so both can be read by the same
                            ' column names.
                            If SqlObjectExists(rst, strTimeStampedName & "tblFolderSecurity") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblFolderSecurity]     ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' In this branch SNo is text, nvarchar(10). In the Reports tables
                            ' tblUserGroups-Files and tblFiles-UserGroups it is Int.
                            If SqlObjectExists(rst, strTimeStampedName & "tblFiles") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblFiles]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] nvarchar(10) )", , mGlob.adExecuteNoRecords)
                            ' The column names contain a slash, which is legal only because every
                            ' identifier is wrapped in square brackets.
                            If SqlObjectExists(rst, strTimeStampedName & "tblFileSecurity") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblFileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ''Start - Profile related table alteration schedule 
                            If SqlObjectExists(rst, strTimeStampedName & "tblProfileComputerList") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ''Profile related work sched End
                            ''End - Power Search
                        Case "EvalSettings"

                        ' Reports creates its tables without first calling
                        ' MakeDefaultScheduleSQLTables, unlike the Domains and Resources branches.
                        Case "Reports"
                            ' ErrorNumber is bigint. The other tblDomainMaster columns are free
                            ' text up to 255 characters.
                            If SqlObjectExists(rst, strTimeStampedName & "tblDomainMaster") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblDomainMaster] (DomainName nvarchar(255),ServerName   nvarchar(255),ServerType nvarchar(255),OSType nvarchar(255), [ErrorNumber] bigint)", , mGlob.adExecuteNoRecords)

                            ' tblOSDetails stores SPack and BNumber as text, not numbers.
                            If SqlObjectExists(rst, strTimeStampedName & "tblOSDetails") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblOSDetails] ( DomainName nvarchar(255),ServerName nvarchar(255), SPack nvarchar(255),BNumber nvarchar(255) )", , mGlob.adExecuteNoRecords)

                            ' tblReportConfig links a task name and report ID to name, detail and
                            ' account values.
                            If SqlObjectExists(rst, strTimeStampedName & "tblReportConfig") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblReportConfig] (TaskName nvarchar(255), ReportID nvarchar(50), Name nvarchar(255), Detail nvarchar(255), Detail1 nvarchar(255), [AccountName] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ' ReportStatus is limited to two characters. Folder Path is
                            ' nvarchar(max).
                            If SqlObjectExists(rst, strTimeStampedName & "tblStatus") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , mGlob.adExecuteNoRecords)

                            ' tblDomains allows 255-character domain names, while tblDomains1
                            ' further down allows only 25.
                            If SqlObjectExists(rst, strTimeStampedName & "tblDomains") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblDomains]       ([Domain Name] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ' This two-column tblServers is skipped if a Domains run with the same
                            ' prefix already created the three-column version.
                            If SqlObjectExists(rst, strTimeStampedName & "tblServers") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblServers]       ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ' tblShare uses unspaced column names (DomainName, ServerName) rather
                            ' than the spaced names of the Domains and Resources tables.
                            If SqlObjectExists(rst, strTimeStampedName & "tblShare") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblShare]([DomainName] nvarchar(255),[ServerName] nvarchar(255), [ShareName] nvarchar(255), [ShareType] nvarchar(30), Comment nvarchar(max), Path nvarchar(max), [MaximumUses] nvarchar(15))", , mGlob.adExecuteNoRecords)

                            ' tblShareSecurity follows the same unspaced naming as tblShare.
                            If SqlObjectExists(rst, strTimeStampedName & "tblShareSecurity") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblShareSecurity]       (DomainName nvarchar(255),ServerName nvarchar(255), [SecShareName] nvarchar(255), [UserName] nvarchar(255), [Security] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            If SqlObjectExists(rst, strTimeStampedName & "tblPrinter") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblPrinter]          (DomainName nvarchar(255),  ServerName nvarchar(255),  PrinterName nvarchar(255), ShareName nvarchar(255), PortName nvarchar(255),  DriverName nvarchar(255), Comment nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ' Hyphens in the table names are why each name, with its prefix, is
                            ' enclosed in square brackets.
                            If SqlObjectExists(rst, strTimeStampedName & "tblUserGroups-Folders") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblUserGroups-Folders]            ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ' The user-group security tables add Access Type, SID, Account Type
                            ' and an nvarchar(max) Member of column to the usual permission
                            ' columns.
                            If SqlObjectExists(rst, strTimeStampedName & "tblUserGroups-FolderSecurity") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblUserGroups-FolderSecurity]     ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , mGlob.adExecuteNoRecords)

                            ' tblFolders-UserGroups repeats the tblFolders layout and is paired
                            ' with the security table that follows it.
                            If SqlObjectExists(rst, strTimeStampedName & "tblFolders-UserGroups") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblFolders-UserGroups]([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ' This security table has the same column set as
                            ' tblUserGroups-FolderSecurity above.
                            If SqlObjectExists(rst, strTimeStampedName & "tblFolders-UserGroups-FolderSecurity") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblFolders-UserGroups-FolderSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , mGlob.adExecuteNoRecords)

                            ' Folder Level is an int and Include subFolders is a bit, so writers
                            ' must supply a number and a true/false value for them.
                            If SqlObjectExists(rst, strTimeStampedName & "tblSharedFoldersList") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ' tblAccountsList ties account names to a task name, server and report
                            ' ID.
                            If SqlObjectExists(rst, strTimeStampedName & "tblAccountsList") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , mGlob.adExecuteNoRecords)

                            ' The folder-permissions tables come as pairs: a folder list and a
                            ' matching security table.
                            If SqlObjectExists(rst, strTimeStampedName & "tblFolders-Users-FolderPermissions") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblFolders-Users-FolderPermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ' The column name contains parentheses and an ampersand, so it must
                            ' stay bracketed in any query that reads it.
                            If SqlObjectExists(rst, strTimeStampedName & "tblFolders-User-FolderPermissionsSecurity") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblFolders-User-FolderPermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type(Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)

                            ' The effective-permissions tables pair a folder or file list with a
                            ' security table whose permissions column is nvarchar(max).
                            If SqlObjectExists(rst, strTimeStampedName & "tblFolders-Specific-EffectivePermissions") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblFolders-Specific-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ' Uses [User/Group Name] and [Effective Permissions] in place of [User
                            ' Name] and [Security].
                            If SqlObjectExists(rst, strTimeStampedName & "tblFolders-Specific-EffectivePermissionsSecurity") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblFolders-Specific-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)

                            ' The file-level list adds Folder/File Type, capped at 35 characters,
                            ' to the folder columns.
                            If SqlObjectExists(rst, strTimeStampedName & "tblFiles-Specific-EffectivePermissions") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblFiles-Specific-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ' Same layout as the folder-level effective-permissions security
                            ' table, with file-oriented name and path columns.
                            If SqlObjectExists(rst, strTimeStampedName & "tblFiles-Specific-EffectivePermissionsSecurity") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblFiles-Specific-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max),[Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)

                            ' This list is paired with
                            ' tblFolders-User-EffectivePermissionsSecurity. The list name says
                            ' Users while the security table name says User.
                            If SqlObjectExists(rst, strTimeStampedName & "tblFolders-Users-EffectivePermissions") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblFolders-Users-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ' Same columns as tblFolders-Specific-EffectivePermissionsSecurity.
                            If SqlObjectExists(rst, strTimeStampedName & "tblFolders-User-EffectivePermissionsSecurity") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblFolders-User-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)

                            ' Same file-list layout as tblFiles-Specific-EffectivePermissions.
                            If SqlObjectExists(rst, strTimeStampedName & "tblFiles-Users-EffectivePermissions") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblFiles-Users-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ' Same columns as tblFiles-Specific-EffectivePermissionsSecurity.
                            If SqlObjectExists(rst, strTimeStampedName & "tblFiles-User-EffectivePermissionsSecurity") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblFiles-User-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max),[Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)

                            ' tblServers1 has the same narrow three-column shape as the Domains
                            ' form of tblServers.
                            If SqlObjectExists(rst, strTimeStampedName & "tblServers1") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblServers1]       ([Domain Name] nvarchar(25), [Host Name] nvarchar(65), [Server Type] nvarchar(15))", , mGlob.adExecuteNoRecords)

                            ' Hide Identical Permissions, Include Membership and Include SID each
                            ' hold at most three characters.
                            If SqlObjectExists(rst, strTimeStampedName & "tblFolderPermReportLevelOptions") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , mGlob.adExecuteNoRecords)

                            ' In this table SNo is an Int, not nvarchar(10) as in the Resources
                            ' tblFiles.
                            If SqlObjectExists(rst, strTimeStampedName & "tblUserGroups-Files") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblUserGroups-Files]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] Int)", , mGlob.adExecuteNoRecords)

                            ' tblUserGroups-FileSecurity uses the same extended column set as the
                            ' user-group folder security table.
                            If SqlObjectExists(rst, strTimeStampedName & "tblUserGroups-FileSecurity") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblUserGroups-FileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , mGlob.adExecuteNoRecords)

                            ' Same shape as tblUserGroups-Files, including the Int SNo column.
                            If SqlObjectExists(rst, strTimeStampedName & "tblFiles-UserGroups") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblFiles-UserGroups]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] Int)", , mGlob.adExecuteNoRecords)

                            ' Same columns as tblUserGroups-FileSecurity.
                            If SqlObjectExists(rst, strTimeStampedName & "tblFiles-UserGroups-FileSecurity") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblFiles-UserGroups-FileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , mGlob.adExecuteNoRecords)

                            ' tblDomains1 caps domain names at 25 characters, compared with 255 in
                            ' tblDomains.
                            If SqlObjectExists(rst, strTimeStampedName & "tblDomains1") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblDomains1]       ([Domain Name] nvarchar(25))", , mGlob.adExecuteNoRecords)

                            ' Host Input Option and Profile Type are ints, so writers must supply
                            ' numbers for them.
                            If SqlObjectExists(rst, strTimeStampedName & "tblReportHostInputSettings") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblReportHostInputSettings] ([Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] int, [Profile Name] nvarchar(150), [Profile Type] Int)", , mGlob.adExecuteNoRecords)

                            ' HostOption is an int. ProfileName allows 255 characters here,
                            ' compared with 150 in tblProfileComputerList.
                            If SqlObjectExists(rst, strTimeStampedName & "tblHostsListForObjectEnum") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Int,[ProfileName] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            'Moved to below cos this tbl is no more in Domain radio button
                            If SqlObjectExists(rst, strTimeStampedName & "tblProfileComputerList") = False Then _
                            rst.Execute("Create Table  [" & strTimeStampedName & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Int, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)


                        ' Power Search and EvalSettings create no tables in this method.
                        Case "Power Search"

                    End Select
                End If

' Reached after the Select finishes or when the second connection could not be opened. rst is
' closed on both paths.
SkipToIfScheduleNoSQLTablesNeeded:
                mGlob.CloseDBConnectionEx(rst)
            End If

        Catch ex As System.Exception
            ' Inside a Catch, the Err object carries the caught exception's number and
            ' description, and these are logged under this module and method name.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckScheduleSQLDB")
            ' Only rst is closed here. The function then returns whatever bDefaultTablesExist held
            ' when the exception occurred.
            mGlob.CloseDBConnectionEx(rst)
        End Try
        ' False on every path through the table-creation block and when no database name was
        ' found. True only as described at the top of the method.
        Return bDefaultTablesExist
    End Function


#End Region

End Class
