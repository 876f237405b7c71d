' Creates or maintains one SQL database per application resource and, when a database is new,
' builds that resource's tables. CheckSQLDB turns the resource name into a database name with
' SQLDbName and asks Data.DatabaseModule whether that database exists. For seven settings-type
' resources, an existing database is opened, passed to CheckNewTablesSQL and, for five of them,
' seeded with SeedDefaultSettings. A missing database is created with CreateSQLDatabase, opened on
' a second connection and filled with Create Table statements chosen by resource name, some cases
' also calling MakeDefaultSQLTables. Failures are logged through WriteToLog and become a return
' value instead of an exception.
Option Explicit On

Imports NTFSManagerCommon

Partial Public Class DataHandler


#Region "Check SQL DB"

    ''' <summary>
    ''' Returns True only on the early exits for an existing settings database: after seeding
    ''' Filter, CustomView, CustomReport, Favorites or Schedule, or when opening any of the seven
    ''' settings databases fails. Every path that reaches the creation step returns False. That
    ''' covers a database just created, a failed creation, and an existing database for a resource
    ''' with no maintenance case. For example, "Reports" with an existing database is left untouched
    ''' and returns False. "Reports" with no database is created, gets the Reports tables and also
    ''' returns False. So False does not mean "database missing".
    ''' </summary>
    Public Function CheckSQLDB(ByVal AStr_Resource As String) As Boolean

        ' Despite its name, this flag is never returned. It starts True and drops to False only
        ' when CreateSQLDatabase reports success, so False means a fresh, empty database whose
        ' tables still have to be created.
        Dim LFlg_Result As Boolean
        ' Holds the existence check and also serves as the return value. It is forced to False
        ' before the table-creation step, so at the end a True can only come from the early exits
        ' or from an exception raised before that reset.
        Dim LFlg_DBExists As Boolean
        ' Connection used only for a database that already existed. It is declared as Object, so
        ' Close and the other members are resolved at run time.
        Dim LCnn_SQL As Object
        ' Second connection, opened only after a new database has been created. It starts as
        ' Nothing and is still passed to CloseDBConnectionEx on paths where it was never opened.
        Dim LCnn_SQLOld As Object = Nothing

        LFlg_Result = True
        ' Starts at Nothing because the Catch block passes it to CloseDBConnectionEx whatever
        ' stage the failure happened at.
        LCnn_SQL = Nothing

        Dim lStr_Name As String
        Dim lStr_sqlstr As String = String.Empty

        Try
            ' "." stands for the resource held in GStr_Resource. The substitution must come before
            ' SQLDbName and both Select Case blocks, which all key on the resource name rather
            ' than the database name.
            If AStr_Resource = "." Then
                AStr_Resource = GStr_Resource
            End If

            ' All database calls below use this derived name, while the table layout is chosen
            ' from AStr_Resource itself.
            lStr_Name = SQLDbName(AStr_Resource)

            ' Existence is checked once here; everything after branches on this value rather than
            ' asking the server again.
            LFlg_DBExists = Data.DatabaseModule.CheckSQLExistence(lStr_Name)

            ' Only these seven resource names get maintenance on an existing database. An existing
            ' database for any other resource passes the creation step without change, and the
            ' method returns False without opening it.
            Select Case AStr_Resource
                Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule", "DomainList", "ServerList"
                    If LFlg_DBExists = True Then
                        ' A failed open leaves the method at once with True. That skips
                        ' CheckNewTablesSQL, the seeding and the closing of this connection.
                        If OpenDBConnectionEx(LCnn_SQL, lStr_Name) = False Then
                            GoTo SkipToEnd
                        End If
                        ' Existing databases never reach the Create Table lists further down.
                        ' CheckNewTablesSQL, which receives both the database name and the
                        ' resource name, is the only table work done here for an existing database
                        ' of these seven resources.
                        CheckNewTablesSQL(lStr_Name, AStr_Resource)
                        Select Case AStr_Resource
                            ' The five resources listed here are seeded on every call against an
                            ' existing database, not only when it is created. DomainList and
                            ' ServerList fall through to CloseDBConnectionEx instead.
                            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                                ' Always True at this point, since this block is entered only when
                                ' the database exists.
                                If LFlg_DBExists = True Then
                                    ' SeedDefaultSettings receives the connection that is already
                                    ' open, so it must run before that connection is closed.
                                    SeedDefaultSettings(LCnn_SQL)
                                    ' Closed directly on the connection object rather than through
                                    ' CloseDBConnectionEx. The variable is then cleared so nothing
                                    ' later holds the closed connection.
                                    LCnn_SQL.Close()
                                    LCnn_SQL = Nothing
                                    ' Leaves the Try block and returns True, bypassing the
                                    ' creation step and the final close of LCnn_SQLOld.
                                    GoTo SkipToEnd
                                End If
                        End Select
                        ' Reached only for DomainList and ServerList. After closing, they continue
                        ' into the code below, which does nothing more for an existing database
                        ' and returns False.
                        CloseDBConnectionEx(LCnn_SQL)
                    End If
            End Select


            If LFlg_DBExists = False Then
                ' If creation returns False, LFlg_Result stays True. No tables are built, nothing
                ' is logged here, and the method returns False.
                If Data.DatabaseModule.CreateSQLDatabase(lStr_Name) = True Then
                    ' Marks the database as newly created; this is the only switch that enables
                    ' the Create Table block below.
                    LFlg_Result = False
                End If
            End If

            'Now update the sql db
            'since OLEDB can connect only after creating DB
            LFlg_DBExists = False
            ' Runs only when this call created the database, so each Create Table below is issued
            ' without first checking whether the table exists.
            If LFlg_Result = False Then
                ' The new database gets its own connection. If that connection cannot be opened,
                ' the database stays empty and the method still returns False.
                If OpenDBConnectionEx(LCnn_SQLOld, lStr_Name) = True Then

                    ' Each case lists the whole table set for one resource in a fresh database.
                    ' Statements run one after another on the same connection, and the first that
                    ' throws jumps to the Catch. The tables after it in that case are then not
                    ' created. A resource name with no case here gets an empty database.
                    Select Case AStr_Resource
                        Case "DomainList", "ServerList"
            LCnn_SQLOld.Execute("Create Table [tblDomains]([Domain Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table [tblServers]([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Server Type] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table [ tblADDomains]([Domain Name] nvarchar(255),[Forest Name] nvarchar(100))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table [ tblADServers]([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Server Type] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        ' The five settings resources share the largest table set: filters and
                        ' views, favorites, schedule definitions, per-task criteria and host and
                        ' folder lists, then primary keys, archives and configuration.
                        Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
            ' tblFilter and tblCustomView share the RLevel, Domain Name, Host Name and STab
            ' columns. Filter conditions and selected fields are kept as nvarchar(max) text.
            LCnn_SQLOld.Execute("Create Table [ tblFilter]([RLevel] nvarchar(255), [Domain Name] nvarchar(255), [Host Name] nvarchar(255), [STab] nvarchar(255), [Sno] Integer, [Conditions] nvarchar(max))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table [tblCustomView] ([RLevel] nvarchar(255), [Domain Name] nvarchar(255), [Host Name] nvarchar(255), [STab] nvarchar(255), [SFields] nvarchar(max) )", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblFavorites]([Domain Name] nvarchar(25), [Host Name] nvarchar(25))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblSchedules]([TaskName] nvarchar(255), [Src Name] nvarchar(255), [RLevel] nvarchar(25), [STab] nvarchar(50), [Option] nvarchar(50), [Host Input Option] Integer )", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblScheduleMast]  ([TaskName] nvarchar(255), [Src Name] nvarchar(255), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblScheduleMain]  ([TaskName] nvarchar(255), [TaskType] nvarchar(50))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblTipSetting] ([ShowTips] nvarchar(1))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("create table [tblUsefulKeys] ([Key Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblCustomPropertySettings]       ([Property Name] nvarchar(50), [Property Value] nvarchar(50))", , mGlob.adExecuteNoRecords)
            ' tblCriteria1, tblCriteria2 and tbltCustomList are keyed by TaskName and ReportID.
            LCnn_SQLOld.Execute("Create Table  [tblCriteria1] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria1] nvarchar (255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblCriteria2] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria2] nvarchar (255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tbltCustomList] (TaskName nvarchar(255), ReportID nvarchar(50), [Nodenvarchar] nvarchar (255), [NodeTag] nvarchar(50))", , mGlob.adExecuteNoRecords)
            ' tblDomSummaryHostsList and tblDomScanOption use 25-character names. This case also
            ' creates tblDomainSummaryHostsList and tblDomainScanOption, which add a Report Name
            ' column and use 255-character names.
            LCnn_SQLOld.Execute("Create Table  [tblDomSummaryHostsList] (TaskName nvarchar(255),[Domain Name] nvarchar(25), [Host Name] nvarchar(25))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table   [tblDomScanOption] (TaskName nvarchar(255),[Domain Name] nvarchar(25), [Option Number] Integer)", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblDomainSummaryHostsList] ([TaskName] nvarchar(255), [Report Name] nvarchar(80),[Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblDomainScanOption] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Scan Option] Integer)", , mGlob.adExecuteNoRecords)
            ' This host-list column layout recurs in the TempScheduleInfo, Reports and Power
            ' Search cases. Under Grant, Revoke and Copy prefixes it also appears in the
            ' Permission Manager case.
            LCnn_SQLOld.Execute("Create Table  [tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit,[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblAccountsList]([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table   [tblReportHostInputSettings] ([Domain Name] nvarchar(255), [TaskName] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , mGlob.adExecuteNoRecords)

                            ' Seeding sits between two groups of Create Table statements. In a new
                            ' database it runs when only the tables above exist, and the five
                            ' created after it are not there yet. The existing-database path seeds
                            ' through LCnn_SQL instead.
                            SeedDefaultSettings(LCnn_SQLOld)

            ' These five tables come after seeding, so an exception thrown inside
            ' SeedDefaultSettings leaves all of them uncreated.
            LCnn_SQLOld.Execute("Create Table  [tblPrimaryKeyList] ([Report Name] nvarchar(255),[Report Category] nvarchar(255),[Key1] nvarchar(255),[Key2] nvarchar(255),[Key3] nvarchar(255),[Key4] nvarchar(255),[Key5] nvarchar(255),[Key6] nvarchar(255),[Key7] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblArchiveList] ([ArchiveName] nvarchar(255),[ReportName] nvarchar(255),[ServerReportName] nvarchar(255),[ExportPath] nvarchar(255),[ReportCategory] nvarchar(255),[ArchivedDate] nvarchar(255),[ArchivedTime] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblArchiveHistory] ([ArchiveName] nvarchar(255),[ServerReportName] nvarchar(255),[ExportPath] nvarchar(255),[ReportName] nvarchar(255),[ReportCategory] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblConfigSettings] ([Server Name] nvarchar(255),[Email Address] nvarchar(255))", , mGlob.adExecuteNoRecords)
            ' The same table with the same columns is also created for TempScheduleInfo below.
            LCnn_SQLOld.execute("Create Table [tblScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , mGlob.adExecuteNoRecords)

                        ' TempScheduleInfo gets only the schedule-related subset of the settings
                        ' tables, with column lists identical to their settings counterparts. A
                        ' column change made in one case does not reach the other.
                        Case "TempScheduleInfo"
            LCnn_SQLOld.Execute("Create Table   [tblScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table   [tblSchedules]     ([TaskName] nvarchar(255), [Src Name] nvarchar(255), [RLevel] nvarchar(25), [STab] nvarchar(50), [Option] nvarchar(50), [Host Input Option] Integer)", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table   [tblCriteria1] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria1] nvarchar (255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table   [tblCriteria2] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria2] nvarchar (255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table   [tbltCustomList] (TaskName nvarchar(255), ReportID nvarchar(50), [Nodenvarchar] nvarchar (255), [NodeTag] nvarchar(50))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table   [tblDomainSummaryHostsList] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table   [tblDomainScanOption] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Scan Option] Integer)", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table   [tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table   [tblSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit,[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table   [tblAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table   [tblReportHostInputSettings] ([Domain Name] nvarchar(255), [TaskName] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , mGlob.adExecuteNoRecords)


                        Case "Domains"
                            ' Domains calls MakeDefaultSQLTables first, so those default tables
                            ' exist before the domain tables. If it throws, none of the tables
                            ' below are created.
                            MakeDefaultSQLTables(LCnn_SQLOld, lStr_Name)
            LCnn_SQLOld.Execute("Create Table   [tblDomainSummary] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Attribute] nvarchar(255))", , mGlob.adExecuteNoRecords)
            ' Unlike the settings version, this tblDomainSummaryHostsList has no TaskName or
            ' Report Name column.
            LCnn_SQLOld.Execute("Create Table   [tblDomainSummaryHostsList] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
            ' tblServers here uses 25, 65 and 15 character columns, against 255 in the DomainList
            ' case. The same table name therefore carries different limits depending on which case
            ' created it.
            LCnn_SQLOld.Execute("Create Table  [tblServers]([Domain Name] nvarchar(25), [Host Name] nvarchar(65), [Server Type] nvarchar(15))", , mGlob.adExecuteNoRecords)
            ' tblDisk, tblDiskSecurity and tblOther carry a Domain Name column here, but not in
            ' the Resources case, which keys on Host Name only.
            LCnn_SQLOld.Execute("Create Table   [tblDisk]([Domain Name] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Share Type] nvarchar(30), Comment nvarchar(max), Provider nvarchar(255), Path nvarchar(max), [Current Uses] nvarchar(15), [Maximum Uses] nvarchar(15))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblDiskSecurity]([Domain Name] nvarchar(255),[Server Name] nvarchar(255), [SecShareName] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblOther]([Domain Name] nvarchar(255),[Host Name] nvarchar(255), [Resource Name] nvarchar(255), [Source Type] nvarchar(100), [Maximum Uses] nvarchar(100), Path nvarchar(max))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table   [tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        Case "Resources", "Shares and Resources"
                            ' Resources and Shares and Resources share one table set, again
                            ' starting with MakeDefaultSQLTables. It covers shares, printers,
                            ' sessions, open files, folders, files and their security entries.
                            MakeDefaultSQLTables(LCnn_SQLOld, lStr_Name)
            LCnn_SQLOld.Execute("Create Table  [tblDisk]               ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Share Type] nvarchar(30), Comment nvarchar(max), Provider nvarchar(255), Path nvarchar(max), [Current Uses] nvarchar(15), [Maximum Uses] nvarchar(15))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblDiskSecurity]       ([Host Name] nvarchar(255), [SecShareName] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblOther]              ([Host Name] nvarchar(255), [Resource Name] nvarchar(255), [Source Type] nvarchar(100), [Maximum Uses] nvarchar(100), Path nvarchar(max))", , mGlob.adExecuteNoRecords)
                            LCnn_SQLOld.Execute("Create Table  [tblPrinter]            ([Host Name] nvarchar(255), [Printer Name] nvarchar(255), [Port Name] nvarchar(255), [Driver Name] nvarchar(255), Comment nvarchar(255), [Share Name] nvarchar(255), Location nvarchar(max))", , mGlob.adExecuteNoRecords)
            ' Opens, Time and Idle Time are bigint, while counts in the share tables such as
            ' Current Uses and Maximum Uses are stored as text.
            LCnn_SQLOld.Execute("Create Table  [tblCurrent]            ([Host Name] nvarchar(255), [Client] nvarchar(25), [User] nvarchar(255), [Opens] bigint, [Time] bigint, [Idle Time] bigint)", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblOpenFiles]          ([Host Name] nvarchar(255), [Open File] nvarchar(255), [Accessed By] nvarchar(255), [Locks] bigint, [Read] nvarchar(3), [Write] nvarchar(3), [Create] nvarchar(3))", , mGlob.adExecuteNoRecords)
                            LCnn_SQLOld.Execute("Create Table  [tblShares]             ([Host Name] nvarchar(255), [Shares Name] nvarchar(255), [Shares Path] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            LCnn_SQLOld.Execute("Create Table  [tblFolders]            ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            LCnn_SQLOld.Execute("Create Table  [tblFolderSecurity]     ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' [SNo] is nvarchar(10) here, while the Reports case declares [SNo] as
                            ' Int in its file tables.
                            LCnn_SQLOld.Execute("Create Table  [tblFiles]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] nvarchar(10) )", , mGlob.adExecuteNoRecords)
                            LCnn_SQLOld.Execute("Create Table  [tblFileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            LCnn_SQLOld.Execute("Create Table  [tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        ' EvalSettings gets a single table and, unlike Domains and Resources, no
                        ' call to MakeDefaultSQLTables.
                        Case "EvalSettings"
                LCnn_SQLOld.Execute("Create Table   [tblEvalInfo] ([Domain Name] nvarchar(32), [Domain DNS Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        Case "Enumerator"
            LCnn_SQLOld.Execute("Create Table  [tblAllAccounts] ([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(255), [Account Type] nvarchar(25),[Account SID] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblShares]      ([DomainName] nvarchar(255), [ServerName] nvarchar(255), [Share Name] nvarchar(255), [Share Path] nvarchar(255))", , mGlob.adExecuteNoRecords)
                ' MakeDefaultSQLTables runs after the two Enumerator tables, the reverse of the
                ' Domains and Resources order. A failure in it therefore leaves those two tables
                ' already created.
                MakeDefaultSQLTables(LCnn_SQLOld, lStr_Name)

                        ' Reports holds the domain and server inventory, task configuration and
                        ' status. It also holds one property table and one security table per
                        ' report type, paired by name, such as tblFolders-UserGroups with
                        ' tblFolders-UserGroups-FolderSecurity.
                        Case "Reports"
            ' [ErrorNumber] is bigint here, while the Power Search tblError declares ErrorNumber
            ' as int.
            LCnn_SQLOld.Execute("Create Table  [tblDomainMaster] (DomainName nvarchar(255),ServerName   nvarchar(255),ServerType nvarchar(255),OSType nvarchar(255), [ErrorNumber] bigint)", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblOSDetails] ( DomainName nvarchar(255),ServerName nvarchar(255), SPack nvarchar(255),BNumber nvarchar(255) )", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblReportConfig] (TaskName nvarchar(255), ReportID nvarchar(50), Name nvarchar(255), Detail nvarchar(255), Detail1 nvarchar(255), [AccountName] nvarchar(255))", , mGlob.adExecuteNoRecords)
            ' tblStatus here has no TaskName column; the Power Search version adds TaskName as its
            ' first column.
            LCnn_SQLOld.Execute("Create Table  [tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblDomains]       ([Domain Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblServers]       ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblShare]               (DomainName nvarchar(255),ServerName nvarchar(255), [ShareName] nvarchar(255), [ShareType] nvarchar(30), Comment nvarchar(max), Path nvarchar(max), [MaximumUses] nvarchar(15))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblShareSecurity]       (DomainName nvarchar(255),ServerName nvarchar(255), [SecShareName] nvarchar(255), [UserName] nvarchar(255), [Security] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblPrinter]          (DomainName nvarchar(255),  ServerName nvarchar(255),  PrinterName nvarchar(255), ShareName nvarchar(255), PortName nvarchar(255),  DriverName nvarchar(255), Comment nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblUserGroups-Folders]            ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblUserGroups-FolderSecurity]     ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblFolders-UserGroups]([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblFolders-UserGroups-FolderSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , mGlob.adExecuteNoRecords)
            ' ReportID comes after [Include subFolders] here, whereas the settings version puts it
            ' second. Inserts that rely on column position rather than names behave differently
            ' between the two.
            LCnn_SQLOld.Execute("Create Table  [tblSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblFolders-Users-FolderPermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblFolders-User-FolderPermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type(Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblFolders-Specific-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblFolders-Specific-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblFiles-Specific-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblFiles-Specific-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max),[Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblFolders-Users-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblFolders-User-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblFiles-Users-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblFiles-User-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max),[Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)
            ' tblServers1 has a Server Type column that this case's tblServers lacks, and uses 25,
            ' 65 and 15 character lengths.
            LCnn_SQLOld.Execute("Create Table  [tblServers1]       ([Domain Name] nvarchar(25), [Host Name] nvarchar(65), [Server Type] nvarchar(15))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , mGlob.adExecuteNoRecords)
            ' The UserGroups and Files-UserGroups file tables declare [SNo] as Int.
            LCnn_SQLOld.Execute("Create Table  [tblUserGroups-Files]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] Int)", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblUserGroups-FileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblFiles-UserGroups]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] Int)", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblFiles-UserGroups-FileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblDomains1]       ([Domain Name] nvarchar(25))", , mGlob.adExecuteNoRecords)
            ' This tblReportHostInputSettings has no TaskName column, unlike the versions in the
            ' settings, TempScheduleInfo and Power Search cases.
            LCnn_SQLOld.Execute("Create Table  [tblReportHostInputSettings] ([Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] int, [Profile Name] nvarchar(150), [Profile Type] Int)", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Int,[ProfileName] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table  [tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Int, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)

                        ' Power Search stores per-task inputs (folders, accounts, hosts and chosen
                        ' ACE types and permissions), plus run status, errors and results. Every
                        ' table in this case starts with TaskName, so rows from different tasks
                        ' sit in the same tables.
                        Case "Power Search"
            LCnn_SQLOld.Execute("Create Table [tblSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table [tblAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , mGlob.adExecuteNoRecords)
            ' This version has [Include Files] and [Show Exact Permissions] where the other cases
            ' have [Include Membership] and [Include SID].
            LCnn_SQLOld.Execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Files] nvarchar(3),[Show Exact Permissions] nvarchar(3))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create table [tblReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table [tblStatus] ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , mGlob.adExecuteNoRecords)
            ' tblError keeps the task and report names, an int ErrorNumber, the failing item and
            ' the message as nvarchar(max).
            LCnn_SQLOld.Execute("Create Table [tblError]  ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ErrorNumber int, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table [tblSelectedAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table [tblSelectedBasicPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table [tblSelectedAdvancedPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , mGlob.adExecuteNoRecords)

                            ' [Inheritance Mode], [ReportType] and [IsBasic] exist only in this
                            ' search-report table; the Grant, Revoke and Copy search-report tables
                            ' do not have them.
                            LCnn_SQLOld.Execute("Create Table [tblSearchReports]    ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[Inheritance Mode] Integer,[UserProfile] nvarchar(255),[User] nvarchar(5),[LocalGroup] nvarchar(5),[GlobalGroup] nvarchar(5),[ReportType] nvarchar(10),[IsBasic] nvarchar(10))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table [tblFolders-PowerSearch-Property] ([TaskName] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table [tblFolders-PowerSearch-Security]([TaskName] nvarchar(255),[Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255),[Access Control Type] nvarchar(25) ,[Permissions] nvarchar(max),[Extra Permissions]nvarchar(max), [Inherited] nvarchar(6),[SID] nvarchar(255),[Object Type] nvarchar(10))", , mGlob.adExecuteNoRecords)

                        ' Permission Manager keeps three parallel groups of task inputs, prefixed
                        ' Grant, Revoke and Copy, each with its own folder, account and host-input
                        ' tables. tblManagerReports and tblRevokeoptions sit outside that naming
                        ' pattern.
                        Case "Permission Manager"
            LCnn_SQLOld.Execute("Create Table [tblGrantSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table [tblGrantAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create table [tblGrantReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table [tblGrantHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , mGlob.adExecuteNoRecords)
            ' [Name] is limited to 25 characters in the Grant and Revoke ACE-type tables, against
            ' 255 in the Power Search tblSelectedAceTypes.
            LCnn_SQLOld.Execute("Create Table [tblGrantSelectedAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(25))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table [tblGrantSelectedApplyontoOption]    ([TaskName] nvarchar(255), [Name] nvarchar(255), [Mode] nvarchar(3))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table [tblGrantSelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table [tblGrantSelectedPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
            LCnn_SQLOld.Execute("Create Table [tblGrantSearchReports]    ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[UserProfile] nvarchar(255),[User] nvarchar(5),[LocalGroup] nvarchar(5),[GlobalGroup] nvarchar(5))", , mGlob.adExecuteNoRecords)
                            ' The Grant and Revoke account-enumeration tables store two sets of
                            ' choices side by side, each with a domain, a server and an Integer
                            ' option.
                            LCnn_SQLOld.Execute("Create Table [tblGrantAccountEnumerationInfo]([TaskName] nvarchar(255),[DCDomainName] nvarchar(255), [DCServerName] nvarchar(255),[DCOption] Integer,[WkDomainName] nvarchar(255), [WkServerName] nvarchar(255),[WkOption] Integer)", , mGlob.adExecuteNoRecords)
                            ' tblManagerReports is the only table in this case without a TaskName
                            ' column.
                            LCnn_SQLOld.Execute("Create Table [tblManagerReports] ([Path] nvarchar(255),[AccountName] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(255), [ApplyTo] nvarchar(255),[AccessType] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            LCnn_SQLOld.Execute("Create Table [tblRevokeoptions] ([TaskName] nvarchar(255),[Revokemode] nvarchar(3), [ExactPermissionMode] nvarchar(3))", , mGlob.adExecuteNoRecords)
                            ' The Revoke folder list adds an [Include Files] bit that the Grant
                            ' and Copy folder lists do not have.
                            LCnn_SQLOld.Execute("Create Table [tblRevokeSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit, [Include Files] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            LCnn_SQLOld.Execute("Create Table [tblRevokeAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , mGlob.adExecuteNoRecords)
                            LCnn_SQLOld.Execute("Create table [tblRevokeReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , mGlob.adExecuteNoRecords)
                            LCnn_SQLOld.Execute("Create Table [tblRevokeHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            LCnn_SQLOld.Execute("Create Table [tblRevokeSelectedAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(25))", , mGlob.adExecuteNoRecords)
                            LCnn_SQLOld.Execute("Create Table [tblRevokeSelectedPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            LCnn_SQLOld.Execute("Create Table [tblRevokeSearchReports]    ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[UserProfile] nvarchar(255),[User] nvarchar(5),[ShareProfile] nvarchar(255),[LocalGroup] nvarchar(5),[GlobalGroup] nvarchar(5))", , mGlob.adExecuteNoRecords)
                            LCnn_SQLOld.Execute("Create Table [tblRevokeAccountEnumerationInfo]([TaskName] nvarchar(255),[DCDomainName] nvarchar(255), [DCServerName] nvarchar(255),[DCOption] Integer,[WkDomainName] nvarchar(255), [WkServerName] nvarchar(255),[WkOption] Integer)", , mGlob.adExecuteNoRecords)
                            LCnn_SQLOld.Execute("Create Table [tblCopyHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            LCnn_SQLOld.Execute("Create table [tblCopyReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , mGlob.adExecuteNoRecords)
                            ' Copy keeps source and target folders in two tables with identical
                            ' columns.
                            LCnn_SQLOld.Execute("Create Table [tblCopySourceFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            LCnn_SQLOld.Execute("Create Table [tblCopyTargetFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            LCnn_SQLOld.Execute("Create Table [tblCopySearchReports] ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[UserProfile] nvarchar(255),[User] nvarchar(5),[SourceShareProfile] nvarchar(255),[TargetShareProfile] nvarchar(255),[LocalGroup] nvarchar(5),[GlobalGroup] nvarchar(5))", , mGlob.adExecuteNoRecords)
                            ' The Copy apply rules extend the Grant rule columns with inheritance
                            ' and selection switches, each stored as nvarchar(3).
                            LCnn_SQLOld.Execute("Create Table [tblCopySelectedApplyRules] ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3), [AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3), [SelectAll] nvarchar(3), [SelectExplicitOnly] nvarchar(3),[ExcludeExplicitOnly] nvarchar(3), [SelectInheritOnly] nvarchar(3),[ExcludeInheritOnly] nvarchar(3))", , mGlob.adExecuteNoRecords)
                            LCnn_SQLOld.Execute("Create Table [tblCopyShareIndex] ([TaskName] nvarchar(255), [ReportID] nvarchar(255), ServerName nvarchar(255), [ShareIndex] Integer, [DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            LCnn_SQLOld.Execute("Create Table [tblCopyAccountIndex] ([TaskName] nvarchar(255), [ReportID] nvarchar(255), ServerName nvarchar(255), [ShareIndex] Integer, [DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' Selected accounts carry the account SID and two flag columns, while
                            ' checked accounts carry an [Index] and a ReportID instead.
                            LCnn_SQLOld.Execute("Create Table [tblCopySelectedAccounts] ([TaskName] nvarchar(255), [Account Name] nvarchar(255), [Access Type] nvarchar(20), [Rights] nvarchar(255), [IsInherited] nvarchar(50), [ApplyTo] nvarchar(50),[AccountSID] nvarchar(255),[IFlg] nvarchar(50),[PFlg] nvarchar(50))", , mGlob.adExecuteNoRecords)
                            LCnn_SQLOld.Execute("Create Table [tblCopyCheckedAccounts] ([TaskName] nvarchar(255), [Account Name] nvarchar(255), [Access Type] nvarchar(20), [Rights] nvarchar(255), [IsInherited] nvarchar(50), [ApplyTo] nvarchar(50), [Index] Integer, [ReportID] nvarchar(50))", , mGlob.adExecuteNoRecords)

                        ' ViewReport gets a single table of account, path, permission, action and
                        ' task-status columns, with [Date] stored as nvarchar(50) rather than a
                        ' date type.
                        Case "ViewReport"
            LCnn_SQLOld.Execute("Create Table [tblViewReport] ([TaskName] nvarchar(255), [Account Name] nvarchar(255), [Date] nvarchar(50), [Share Path] nvarchar(255),[Permissions] nvarchar(255),[AccessType] nvarchar(255),[ApplyOnTo] nvarchar(255), [Action Performed] nvarchar(255), [Task Status] nvarchar(255))", , mGlob.adExecuteNoRecords)
                    End Select
                End If
            End If

            ' Reached on every path that neither jumped to SkipToEnd nor threw, including when
            ' LCnn_SQLOld was never opened and is still Nothing.
            CloseDBConnectionEx(LCnn_SQLOld)

        Catch ex As Exception
            ' Failures are logged rather than rethrown, using the VB Err object, which the runtime
            ' fills in when a Catch block handles an exception. The caller sees only the return
            ' value.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckSQLDB")
            ' Both connections are passed for closing because the exception may come from either
            ' path; whichever was never opened is still Nothing here.
            CloseDBConnectionEx(LCnn_SQLOld)
            CloseDBConnectionEx(LCnn_SQL)
        End Try

' The early exits jump here, and the Catch block falls through to it. After an exception the
' method returns LFlg_DBExists as it stood at the time. That is True if the failure came while
' maintaining an existing settings database, and False if it came before the existence check
' finished, or during or after creation.
SkipToEnd:
        Return LFlg_DBExists
    End Function

#End Region


End Class
