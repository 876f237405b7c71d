' Makes sure the Access database behind a named resource exists and holds the tables that resource
' needs, all through the single method CheckDb. DbName turns the resource name into a file path.
' For five settings resources and two list resources, an existing file is opened over ADO with the
' Jet 4.0 provider and passed to UpgradeSchema; the settings resources are then reseeded and
' accepted. Every other case asks CreateMDB to create the file, and only when it reports success
' does the method open the file and run the CREATE TABLE statements for that resource. Option
' Strict Off lets the connection be held as Object and called late-bound, and lets Len results act
' as Boolean tests.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Public Class DataHandler

    ''' <summary>
    ''' Returns True in two cases: a settings database already existed and was upgraded and seeded,
    ''' or CreateMDB succeeded and the creation branch ran. Returns False when CreateMDB returns
    ''' False. DomainList and ServerList always reach CreateMDB, even after upgrading an existing
    ''' file, so their result is whatever that call returns. A resource name with no matching Case
    ''' still gets a file from CreateMDB and True, but no tables.
    ''' </summary>
    Public Function CheckDb(ByVal AStr_Resource As String) As Boolean
        ' Because the handler at ErrHandle does Resume Next, every runtime error in this method is
        ' ignored and execution continues at the following statement. A CREATE TABLE that fails,
        ' for example because the table already exists, is simply skipped. If Open itself fails,
        ' the later Execute calls fail too, and the method still goes on to set its result.
        On Error GoTo ErrHandle
        ' Created by ProgID and held as Object, so every call on it is late-bound. Member names
        ' such as execute and Execute resolve to the same method regardless of case.
        Dim LObj_DB As Object
        Dim LStr_DB As String

        ' A dot means the current resource, taken from the shared GStr_Resource. Both the path
        ' lookup and every Select Case below use the substituted name.
        If AStr_Resource = "." Then
            AStr_Resource = GStr_Resource
        End If
        CheckDb = True
        ' This one path serves as the Dir existence test, the Jet Data Source, and the argument to
        ' CreateMDB and the helper calls, so DbName alone decides which file each resource maps
        ' to.
        LStr_DB = DbName(AStr_Resource)
        ' First pass: only the seven resources listed here can accept an already existing file.
        ' Every other resource goes straight to CreateMDB.
        Select Case AStr_Resource
            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule", "DomainList", "ServerList"
                ' Dir returns the file name when the file exists and an empty string when it does
                ' not, and a non-zero length counts as True under Option Strict Off. For an
                ' existing settings file the test passes and the file is opened. For a missing one
                ' the block is skipped and creation follows.
                If Len(Trim(Dir(LStr_DB))) Then
                    ' The Jet 4.0 OLE DB provider reads .mdb files and is only available to 32-bit
                    ' processes, so the host has to run as 32-bit for these Open calls to succeed.
                    LObj_DB = CreateObject("ADODB.Connection")
                    LObj_DB.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & LStr_DB)
                    ' Called only for a file that existed before this call, and before any
                    ' seeding. It receives the path, not the open connection.
                    UpgradeSchema(LStr_DB, AStr_Resource)
                    ' DomainList and ServerList are left out of this inner list. After the upgrade
                    ' they do not return here; they fall through to CreateMDB below.
                    Select Case AStr_Resource
                        Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                            ' The file is tested again after UpgradeSchema has run. If the file is
                            ' gone, the connection is closed below and creation is attempted
                            ' instead.
                            If Len(Trim(Dir(LStr_DB))) Then
                                ' For an existing settings file, seeding runs on every CheckDb
                                ' call, not only when the file is new. It also runs right after
                                ' the tables are created in the creation branch.
                                SeedDefaultSettings(LObj_DB)
                                LObj_DB.Close()
                                LObj_DB = Nothing
                                ' Early success exit: the creation code is never reached for a
                                ' settings database whose file still exists.
                                CheckDb = True
                                Exit Function
                            End If
                    End Select
                    ' Reached in two cases: DomainList or ServerList after upgrading an existing
                    ' file, or a settings resource whose file disappeared during the upgrade. The
                    ' connection is closed before CreateMDB is given the same path.
                    LObj_DB.Close()
                    LObj_DB = Nothing
                End If
        End Select
        ' Set to False before the creation attempt, so the exit in the failure branch returns
        ' False.
        CheckDb = False
        ' Only a True result from CreateMDB leads to the table building below. On False the method
        ' makes one of two targeted repairs and leaves with False.
        If Global.Data.DatabaseModule.CreateMDB(LStr_DB) = False Then
            ' These comparisons ignore case through InvariantCultureIgnoreCase. For Permission
            ' Manager, the path is handed to InitializeDatabase instead of having its tables built
            ' one by one here.
            If String.Equals("Permission Manager", AStr_Resource, StringComparison.InvariantCultureIgnoreCase) Then
                InitializeDatabase(LStr_DB)
            ElseIf String.Equals("ViewReport", AStr_Resource, StringComparison.InvariantCultureIgnoreCase) And Not TableExists(LStr_DB, "tblCAPHistory") Then
                ' Same late-bound connection pattern as the creation path, opened only to add this
                ' one table.
                LObj_DB = CreateObject("ADODB.Connection")
                LObj_DB.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & LStr_DB)
                ' The trailing 128 is adExecuteNoRecords, which tells ADO the command returns no
                ' rows so no Recordset is built. The skipped middle argument is the
                ' RecordsAffected output.
                LObj_DB.execute("Create Table [tblCAPHistory] ([TaskName] Memo, [Date] Date, [Share Path] Memo,[Policy Name] TEXT(255), [Action Performed] Memo, [Task Status] Memo)", , 128)
                LObj_DB.Close()
            End If
            ' Leaves with False even when the ViewReport table was just added.
            Exit Function
        End If
        ' Reached only when CreateMDB returned True. A new connection is opened to the file at the
        ' same path.
        LObj_DB = CreateObject("ADODB.Connection")
        LObj_DB.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & LStr_DB)

        ' Second pass: picks the table set for the resource. Several databases define tables with
        ' the same name but different columns or widths, so code that reads or writes a table must
        ' know which resource's file it is using.
        Select Case AStr_Resource
            ' Scheduling data for a task; every table here is keyed by TaskName.
            Case "TempScheduleInfo"
                ' Same columns as tblScheduleMast in the settings database, except that the second
                ' column is [Report Name] Text(55) rather than [Src Name] Text(255). Brackets are
                ' required around names with spaces and around reserved words such as Print,
                ' Option and Date.
                LObj_DB.execute("Create Table [tblScheduledReports]  ([TaskName] Text(255), [Report Name] Text(55), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [Print] Text(1), [Printer] Text(255), [File Name] Text(255), [Report Title] Text(255),[Email] text(6),[Email Format] text(6),[To Address] memo,[From Address] memo,[Mail Subject] Text(255),[Mail Body] memo,[SMTP Server] text(50),[Is Zip] text(6),[Display Name] memo)", , 128)
                ' Identical to tblSchedules in the settings database.
                LObj_DB.execute("Create Table [tblSchedules]     ([TaskName] Text(255), [Src Name] Text(255), [RLevel] Text(25), [STab] Text(50), [Option] Text(50), [Host Input Option] Number)", , 128)
                LObj_DB.execute("Create table tblCriteria1 (TaskName Text(255), ReportID Text(50), [Criteria1] Text (255))", , 128)
                LObj_DB.execute("Create table tblCriteria2 (TaskName Text(255), ReportID Text(50), [Criteria2] Text (255))", , 128)
                LObj_DB.execute("Create table tbltCustomList (TaskName Text(255), ReportID Text(50), [NodeText] Text (255), [NodeTag] Text(50))", , 128)
                ' This version carries [Report Name]. The Domains database defines a two-column
                ' table with the same name.
                LObj_DB.execute("Create table tblDomainSummaryHostsList ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Host Name] Text(255))", , 128)
                LObj_DB.execute("Create table tblDomainScanOption ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Scan Option] Integer)", , 128)
                ' Created with these same columns in the settings, Reports and Power Search
                ' databases as well.
                LObj_DB.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                ' YesNo gives a Jet Boolean column. ReportID is the second column here, while the
                ' Reports and Power Search versions put it after [Include subFolders], so an
                ' insert that relies on column position must follow the order of the file it
                ' targets.
                LObj_DB.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255))", , 128)
                LObj_DB.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , 128)
                LObj_DB.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Membership] Text(3),[Include SID] Text(3))", , 128)
                ' TaskName is the second column here. The Reports version has no TaskName, and the
                ' Power Search version puts it first.
                LObj_DB.execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [TaskName] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)

            ' The five settings resources all get the same tables, and this is the only branch
            ' that calls SeedDefaultSettings. Order matters: seeding runs after the first batch of
            ' tables exists and before tblPrimaryKeyList and the archive and config tables are
            ' created.
            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                LObj_DB.execute("Create Table [tblFilter]        ([RLevel] Text(255), [Domain Name] Text(255), [Host Name] Text(255), [STab] Text(255), [Sno] Integer, [Conditions] Memo)", , 128)
                LObj_DB.execute("Create Table [tblCustomView]    ([RLevel] Text(255), [Domain Name] Text(255), [Host Name] Text(255), [STab] Text(255), [SFields] Memo )", , 128)
                ' Text(25) caps both names at 25 characters, unlike the 255-character domain and
                ' host columns in tblFilter.
                LObj_DB.execute("Create Table [tblFavorites]     ([Domain Name] Text(25), [Host Name] Text(25))", , 128)
                LObj_DB.execute("Create Table [tblSchedules]     ([TaskName] Text(255), [Src Name] Text(255), [RLevel] Text(25), [STab] Text(50), [Option] Text(50), [Host Input Option] Number )", , 128)
                LObj_DB.execute("Create Table [tblScheduleMast]  ([TaskName] Text(255), [Src Name] Text(255), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [Print] Text(1), [Printer] Text(255), [File Name] Text(255), [Report Title] Text(255),[Email] text(6),[Email Format] text(6),[To Address] memo,[From Address] memo,[Mail Subject] Text(255),[Mail Body] memo,[SMTP Server] text(50),[Is Zip] text(6),[Display Name] memo)", , 128)
                LObj_DB.execute("Create Table [tblScheduleMain]  ([TaskName] Text(255), [TaskType] Text(50))", , 128)
                LObj_DB.execute("Create Table [tblRegKeyHistory] ([SNo] Number, [Key Root] Number, [Key Name] Memo)", , 128)
                ' A one-character flag column with no key, so nothing stops more than one row.
                LObj_DB.execute("Create Table [tblTipSetting]       ([ShowTips] Text(1))", , 128)
                LObj_DB.execute("Create Table [tblCustomPropertySettings]       ([Property Name] Text(50), [Property Value] Text(50))", , 128)
                LObj_DB.execute("create table [tblUsefulKeys] ([Key Name] Text(255))", , 128)
                LObj_DB.execute("Create table tblCriteria1 (TaskName Text(255), ReportID Text(50), [Criteria1] Text (255))", , 128)
                LObj_DB.execute("Create table tblCriteria2 (TaskName Text(255), ReportID Text(50), [Criteria2] Text (255))", , 128)
                LObj_DB.execute("Create table tbltCustomList (TaskName Text(255), ReportID Text(50), [NodeText] Text (255), [NodeTag] Text(50))", , 128)
                ' This file gets two pairs of tables. tblDomSummaryHostsList and tblDomScanOption
                ' use 25-character names. tblDomainSummaryHostsList and tblDomainScanOption use
                ' 255-character names and add a report column.
                LObj_DB.execute("Create table tblDomSummaryHostsList (TaskName Text(255),[Domain Name] Text(25), [Host Name] Text(25))", , 128)
                LObj_DB.execute("Create table tblDomScanOption (TaskName Text(255),[Domain Name] Text(25), [Option Number] Integer)", , 128)
                LObj_DB.execute("Create table tblDomainSummaryHostsList ([TaskName] Text(255), [Report Name] Text(80),[Domain Name] Text(255), [Host Name] Text(255))", , 128)
                LObj_DB.execute("Create table tblDomainScanOption ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Scan Option] Integer)", , 128)
                LObj_DB.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                LObj_DB.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255))", , 128)
                LObj_DB.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , 128)
                LObj_DB.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Membership] Text(3),[Include SID] Text(3))", , 128)
                LObj_DB.execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [TaskName] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                ' At this point every table created above exists and none of those created below
                ' it does.
                SeedDefaultSettings(LObj_DB)
                ' Seven key columns here versus ten in the Archive database. SeedPrimaryKeyList
                ' fills both, so any value it writes to Key8 or later fails on this table and is
                ' skipped by the error handler.
                LObj_DB.execute("Create table [tblPrimaryKeyList] ([Report Name] Text(255),[Report Category] Text(255),[Key1] Text(255),[Key2] Text(255),[Key3] Text(255),[Key4] Text(255),[Key5] Text(255),[Key6] Text(255),[Key7] Text(255))", , 128)
                SeedPrimaryKeyList(LObj_DB)
                ' Same layout as tblArchiveList in the Archive database. tblArchiveHistory differs
                ' between the two: [ArchiveName] here, [Archive Name] plus two extra columns
                ' there.
                LObj_DB.execute("Create table [tblArchiveList] ([ArchiveName] Text(255),[ReportName] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255),[ReportCategory] Text(255),[ArchivedDate] Text(255),[ArchivedTime] Text(255))", , 128)
                LObj_DB.execute("Create table [tblArchiveHistory] ([ArchiveName] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255),[ReportName] Text(255),[ReportCategory] Text(255))", , 128)
                LObj_DB.execute("Create table [tblConfigSettings] ([Server Name] Text(255),[Email Address] Text(255))", , 128)

            ' Both list resources build the same four tables. The AD tables mirror the plain ones,
            ' with a forest column added to tblADDomains.
            Case "DomainList", "ServerList"
                LObj_DB.execute("Create Table [tblDomains]       ([Domain Name] Text(25))", , 128)
                LObj_DB.execute("Create Table [tblServers]       ([Domain Name] Text(25), [Host Name] Text(65), [Server Type] Text(15))", , 128)
                LObj_DB.execute("Create Table [tblADDomains]       ([Domain Name] Text(25),[Forest Name] Text(100))", , 128)
                LObj_DB.execute("Create Table [tblADServers]       ([Domain Name] Text(25), [Host Name] Text(65), [Server Type] Text(15))", , 128)

            ' Tables from MakeDefaultTables come first. The tables after them carry a domain
            ' column alongside the host, unlike the host-only tables of the Resources database.
            Case "Domains"
                Call MakeDefaultTables(LObj_DB)
                LObj_DB.execute("Create Table [tblDomainSummary] ([Domain Name] Text(255), [Host Name] Text(255), [Attribute] Text(255))", , 128)
                ' Two columns only, without TaskName, unlike the table of the same name in the
                ' schedule and settings databases.
                LObj_DB.execute("Create table tblDomainSummaryHostsList ([Domain Name] Text(255), [Host Name] Text(255))", , 128)
                LObj_DB.execute("Create Table [tblServers]       ([Domain Name] Text(25), [Host Name] Text(65), [Server Type] Text(15))", , 128)
                LObj_DB.execute("Create Table [tblDisk]               ([Domain Name] Text(255),[Host Name] TEXT(255), [Share Name] TEXT(255), [Share Type] Text(30), Comment Memo, Provider TEXT(255), Path MEMO, [Current Uses] TEXT(15), [Maximum Uses] TEXT(15))", , 128)
                LObj_DB.execute("Create Table [tblDiskSecurity]       ([Domain Name] Text(255),[Server Name] TEXT(255), [SecShareName] TEXT(255), [User Name] TEXT(255), [Security] TEXT(255))", , 128)
                LObj_DB.execute("Create Table [tblOther]              ([Domain Name] Text(255),[Host Name] TEXT(255), [Resource Name] TEXT(255), [Source Type] TEXT(100), [Maximum Uses] TEXT(100), Path MEMO)", , 128)
                ' Created with the same columns by the Resources and Reports branches.
                LObj_DB.execute("Create Table [tblProfileComputerList] ([Profile Name] Text(150), [Profile Type] Number, [Domain Name] Text(255), [Host Name] Text(255))", , 128)

            ' Two resource names map to the same set of host-keyed tables.
            Case "Resources", "Shares and Resources"
                Call MakeDefaultTables(LObj_DB)
                LObj_DB.execute("Create Table [tblDisk]               ([Host Name] TEXT(255), [Share Name] TEXT(255), [Share Type] Text(30), Comment Memo, Provider TEXT(255), Path MEMO, [Current Uses] TEXT(15), [Maximum Uses] TEXT(15))", , 128)
                LObj_DB.execute("Create Table [tblDiskSecurity]       ([Host Name] TEXT(255), [SecShareName] TEXT(255), [User Name] TEXT(255), [Security] TEXT(255))", , 128)
                LObj_DB.execute("Create Table [tblOther]              ([Host Name] TEXT(255), [Resource Name] TEXT(255), [Source Type] TEXT(100), [Maximum Uses] TEXT(100), Path MEMO)", , 128)
                LObj_DB.execute("Create Table [tblPrinter]            ([Host Name] TEXT(255), [Printer Name] TEXT(255), [Port Name] TEXT(255), [Driver Name] TEXT(255), Comment TEXT(255), [Share Name] TEXT(255), Location MEMO)", , 128)
                ' LONG columns hold the open count and the two times as integers; the other
                ' columns are text.
                LObj_DB.execute("Create Table [tblCurrent]            ([Host Name] TEXT(255), [Client] TEXT(25), [User] TEXT(255), [Opens] LONG, [Time] LONG, [Idle Time] LONG)", , 128)
                LObj_DB.execute("Create Table [tblOpenFiles]          ([Host Name] TEXT(255), [Open File] TEXT(255), [Accessed By] TEXT(255), [Locks] Long, [Read] TEXT(3), [Write] TEXT(3), [Create] TEXT(3))", , 128)
                LObj_DB.execute("Create Table [tblShares]             ([Host Name] Text(255), [Shares Name] Text(255), [Shares Path] Text(255))", , 128)
                LObj_DB.execute("Create Table [tblFolders]            ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , 128)
                LObj_DB.execute("Create Table [tblFolderSecurity]     ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))", , 128)
                LObj_DB.execute("Create Table [tblFiles]        ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255), [SNo] Number)", , 128)
                LObj_DB.execute("Create Table [tblFileSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255), [User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))", , 128)
                LObj_DB.execute("Create Table [tblProfileComputerList] ([Profile Name] Text(150), [Profile Type] Number, [Domain Name] Text(255), [Host Name] Text(255))", , 128)

            ' Here MakeDefaultTables runs after the resource's own tables, not before them as in
            ' Domains and Resources.
            Case "Enumerator"
                LObj_DB.execute("Create Table [tblAllAccounts] ([DomainName] Text(255),[ServerName] Text(255), [Account Name] Text(255), [Account Type] Text(25),[Account SID] Text(255))", , 128)
                ' Same as tblAllAccounts except that [Account Name] is Memo, so it is not capped
                ' at 255 characters.
                LObj_DB.execute("Create Table [tblDCAllAccounts] ([DomainName] Text(255),[ServerName] Text(255), [Account Name] memo, [Account Type] Text(25),[Account SID] Text(255))", , 128)
                LObj_DB.execute("Create Table [tblShares]      ([DomainName] Text(255), [ServerName] Text(255), [Share Name] Text(255), [Share Path] Text(255))", , 128)
                MakeDefaultTables(LObj_DB)

            ' Report output tables. Most folder and file variants pair an object table with a
            ' matching Security table, and some Security partners use User where the object table
            ' uses Users, so names must be copied exactly.
            Case "Reports"
                LObj_DB.execute("Create table tblDomainMaster (DomainName text(255),ServerName   text(255),ServerType text(255),OSType text(255), [ErrorNumber] long)", , 128)
                LObj_DB.execute("Create table tblOSDetails ( DomainName text(255),ServerName text(255), SPack text(255),BNumber text(255) )", , 128)
                LObj_DB.execute("Create table tblReportConfig (TaskName Text(255), ReportID text(50), Name text(255), Detail text(255), Detail1 text(255), [AccountName] Text(255))", , 128)
                LObj_DB.execute("Create table tblUser(DomainName text(255),ServerName text(255),GroupName memo,UserName text(255),Type text(50),Status text(100),AccountStatus text(100),Exist text(100),Profile text(100),PwdStatus text(100),Privilege Text(255), ReportID Text(50))", , 128)
                LObj_DB.execute("Create table tblAudit (DomainName text(255),ServerName   text(255),AuditStatus text(255))", , 128)
                LObj_DB.execute("Create Table [tblStatus] (Src Text(255), ReportName Text(255), ReportStatus Text(2), [Folder Path] Memo,[CurrentWindowHandle] text(255),[ReportDate] Text(100))", , 128)
                ' tblDomains and tblServers here use 255-character columns and have no [Server
                ' Type]. tblDomains1 and tblServers1, created further down, repeat the 25, 65 and
                ' 15 widths of the list database.
                LObj_DB.execute("Create Table [tblDomains]       ([Domain Name] Text(255))", , 128)
                LObj_DB.execute("Create Table [tblServers]       ([Domain Name] Text(255), [Host Name] Text(255))", , 128)
                LObj_DB.execute("Create Table [tblShare]               (DomainName text(255),ServerName text(255), [ShareName] TEXT(255), [ShareType] Text(30), Comment Memo, Path MEMO, [MaximumUses] TEXT(15))", , 128)
                LObj_DB.execute("Create Table [tblShareSecurity]       (DomainName text(255),ServerName text(255), [SecShareName] TEXT(255), [UserName] TEXT(255), [Security] TEXT(255))", , 128)
                LObj_DB.execute("Create Table [tblLoggedOnUsers]    (DomainName text(255), ServerName text(255), UserName text(255))", , 128)
                LObj_DB.execute("Create Table [tblPrinter]          (DomainName Text(255),  ServerName TEXT(255),  PrinterName TEXT(255), ShareName TEXT(255), PortName TEXT(255),  DriverName TEXT(255), Comment TEXT(255))", , 128)
                ' Capacity is SINGLE, while used and free space are stored as text.
                LObj_DB.execute("Create Table [tblDrive]([DomainName] Text(255), [ServerName] TEXT(255), [Drive] TEXT(255), [Capacity] SINGLE, [UsedSpace] Text(50), [FreeSpace] Text(50))", , 128)
                LObj_DB.execute("Create Table [tblPrivileges] ([DomainName] Text(255),[ServerName] Text(255), [Privilege] Text(255), [AccountName] Text(255))", , 128)
                LObj_DB.execute("Create Table [tblUserGroups-Folders]            ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , 128)
                LObj_DB.execute("Create Table [tblUserGroups-FolderSecurity]     ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo)", , 128)
                LObj_DB.execute("Create Table [tblFolders-UserGroups]([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , 128)
                LObj_DB.execute("Create Table [tblFolders-UserGroups-FolderSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo)", , 128)
                LObj_DB.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                LObj_DB.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                LObj_DB.execute("Create Table [tblFolders-Users-FolderPermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , 128)
                ' Column names containing parentheses and an ampersand work only inside brackets.
                ' This one is [Type(Inherited & Explicit)] with no space, while the
                ' EffectivePermissions tables use [Type (Inherited & Explicit)] with a space.
                LObj_DB.execute("Create Table [tblFolders-User-FolderPermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Type(Inherited & Explicit)] memo)", , 128)
                LObj_DB.execute("Create Table [tblFolders-Specific-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , 128)
                LObj_DB.execute("Create Table [tblFolders-Specific-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User/Group Name] TEXT(255), [Effective Permissions] memo, [Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo)", , 128)
                LObj_DB.execute("Create Table [tblFiles-Specific-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255),[Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255))", , 128)
                LObj_DB.execute("Create Table [tblFiles-Specific-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255),[User/Group Name] TEXT(255), [Effective Permissions] memo,[Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo)", , 128)
                LObj_DB.execute("Create Table [tblFolders-Users-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , 128)
                LObj_DB.execute("Create Table [tblFolders-User-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User/Group Name] TEXT(255), [Effective Permissions] memo, [Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo)", , 128)
                LObj_DB.execute("Create Table [tblFiles-Users-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255),[Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255))", , 128)
                LObj_DB.execute("Create Table [tblFiles-User-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255),[User/Group Name] TEXT(255), [Effective Permissions] memo,[Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo)", , 128)
                LObj_DB.execute("Create Table [tblServers1]       ([Domain Name] Text(25), [Host Name] Text(65), [Server Type] Text(15))", , 128)
                LObj_DB.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Membership] Text(3),[Include SID] Text(3))", , 128)
                LObj_DB.execute("Create Table [tblUserGroups-Files]        ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255), [SNo] Number)", , 128)
                LObj_DB.execute("Create Table [tblUserGroups-FileSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255), [User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo)", , 128)
                LObj_DB.execute("Create Table [tblFiles-UserGroups]        ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255), [SNo] Number)", , 128)
                LObj_DB.execute("Create Table [tblFiles-UserGroups-FileSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255), [User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo)", , 128)
                LObj_DB.execute("Create Table [tblDomains1]       ([Domain Name] Text(25))", , 128)
                LObj_DB.execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                LObj_DB.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                LObj_DB.execute("Create Table [tblProfileComputerList] ([Profile Name] Text(150), [Profile Type] Number, [Domain Name] Text(255), [Host Name] Text(255))", , 128)

            ' Two tables for evaluation domain and computer details. [Domain Name] is capped at 32
            ' characters in tblEvalInfo and at 255 in tblEvalComputerInfo.
            Case "EvalSettings"
                LObj_DB.execute("Create Table [tblEvalInfo] ([Domain Name] Text(32), [Domain DNS Name] Text(255))", , 128)
                LObj_DB.execute("Create Table [tblEvalComputerInfo] ([Domain Name] Text(255), [Server Name] Text(255))", , 128)

            Case "Archive"
                ' Ten key columns. SeedPrimaryKeyList fills this table once it exists, a few
                ' statements below.
                LObj_DB.execute("Create table [tblPrimaryKeyList] ([Report Name] Text(255),[Report Category] Text(255),[Key1] Text(255),[Key2] Text(255),[Key3] Text(255),[Key4] Text(255),[Key5] Text(255),[Key6] Text(255),[Key7] Text(255),[Key8] Text(255),[Key9] Text(255),[Key10] Text(255))", , 128)
                LObj_DB.execute("Create table [tblArchiveList] ([ArchiveName] Text(255),[ReportName] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255),[ReportCategory] Text(255),[ArchivedDate] Text(255),[ArchivedTime] Text(255))", , 128)
                ' [Archive Name] has a space here, unlike [ArchiveName] in tblArchiveList and in
                ' the settings database's tblArchiveHistory.
                LObj_DB.execute("Create table [tblArchiveHistory] ([Archive Name] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255),[ReportName] Text(255),[ReportCategory] Text(255),[Exported Date] text(255),[Source Name] text(255))", , 128)
                Call SeedPrimaryKeyList(LObj_DB)

            ' Every table in this database carries TaskName, including tblStatus, whose Reports
            ' version has none.
            Case "Power Search"
                LObj_DB.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                LObj_DB.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                ' Same table name as in the schedule and Reports databases, but its last two
                ' columns are [Include Files] and [Show Exact Permissions] instead of the
                ' membership and SID options.
                LObj_DB.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Files] Text(3),[Show Exact Permissions] Text(3))", , 128)
                LObj_DB.execute("Create table [tblReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                LObj_DB.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                LObj_DB.execute("Create Table [tblStatus] ([TaskName] Text(255),Src Text(255), ReportName Text(255), ReportStatus Text(2), [Folder Path] Memo,[CurrentWindowHandle] text(255),[ReportDate] Text(100))", , 128)
                LObj_DB.execute("Create Table [tblError]  ([TaskName] Text(255),Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)", , 128)
                ' Selection tables, each keyed by TaskName. The common, basic and advanced ones
                ' add a five-character Type.
                LObj_DB.execute("Create Table [tblSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                LObj_DB.execute("Create Table [tblSelectedCommonPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , 128)
                LObj_DB.execute("Create Table [tblSelectedBasicPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , 128)
                LObj_DB.execute("Create Table [tblSelectedAdvancedPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , 128)
                ' Execute is written with a capital here. Late binding matches member names
                ' without regard to case, so this calls the same method as the lowercase calls.
                LObj_DB.Execute("Create Table [tblSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[Inheritance Mode] Integer,[UserProfile] Text(255),[User] Text(5),[LocalGroup] Text(5),[GlobalGroup] Text(5),[ReportType] Text(10),[IsBasic] text(10))", , 128)
                LObj_DB.execute("Create Table [tblFolders-PowerSearch-Property] ([TaskName] text(255),[Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Path] Text(255), [Owner] Text(255))", , 128)
                LObj_DB.execute("Create Table [tblFolders-PowerSearch-Security]([TaskName] text(255),[Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255),[User/Group Name] TEXT(255), [Permissions] memo,[Extra Permissions] memo,[Special Permissions] memo,[Special Extra Permissions] memo, [Access Control Type] Text(25),[Inherited] Text(6),[SID] Text(255),[Object Type] Text(10))", , 128)
                LObj_DB.execute("Create Table [tblAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , 128)

            ' Tables mostly prefixed by Grant, Revoke, Copy, ApplyCAP or RevokeCAP, plus the
            ' manager report and error tables. Only this resource is passed to InitializeDatabase
            ' when CreateMDB returns False.
            Case "Permission Manager"
                LObj_DB.execute("Create Table [tblGrantSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                LObj_DB.execute("Create Table [tblGrantAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                LObj_DB.execute("Create table [tblGrantReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                LObj_DB.execute("Create Table [tblGrantHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                LObj_DB.execute("Create Table [tblGrantSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                LObj_DB.execute("Create Table [tblGrantSelectedApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , 128)
                ' Each rule is stored as a three-character text flag rather than a YesNo column.
                LObj_DB.execute("Create Table [tblGrantSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , 128)
                LObj_DB.execute("Create Table [tblGrantSelectedPermissions]    ([TaskName] Text(255), [Name] Text(255))", , 128)
                LObj_DB.Execute("Create Table [tblGrantSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[ShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , 128)
                LObj_DB.execute("Create Table [tblGrantAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , 128)
                LObj_DB.execute("Create Table [tblManagerReports] ([Folder/File Path] TEXT(255),[User/Group Name] TEXT(255), [Permissions] Memo, [Inherited] Text(255), [ApplyTo] Text(255),[Access control Type] Text(255))", , 128)
                LObj_DB.execute("Create Table [tblManagerError]  ([TaskName] Text(255),Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)", , 128)
                LObj_DB.execute("Create Table [tblRevokeoptions] ([TaskName] Text(255),[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3),[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3),[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3),[ExactPermissionMode] Text(3))", , 128)
                ' The revoke folder list adds [Include Files] YesNo, which the grant folder list
                ' lacks.
                LObj_DB.execute("Create Table [tblRevokeSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, [Include Files] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                LObj_DB.execute("Create Table [tblRevokeAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                LObj_DB.execute("Create table [tblRevokeReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                LObj_DB.execute("Create Table [tblRevokeHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                LObj_DB.execute("Create Table [tblRevokeSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                LObj_DB.execute("Create Table [tblRevokeSelectedPermissions]    ([TaskName] Text(255), [Name] Text(255))", , 128)
                LObj_DB.Execute("Create Table [tblRevokeSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[ShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , 128)
                LObj_DB.execute("Create Table [tblRevokeAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , 128)
                LObj_DB.execute("Create Table [tblCopyHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                LObj_DB.execute("Create table [tblCopyReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                LObj_DB.execute("Create Table [tblCopySourceFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                LObj_DB.execute("Create Table [tblCopyTargetFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                LObj_DB.Execute("Create Table [tblCopySearchReports] ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[SourceShareProfile] Text(255),[TargetShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , 128)
                ' Declared with nvarchar types. After the rule flags it shares with
                ' tblGrantSelectedApplyRules, it adds five selection flags.
                LObj_DB.execute("Create Table [tblCopySelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3), [AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3),[SelectAll] nvarchar(3),[SelectExplicitOnly] nvarchar(3),[ExcludeExplicitOnly] nvarchar(3),[SelectInheritOnly] nvarchar(3),[ExcludeInheritOnly] nvarchar(3))", , 128)
                LObj_DB.execute("Create Table [tblCopyShareIndex] ([TaskName] Text(255), [ReportID] Text(255), ServerName TEXT(255), [ShareIndex] Integer, [DomainName] TEXT(255))", , 128)
                ' Has exactly the same columns as tblCopyShareIndex, [ShareIndex] included.
                LObj_DB.execute("Create Table [tblCopyAccountIndex] ([TaskName] Text(255), [ReportID] Text(255), ServerName TEXT(255), [ShareIndex] Integer, [DomainName] TEXT(255))", , 128)
                LObj_DB.execute("Create Table [tblCopySelectedAccounts] ([TaskName] Text(255), [Account Name] Text(255), [Access Type] Text(50), [Rights] Text(255), [IsInherited] Text(50), [ApplyTo] Text(50),[AccountSID] Text(255),[IFlg] Text(50),[PFlg] Text(50))", , 128)
                ' Extends tblCopySelectedAccounts with [Index] and [ReportID], and narrows [Access
                ' Type] from 50 to 20 characters.
                LObj_DB.execute("Create Table [tblCopyCheckedAccounts] ([TaskName] Text(255), [Account Name] Text(255), [Access Type] Text(20), [Rights] Text(255), [IsInherited] Text(50), [ApplyTo] Text(50),[AccountSID] Text(255),[IFlg] Text(50),[PFlg] Text(50), [Index] Integer, [ReportID] Text(50))", , 128)
                LObj_DB.Execute("Create Table [tblApplyCAPSearchReports] ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[ShareProfile] Text(255))", , 128)
                LObj_DB.execute("Create Table [tblCentralPolicyDetails] ([TaskName] text(255), [Policy Name] Text(255), [Selected Policy] Text(255))", , 128)
                ' [Include subFolders] and [Include Files] are three-character text here, not
                ' YesNo as in the grant and revoke folder lists, so values written to them are
                ' strings.
                LObj_DB.execute("Create Table [tblApplyCAPSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Include subFolders] nvarchar(3), [Include Files] nvarchar(3), ReportID Text(50),[DomainName] text(255))", , 128)

                ' The revoke CAP tables mirror the apply CAP ones column for column, and add
                ' tblRevokeCAPOptions for the revoke choices.
                LObj_DB.Execute("Create Table [tblRevokeCAPSearchReports] ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[ShareProfile] Text(255))", , 128)
                LObj_DB.execute("Create Table [tblRevokeCentralPolicyDetails] ([TaskName] text(255), [Policy Name] Text(255), [Selected Policy] Text(255))", , 128)
                LObj_DB.execute("Create Table [tblRevokeCAPSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Include subFolders] nvarchar(3), [Include Files] nvarchar(3), ReportID Text(50),[DomainName] text(255))", , 128)
                LObj_DB.execute("Create Table [tblRevokeCAPOptions]    ([TaskName] nvarchar(255), [RevokeCAP] nvarchar(3), [RevokeSpecifiedCAP] nvarchar(3))", , 128)
                LObj_DB.execute("Create Table [tblManagerCAPReports] ([Folder/File Path] TEXT(255), [CAP Name] Memo)", , 128)

            Case "ViewReport"
                LObj_DB.execute("Create Table [tblViewReport] ([TaskName] Memo, [Account Name] Memo, [Date] Date, [Share Path] Memo,[Permissions] Memo,[AccessType] Memo,[ApplyOnTo] Memo, [Action Performed] Memo, [Task Status] Memo)", , 128)
                ' Same definition as the one added for an existing ViewReport file when CreateMDB
                ' returns False, so both paths yield the same table.
                LObj_DB.execute("Create Table [tblCAPHistory] ([TaskName] Memo, [Date] Date, [Share Path] Memo,[Policy Name] TEXT(255), [Action Performed] Memo, [Task Status] Memo)", , 128)

        End Select
        ' Closed on every creation path, including one where no Case matched the resource.
        LObj_DB.Close()
        ' True is returned once the creation branch finishes, whether or not each CREATE TABLE
        ' succeeded, since failures were skipped by the handler.
        CheckDb = True
        Exit Function
ErrHandle:
        ' Returns to the statement after the one that raised the error and clears Err. The error
        ' is not recorded or reported anywhere in this method.
        Resume Next
    End Function

End Class
