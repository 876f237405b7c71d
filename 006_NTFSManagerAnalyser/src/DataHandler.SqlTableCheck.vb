' Makes sure the SQL Server database and the prefixed tables for one application resource exist,
' creating whatever is missing. CheckSQLDBTables turns the resource into a database name and a
' table-name prefix, then checks whether the database is there. For settings-style resources whose
' tables already exist, it takes an early path that updates the schema and seeds tip settings.
' Otherwise it creates the database if needed, opens a connection and runs one block of Create
' Table statements chosen by the resource name. The connections are typed Object, and Option
' Strict Off lets their Execute and Close calls bind at run time; failures are written to the log
' instead of being passed to the caller.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports Microsoft.Win32

Imports NTFSManagerCommon
Imports Data
Partial Public Class DataHandler
    ''' <summary>
    ''' Returns True only through the two early exits in the settings branch, both of which need the
    ''' database to exist already. Every path that reaches the creation section ends with False,
    ''' even when all of its tables were created. A True result therefore means only that existing
    ''' settings tables were found and refreshed, not that the tables are ready in general.
    ''' AStr_Resource is ByVal, so the "." substitution below does not change the caller's variable.
    ''' </summary>
    Function CheckSQLDBTables(ByVal AStr_Resource As String) As Boolean
        ' Main connection for the creation section. It is opened once and each Create Table
        ' statement for the chosen resource runs on it in order.
        Dim lObj_Conn As Object
        ' Second connection, used only by the early settings branch. After a successful open, each
        ' normal way out of that branch closes it and sets it to Nothing before the main
        ' connection is opened.
        Dim lObj_TempConn As Object
        Dim LBln_Saved As Boolean
        ' Database name for this resource. It is computed once and used for the existence check,
        ' for database creation and for both connections.
        Dim LStr_UserResSQLName As String

        ' Holds the table-name prefix, not the resource name. Every Create Table below puts it
        ' directly in front of a tbl name inside square brackets.
        Dim LStr_Resource As String = String.Empty

        LBln_Saved = True
        ' Starting at Nothing means the Catch block passes Nothing to CloseDBConnectionEx if the
        ' failure happens before any connection is opened.
        lObj_Conn = Nothing
        lObj_TempConn = Nothing

        ' An exception inside this Try, including a failed Create Table partway through a block,
        ' skips all remaining statements. No transaction wraps the statements, so tables created
        ' before the failure stay in place.
        Try
            ' "." stands for the current resource held in GStr_Resource. The swap happens before
            ' any name is derived, so the database name, the prefix and both Select Case blocks
            ' all see the real resource name. "." itself never reaches a Case.
            If AStr_Resource = "." Then
                AStr_Resource = GStr_Resource
            End If

            LStr_UserResSQLName = SingleSQLDbName(AStr_Resource)
            ' For now the return variable holds whether the database exists. The early branch
            ' reads it, and the creation step further down reads it to decide whether
            ' CreateSQLDatabase runs.
            CheckSQLDBTables = DatabaseModule.CheckSQLExistence(LStr_UserResSQLName)

            ' Example trace: if GetTableResName returned some prefix P, the first DomainList
            ' statement below would create a table named [PtblDomains], and every other table for
            ' this resource would carry the same P.
            LStr_Resource = GetTableResName(AStr_Resource)

            ' Only the seven settings and list resources named here get the early pass. Every
            ' other resource goes straight to the creation section.
            Select Case AStr_Resource
                Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule", "DomainList", "ServerList"
                    ' A database that did not exist cannot already hold the tables, so this branch
                    ' is skipped and creation handles it.
                    If CheckSQLDBTables = True Then
                        ' If the temporary connection cannot be opened, the method exits at once.
                        ' It returns True, still held from CheckSQLExistence, and nothing is
                        ' checked, upgraded or created.
                        If OpenDBConnectionEx(lObj_TempConn, LStr_UserResSQLName) = True Then
                            ' The presence check is keyed by the prefix on the temporary
                            ' connection. When it reports the resource's tables as present, they
                            ' are upgraded here instead of being created below.
                            If TableExistsForResource(lObj_TempConn, LStr_Resource) = True Then
                                ' CheckNewTablesSQL gets the database name and the plain resource
                                ' name, not the prefix. It runs for all seven resources,
                                ' DomainList and ServerList included.
                                Call CheckNewTablesSQL(LStr_UserResSQLName, AStr_Resource)
                                ' DomainList and ServerList match no case in this inner Select.
                                ' After the upgrade call they close the temporary connection and
                                ' carry on to the creation section, where their own existence
                                ' check stops them being created twice.
                                Select Case AStr_Resource
                                    Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                                        ' The return variable is still True from the database
                                        ' check at this point, because nothing in this branch has
                                        ' reset it yet.
                                        If CheckSQLDBTables = True Then
                                            ' Tip settings are initialised against the existing
                                            ' tables every time this branch runs. The connection
                                            ' is then closed, and the method returns True without
                                            ' touching the creation section.
                                            Call InitialiseTipSettings(lObj_TempConn, LStr_Resource)
                                            lObj_TempConn.Close()
                                            lObj_TempConn = Nothing
                                            Exit Function
                                        End If
                                End Select
                            End If
                            ' Reached for DomainList and ServerList, and for any settings resource
                            ' whose tables are missing. Closing here lets the creation section
                            ' work on a single fresh connection.
                            lObj_TempConn.Close()
                            lObj_TempConn = Nothing
                        Else
                            ' The temporary connection failed to open, so there is nothing to
                            ' close. The early return carries the True from the database check.
                            Exit Function
                        End If
                    End If
            End Select

            ' The database is created only when the earlier check found it absent. A False from
            ' CreateSQLDatabase does not stop the method; the open call below then decides whether
            ' any tables get created.
            If CheckSQLDBTables = False Then
                If DatabaseModule.CreateSQLDatabase(LStr_UserResSQLName) = True Then
                    LBln_Saved = False
                End If
            End If
            ' From here to the end the return value stays False, whether or not tables are
            ' created. So for resources outside the early branch, and for fresh databases, callers
            ' always get False.
            CheckSQLDBTables = False
            ' If the open fails, no Case runs, nothing is created and the method returns False
            ' after the close call below.
            If OpenDBConnectionEx(lObj_Conn, LStr_UserResSQLName) = True Then
                ' Each Case guards its whole block with one prefix-keyed existence check, so a
                ' block runs in full or not at all. A resource name that matches no Case opens and
                ' closes the connection and creates nothing.
                Select Case AStr_Resource

                    ' DomainList and ServerList share this block, so naming either one creates all
                    ' four domain and server tables under the same prefix.
                    Case "DomainList", "ServerList"
                        If TableExistsForResource(lObj_Conn, LStr_Resource) = False Then
                            ' adExecuteNoRecords tells ADO that the statement returns no rows, and
                            ' the empty middle argument leaves RecordsAffected unused. The square
                            ' brackets keep the prefix plus tbl name together as one identifier
                            ' and quote column names that contain spaces, such as Domain Name.
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblDomains]([Domain Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblServers]([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Server Type] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' The AD domain table adds a Forest Name column capped at 100
                            ' characters. Its server twin below uses the same three columns as
                            ' tblServers.
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblADDomains]([Domain Name] nvarchar(255),[Forest Name] nvarchar(100))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblADServers]([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Server Type] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If


                    ' These five settings resources share one full set of settings, schedule and
                    ' report-input tables. The block runs when the database was just created, or
                    ' when the early check found the tables missing.
                    Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                        If TableExistsForResource(lObj_Conn, LStr_Resource) = False Then

                            ' Sno is stored as an integer, so it sorts as a number. Conditions is
                            ' nvarchar(max), which takes text of any length.
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblFilter]([RLevel] nvarchar(255), [Domain Name] nvarchar(255), [Host Name] nvarchar(255), [STab] nvarchar(255), [Sno] Integer, [Conditions] nvarchar(max))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblCustomView] ([RLevel] nvarchar(255), [Domain Name] nvarchar(255), [Host Name] nvarchar(255), [STab] nvarchar(255), [SFields] nvarchar(max) )", , mGlob.adExecuteNoRecords)
                            ' Domain Name and Host Name here are capped at 25 characters, much
                            ' narrower than the 255 used by most other tables. Longer names will
                            ' not fit in tblFavorites.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblFavorites]([Domain Name] nvarchar(25), [Host Name] nvarchar(25))", , mGlob.adExecuteNoRecords)
                            ' Host Input Option is an integer code. The same column appears in
                            ' tblReportHostInputSettings further down.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblSchedules]([TaskName] nvarchar(255), [Src Name] nvarchar(255), [RLevel] nvarchar(25), [STab] nvarchar(50), [Option] nvarchar(50), [Host Input Option] Integer )", , mGlob.adExecuteNoRecords)
                            ' Export and Print are single-character flags, while Email, Email
                            ' Format and Is Zip allow six characters. Addresses, mail body and
                            ' display name are nvarchar(max) so long recipient lists fit.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblScheduleMast]  ([TaskName] nvarchar(255), [Src Name] nvarchar(255), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblScheduleMain]  ([TaskName] nvarchar(255), [TaskType] nvarchar(50))", , mGlob.adExecuteNoRecords)
                            ' tblTipSetting must exist before InitialiseTipSettings runs below,
                            ' which is why it is created ahead of that call.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblTipSetting] ([ShowTips] nvarchar(1))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("create table [" & LStr_Resource & "tblUsefulKeys] ([Key Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' Property names and values are both capped at 50 characters.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblCustomPropertySettings]       ([Property Name] nvarchar(50), [Property Value] nvarchar(50))", , mGlob.adExecuteNoRecords)
                            ' tblCriteria1, tblCriteria2 and tbltCustomList are all keyed by
                            ' TaskName plus ReportID, so rows for one report step are found by
                            ' both values together.
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblCriteria1] ([TaskName] nvarchar(255), [ReportID] nvarchar(50), [Criteria1] nvarchar (255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblCriteria2] ([TaskName] nvarchar(255), [ReportID] nvarchar(50), [Criteria2] nvarchar (255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tbltCustomList] ([TaskName] nvarchar(255), [ReportID] nvarchar(50), [Nodenvarchar] nvarchar (255), [NodeTag] nvarchar(50))", , mGlob.adExecuteNoRecords)
                            ' Two similar pairs are created side by side. tblDomSummaryHostsList
                            ' and tblDomScanOption use 25-character domain and host columns with
                            ' no report name, while tblDomainSummaryHostsList and
                            ' tblDomainScanOption add Report Name and widen to 255. Code must use
                            ' the exact table name it needs.
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblDomSummaryHostsList] ([TaskName] nvarchar(255),[Domain Name] nvarchar(25), [Host Name] nvarchar(25))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table   [" & LStr_Resource & "tblDomScanOption] ([TaskName] nvarchar(255),[Domain Name] nvarchar(25), [Option Number] Integer)", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblDomainSummaryHostsList] ([TaskName] nvarchar(255), [Report Name] nvarchar(80),[Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblDomainScanOption] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Scan Option] Integer)", , mGlob.adExecuteNoRecords)
                            ' HostOption is an integer, and ProfileName links a host list to a
                            ' named computer profile.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' In this layout ReportID comes second. The Reports and Power Search
                            ' versions of tblSharedFoldersList place it after Include subFolders,
                            ' so positional inserts must match the layout created for that prefix.
                            ' Include subFolders is a bit column.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblSharedFoldersList] ([TaskName] nvarchar(255), [ReportID] nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit,[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblAccountsList]([TaskName] nvarchar(255), [ReportID] nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' The Hide, Include Membership and Include SID options are stored as
                            ' three-character text rather than bit.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), [ReportID] nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , mGlob.adExecuteNoRecords)
                            ' This version of tblReportHostInputSettings has both Domain Name and
                            ' TaskName. The Reports version lacks TaskName.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblReportHostInputSettings] ([Domain Name] nvarchar(255), [TaskName] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , mGlob.adExecuteNoRecords)

                            ' Runs after tblTipSetting exists but before the two tables below. A
                            ' failure inside the call skips those two tables through the Catch
                            ' block.
                            Call InitialiseTipSettings(lObj_Conn, LStr_Resource)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblConfigSettings] ([Server Name] nvarchar(255),[Email Address] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' This table has the same columns as tblScheduleMast, except that
                            ' Report Name (55 characters) takes the place of Src Name.
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , mGlob.adExecuteNoRecords)

                        End If
                    ' TempScheduleInfo gets the schedule and report-input tables with the same
                    ' column layouts as the settings group. It leaves out the filter, view,
                    ' favorites, tip and config tables.
                    Case "TempScheduleInfo"
                        If TableExistsForResource(lObj_Conn, LStr_Resource) = False Then
                            lObj_Conn.Execute("Create Table   [" & LStr_Resource & "tblScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table   [" & LStr_Resource & "tblSchedules]     ([TaskName] nvarchar(255), [Src Name] nvarchar(255), [RLevel] nvarchar(25), [STab] nvarchar(50), [Option] nvarchar(50), [Host Input Option] Integer)", , mGlob.adExecuteNoRecords)

                            ' TaskName and ReportID are left unbracketed here. That is valid
                            ' because they contain no spaces, and the columns match the
                            ' settings-group version.
                            lObj_Conn.Execute("Create Table   [" & LStr_Resource & "tblCriteria1] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria1] nvarchar (255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table   [" & LStr_Resource & "tblCriteria2] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria2] nvarchar (255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table   [" & LStr_Resource & "tbltCustomList] (TaskName nvarchar(255), ReportID nvarchar(50), [Nodenvarchar] nvarchar (255), [NodeTag] nvarchar(50))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table   [" & LStr_Resource & "tblDomainSummaryHostsList] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table   [" & LStr_Resource & "tblDomainScanOption] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Scan Option] Integer)", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table   [" & LStr_Resource & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table   [" & LStr_Resource & "tblSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit,[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table   [" & LStr_Resource & "tblAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table   [" & LStr_Resource & "tblReportHostInputSettings] ([Domain Name] nvarchar(255), [TaskName] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , mGlob.adExecuteNoRecords)

                        End If
                    ' Domains creates the shared default tables first, then its own domain
                    ' summary, share and profile tables.
                    Case "Domains"
                        If TableExistsForResource(lObj_Conn, LStr_Resource) = False Then
                            ' Receives the open connection, the database name and the prefix, so
                            ' the default tables share this resource's prefix.
                            Call MakeDefaultSQLTablesWithRes(lObj_Conn, LStr_UserResSQLName, LStr_Resource)
                            lObj_Conn.Execute("Create Table   [" & LStr_Resource & "tblDomainSummary] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Attribute] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' This two-column tblDomainSummaryHostsList has no TaskName or Report
                            ' Name, unlike the four-column version in the settings and schedule
                            ' groups.
                            lObj_Conn.Execute("Create Table   [" & LStr_Resource & "tblDomainSummaryHostsList] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' Server columns here are narrow (25, 65 and 15 characters), unlike
                            ' the 255-wide tblServers in the DomainList block.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblServers]([Domain Name] nvarchar(25), [Host Name] nvarchar(65), [Server Type] nvarchar(15))", , mGlob.adExecuteNoRecords)
                            ' Current Uses and Maximum Uses are stored as text of up to 15
                            ' characters, not as numbers. Comment and Path are unbounded.
                            lObj_Conn.Execute("Create Table   [" & LStr_Resource & "tblDisk]([Domain Name] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Share Type] nvarchar(30), Comment nvarchar(max), Provider nvarchar(255), Path nvarchar(max), [Current Uses] nvarchar(15), [Maximum Uses] nvarchar(15))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblDiskSecurity]([Domain Name] nvarchar(255),[Server Name] nvarchar(255), [SecShareName] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblOther]([Domain Name] nvarchar(255),[Host Name] nvarchar(255), [Resource Name] nvarchar(255), [Source Type] nvarchar(100), [Maximum Uses] nvarchar(100), Path nvarchar(max))", , mGlob.adExecuteNoRecords)
                            ' The same profile-to-computer layout is created for Resources and
                            ' Reports, so profile lookups can use one shape across these prefixes.
                            lObj_Conn.Execute("Create Table   [" & LStr_Resource & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If


                    ' Both resource names lead to the same table set under whatever prefix
                    ' GetTableResName gives each of them.
                    Case "Resources", "Shares and Resources"
                        If TableExistsForResource(lObj_Conn, LStr_Resource) = False Then
                            ' Default tables come first here as well, the same order as in
                            ' Domains.
                            Call MakeDefaultSQLTablesWithRes(lObj_Conn, LStr_UserResSQLName, LStr_Resource)

                            ' The Resources tables have no Domain Name column. Rows are identified
                            ' by Host Name alone, unlike the Domains versions of tblDisk,
                            ' tblDiskSecurity and tblOther.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblDisk]               ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Share Type] nvarchar(30), Comment nvarchar(max), Provider nvarchar(255), Path nvarchar(max), [Current Uses] nvarchar(15), [Maximum Uses] nvarchar(15))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblDiskSecurity]       ([Host Name] nvarchar(255), [SecShareName] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblOther]              ([Host Name] nvarchar(255), [Resource Name] nvarchar(255), [Source Type] nvarchar(100), [Maximum Uses] nvarchar(100), Path nvarchar(max))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblPrinter]            ([Host Name] nvarchar(255), [Printer Name] nvarchar(255), [Port Name] nvarchar(255), [Driver Name] nvarchar(255), Comment nvarchar(255), [Share Name] nvarchar(255), Location nvarchar(max))", , mGlob.adExecuteNoRecords)
                            ' Opens, Time and Idle Time are bigint, so counts and durations are
                            ' stored as numbers rather than text.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblCurrent]            ([Host Name] nvarchar(255), [Client] nvarchar(25), [User] nvarchar(255), [Opens] bigint, [Time] bigint, [Idle Time] bigint)", , mGlob.adExecuteNoRecords)
                            ' Read, Write and Create are three-character text flags.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblOpenFiles]          ([Host Name] nvarchar(255), [Open File] nvarchar(255), [Accessed By] nvarchar(255), [Locks] bigint, [Read] nvarchar(3), [Write] nvarchar(3), [Create] nvarchar(3))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblShares]             ([Host Name] nvarchar(255), [Shares Name] nvarchar(255), [Shares Path] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblFolders]            ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' Folder security rows carry share, folder name and path, plus
                            ' Inherited (six characters) and Apply To, for each account entry.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblFolderSecurity]     ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' SNo is text of up to 10 characters here. The Reports versions of the
                            ' file tables store SNo as Int, so ordering differs between them.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblFiles]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] nvarchar(10) )", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblFileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If

                    ' Evaluation settings need only one table, with a 32-character domain name and
                    ' a 255-character DNS name.
                    Case "EvalSettings"
                        If TableExistsForResource(lObj_Conn, LStr_Resource) = False Then
                            lObj_Conn.Execute("Create Table   [" & LStr_Resource & "tblEvalInfo] ([Domain Name] nvarchar(32), [Domain DNS Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If

                    ' Enumerator creates its three account and share tables before the default
                    ' tables, the reverse of the Domains and Resources order.
                    Case "Enumerator"
                        If TableExistsForResource(lObj_Conn, LStr_Resource) = False Then
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblAllAccounts] ([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(255), [Account Type] nvarchar(25),[Account SID] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' The domain-controller account table allows Account Name of any
                            ' length (nvarchar(max)), while tblAllAccounts caps it at 255.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblDCAllAccounts] ([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(max), [Account Type] nvarchar(25),[Account SID] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblShares]      ([DomainName] nvarchar(255), [ServerName] nvarchar(255), [Share Name] nvarchar(255), [Share Path] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' Called after the Enumerator tables, so a failure here leaves those
                            ' three tables in place.
                            Call MakeDefaultSQLTablesWithRes(lObj_Conn, LStr_UserResSQLName, LStr_Resource)
                        End If

                        ' This check runs whether or not the block above ran. A database that has
                        ' the other Enumerator tables but lacks tblDCAllAccounts gets it added
                        ' here. Right after the block above has created it, the check finds it and
                        ' does nothing.
                        If SqlObjectExists(lObj_Conn, LStr_Resource & "tblDCAllAccounts") = False Then
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblDCAllAccounts] ([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(max), [Account Type] nvarchar(25),[Account SID] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If

                    ' Reports creates its status, share, printer and permission tables in one
                    ' pass. Most are paired as a list table plus a matching security or
                    ' effective-permission table.
                    Case "Reports"
                        If TableExistsForResource(lObj_Conn, LStr_Resource) = False Then
                            ' ErrorNumber is bigint, so error codes are stored as numbers.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblDomainMaster] (DomainName nvarchar(255),ServerName   nvarchar(255),ServerType nvarchar(255),OSType nvarchar(255), [ErrorNumber] bigint)", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblOSDetails] ( DomainName nvarchar(255),ServerName nvarchar(255), SPack nvarchar(255),BNumber nvarchar(255) )", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblReportConfig] (TaskName nvarchar(255), ReportID nvarchar(50), Name nvarchar(255), Detail nvarchar(255), Detail1 nvarchar(255), [AccountName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' ReportStatus holds at most two characters, and ReportDate is stored
                            ' as text of up to 100 characters rather than a date type.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblDomains]       ([Domain Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblServers]       ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblShare]               (DomainName nvarchar(255),ServerName nvarchar(255), [ShareName] nvarchar(255), [ShareType] nvarchar(30), Comment nvarchar(max), Path nvarchar(max), [MaximumUses] nvarchar(15))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblShareSecurity]       (DomainName nvarchar(255),ServerName nvarchar(255), [SecShareName] nvarchar(255), [UserName] nvarchar(255), [Security] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblPrinter]          (DomainName nvarchar(255),  ServerName nvarchar(255),  PrinterName nvarchar(255), ShareName nvarchar(255), PortName nvarchar(255),  DriverName nvarchar(255), Comment nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ' Table names with hyphens, such as tblUserGroups-Folders, only work
                            ' because of the square brackets around the prefixed name.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblUserGroups-Folders]            ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' The UserGroups security tables add Access Type, SID, Account Type
                            ' and an unbounded Member of column to the basic folder security
                            ' layout.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblUserGroups-FolderSecurity]     ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblFolders-UserGroups]([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblFolders-UserGroups-FolderSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , mGlob.adExecuteNoRecords)

                            ' Here ReportID comes after Include subFolders, unlike the
                            ' settings-group tblSharedFoldersList. Folder Level uses int, which
                            ' SQL Server treats the same as Integer.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , mGlob.adExecuteNoRecords)

                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblFolders-Users-FolderPermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' The last column name contains parentheses, an ampersand and spaces,
                            ' so every query against it must bracket it. Its spelling differs from
                            ' the effective-permission tables, which have a space before the
                            ' parenthesis.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblFolders-User-FolderPermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type(Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblFolders-Specific-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' Effective permission text is nvarchar(max), since a combined rights
                            ' list can be longer than 255 characters.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblFolders-Specific-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblFiles-Specific-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblFiles-Specific-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max),[Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)

                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblFolders-Users-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblFolders-User-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblFiles-Users-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblFiles-User-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max),[Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)

                            ' tblServers1 and tblDomains1 keep the narrow 25, 65 and 15 widths,
                            ' side by side with the 255-wide tblServers and tblDomains above.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblServers1]       ([Domain Name] nvarchar(25), [Host Name] nvarchar(65), [Server Type] nvarchar(15))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , mGlob.adExecuteNoRecords)

                            ' SNo is Int in these Reports file tables, so it sorts as a number.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblUserGroups-Files]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] Int)", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblUserGroups-FileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblFiles-UserGroups]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] Int)", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblFiles-UserGroups-FileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , mGlob.adExecuteNoRecords)

                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblDomains1]       ([Domain Name] nvarchar(25))", , mGlob.adExecuteNoRecords)
                            ' This tblReportHostInputSettings has no TaskName column. Code shared
                            ' with the settings group must allow for the missing column under this
                            ' prefix.
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblReportHostInputSettings] ([Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] int, [Profile Name] nvarchar(150), [Profile Type] Int)", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Int,[ProfileName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table  [" & LStr_Resource & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Int, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)

                        End If
                    ' Power Search stores its search definitions, selected permission filters,
                    ' results, status and errors under its own prefix.
                    Case "Power Search"

                        If TableExistsForResource(lObj_Conn, LStr_Resource) = False Then
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , mGlob.adExecuteNoRecords)
                            ' This tblFolderPermReportLevelOptions has Include Files and Show
                            ' Exact Permissions where the Reports version has Include Membership
                            ' and Include SID. The same table name means different columns
                            ' depending on the prefix.
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Files] nvarchar(3),[Show Exact Permissions] nvarchar(3))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create table [" & LStr_Resource & "tblReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' Unlike the Reports tblStatus, this one starts with a TaskName
                            ' column, so status rows can be filtered per search task.
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblStatus] ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , mGlob.adExecuteNoRecords)
                            ' Error rows keep the number as int and the message as nvarchar(max),
                            ' keyed by task, source and report.
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblError]  ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ErrorNumber int, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblSelectedAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' The common, basic and advanced permission selections share one
                            ' layout, with a five-character Type column beside each name.
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblSelectedCommonPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblSelectedBasicPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblSelectedAdvancedPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , mGlob.adExecuteNoRecords)
                            ' User, LocalGroup and GlobalGroup are five-character text flags,
                            ' while Inheritance Mode is an integer code.
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblSearchReports]    ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[Inheritance Mode] Integer,[UserProfile] nvarchar(255),[User] nvarchar(5),[LocalGroup] nvarchar(5),[GlobalGroup] nvarchar(5),[ReportType] nvarchar(10),[IsBasic] nvarchar(10))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblFolders-PowerSearch-Property] ([TaskName] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ' Standard and special permissions, plus their extra parts, are each
                            ' kept in separate unbounded columns, next to Access Control Type, SID
                            ' and a ten-character Object Type.
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblFolders-PowerSearch-Security]([TaskName] nvarchar(255),[Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255),[Access Control Type] nvarchar(25) ,[Permissions] nvarchar(max),[Extra Permissions] nvarchar(max),[Special Permissions] nvarchar(max),[Special Extra Permissions] nvarchar(max), [Inherited] nvarchar(6),[SID] nvarchar(255),[Object Type] nvarchar(10))", , mGlob.adExecuteNoRecords)
                            ' Stores separate domain-controller and workstation enumeration
                            ' targets, each with its own integer option code.
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblAccountEnumerationInfo]([TaskName] nvarchar(255),[DCDomainName] nvarchar(255), [DCServerName] nvarchar(255),[DCOption] Integer,[WkDomainName] nvarchar(255), [WkServerName] nvarchar(255),[WkOption] Integer)", , mGlob.adExecuteNoRecords)
                        End If

                    ' Permission Manager creates three families of task tables, Grant, Revoke and
                    ' Copy, plus two shared result tables.
                    Case "Permission Manager"

                        If TableExistsForResource(lObj_Conn, LStr_Resource) = False Then
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblGrantSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblGrantAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create table [" & LStr_Resource & "tblGrantReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblGrantHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' Grant and Revoke ACE-type names are capped at 25 characters, while
                            ' Power Search's tblSelectedAceTypes allows 255.
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblGrantSelectedAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(25))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblGrantSelectedApplyontoOption]    ([TaskName] nvarchar(255), [Name] nvarchar(255), [Mode] nvarchar(3))", , mGlob.adExecuteNoRecords)
                            ' Each apply rule is a three-character text flag, and the Copy
                            ' family's version adds five selection flags.
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblGrantSelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3), [AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblGrantSelectedPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblGrantSearchReports]    ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[UserProfile] nvarchar(255),[User] nvarchar(5),[ShareProfile] nvarchar(255),[LocalGroup] nvarchar(5),[GlobalGroup] nvarchar(5))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblGrantAccountEnumerationInfo]([TaskName] nvarchar(255),[DCDomainName] nvarchar(255), [DCServerName] nvarchar(255),[DCOption] integer,[WkDomainName] nvarchar(255), [WkServerName] nvarchar(255),[WkOption] integer)", , mGlob.adExecuteNoRecords)
                            ' tblManagerReports and tblManagerError are created without the
                            ' prefix, so they are shared by the whole database. If either already
                            ' exists while the prefixed tables do not, this Create Table raises an
                            ' error and the Catch block skips every statement after it.
                            lObj_Conn.Execute("Create Table [tblManagerReports] ([Folder/File Path] nvarchar(255),[User/Group Name] nvarchar(255), [Permissions] nvarchar(MAX), [Inherited] nvarchar(255), [ApplyTo] nvarchar(255),[Access control Type] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [tblManagerError]  ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ErrorNumber int, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , mGlob.adExecuteNoRecords)
                            ' Revoke choices are stored as three-character text flags, one column
                            ' per option.
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblRevokeoptions] ([TaskName] nvarchar(255),[RevokeAllAccount] nvarchar(3),[RevokeSelectedAccount] nvarchar(3) ,[RevokeAllAccountsoption] nvarchar(3) ,[RevokeSelectedAccountsoption] nvarchar(3) ,[RevokeAllpermissions] nvarchar(3),[RevokeSelectedpermissions] nvarchar(3),[ExactPermissionMode] nvarchar(3))", , mGlob.adExecuteNoRecords)
                            ' Only the revoke folder list has an Include Files bit column; the
                            ' other folder lists stop at Include subFolders.
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblRevokeSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Int, [Include subFolders] bit, [Include Files] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblRevokeAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create table [" & LStr_Resource & "tblRevokeReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblRevokeHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblRevokeSelectedAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(25))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblRevokeSelectedPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblRevokeSearchReports]    ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[UserProfile] nvarchar(255),[User] nvarchar(5),[ShareProfile] nvarchar(255),[LocalGroup] nvarchar(5),[GlobalGroup] nvarchar(5))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblRevokeAccountEnumerationInfo]([TaskName] nvarchar(255),[DCDomainName] nvarchar(255), [DCServerName] nvarchar(255),[DCOption] integer,[WkDomainName] nvarchar(255), [WkServerName] nvarchar(255),[WkOption] integer)", , mGlob.adExecuteNoRecords)

                            ' Copy search definitions keep both a source and a target share
                            ' profile, where the Grant and Revoke versions have a single
                            ' ShareProfile.
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblCopySearchReports]    ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[UserProfile] nvarchar(255),[User] nvarchar(5),[SourceShareProfile] nvarchar(255),[TargetShareProfile] nvarchar(255),[LocalGroup] nvarchar(5),[GlobalGroup] nvarchar(5))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblCopySelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3), [AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3),[SelectAll] nvarchar(3),[SelectExplicitOnly] nvarchar(3),[ExcludeExplicitOnly] nvarchar(3),[SelectInheritOnly] nvarchar(3),[ExcludeInheritOnly] nvarchar(3))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblCopySourceFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' The share index and account index tables have identical columns,
                            ' each keyed by TaskName, ReportID and ServerName with an integer
                            ' ShareIndex.
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblCopyShareIndex] ([TaskName] nvarchar(255), [ReportID]  nvarchar(255),ServerName nvarchar(255), [ShareIndex] integer,[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblCopyAccountIndex] ([TaskName] nvarchar(255), [ReportID]  nvarchar(255),ServerName nvarchar(255), [ShareIndex] integer,[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblCopyHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] integer,[ProfileName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create table [" & LStr_Resource & "tblCopyReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] integer, [Profile Name] nvarchar(150), [Profile Type] integer)", , mGlob.adExecuteNoRecords)
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblCopyTargetFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' Selected accounts keep rights, inheritance, apply-to and SID as
                            ' text, plus two 50-character flag columns.
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblCopySelectedAccounts] ([TaskName] nvarchar(255), [Account Name] nvarchar(255), [Access Type] nvarchar(20), [Rights] nvarchar(255), [IsInherited] nvarchar(50), [ApplyTo] nvarchar(50), [AccountSID] nvarchar(255),[IFlg] nvarchar(50),[PFlg] nvarchar(50))", , mGlob.adExecuteNoRecords)
                            ' Checked accounts add an integer Index and a ReportID so each row can
                            ' be matched back to a report position.
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblCopyCheckedAccounts] ([TaskName] nvarchar(255), [Account Name] nvarchar(255), [Access Type] nvarchar(20), [Rights] nvarchar(255), [IsInherited] nvarchar(50), [ApplyTo] nvarchar(50), [Index] Integer, [ReportID] nvarchar(50))", , mGlob.adExecuteNoRecords)

                        End If
                    ' ViewReport needs only one log table for actions taken on shares.
                    Case "ViewReport"

                        If TableExistsForResource(lObj_Conn, LStr_Resource) = False Then
                            ' Date is stored as text of up to 50 characters, so sorting by it is
                            ' textual.
                            lObj_Conn.Execute("Create Table [" & LStr_Resource & "tblViewReport] ([TaskName] nvarchar(255), [Account Name] nvarchar(255), [Date] nvarchar(50), [Share Path] nvarchar(255),[Permissions] nvarchar(255),[AccessType] nvarchar(255),[ApplyOnTo] nvarchar(255), [Action Performed] nvarchar(255), [Task Status] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If
                End Select
            End If

            ' Closes the main connection on the normal path, after whichever Case ran or when no
            ' Case matched.
            Call CloseDBConnectionEx(lObj_Conn)

        Catch LNET_excp As Exception
            ' The exception is logged through the VB Err object with this module's name and the
            ' method name, and is not rethrown. The result is whatever the return variable held:
            ' for example, a failure inside CheckNewTablesSQL for an existing database returns
            ' True, while any failure after the reset to False returns False.
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckSQLDBTables")
            ' Closes the main connection on the failure path. Before it was opened, it is still
            ' Nothing from the start of the method.
            Call CloseDBConnectionEx(lObj_Conn)
        End Try

    End Function

End Class
