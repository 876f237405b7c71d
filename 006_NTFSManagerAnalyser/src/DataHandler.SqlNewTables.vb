' Brings a SQL Server back-end database's schema up to date for the database named by
' strDBFileName. It resolves a table prefix, opens an ADO-style connection and, for each table,
' checks whether it exists before creating it, adding a column or widening a column, so repeated
' runs are harmless. The DomainList and ServerList databases only get their server and domain
' tables adjusted before returning early. Any other database gets its task, report, schedule and
' filter tables. When one of three newer tables is created on this run, data is moved out of the
' older tables and the schedules are rebuilt. Errors are logged, not raised, and the Finally block
' passes the connection to CloseDBConnectionEx however the Try block ends.
Imports Pelvera.Windows.Application
Imports System.IO
Imports NTFSManagerCommon.mGlob
Imports NTFSManagerCommon.ADConnectionManager
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Data

Partial Public Class DataHandler



    ''' <summary>
    ''' Both parameters are ByRef but are only read here. strDBFileName both picks the table prefix
    ''' and decides which of the two upgrade paths runs.
    ''' </summary>
    Private Sub CheckNewTablesSQL(ByRef strConnectionString As String, ByRef strDBFileName As String)
        Dim objConnection As Object = Nothing
        Dim boolUpdated As Boolean
        Dim strPrefix As String = String.Empty
        Try
            ' An empty prefix means GetTableResName found nothing for this database, so no schema
            ' work is attempted.
            strPrefix = GetTableResName(strDBFileName)
            If String.IsNullOrEmpty(strPrefix) Then Exit Sub
            ' Only the SQL back end is handled; for any other back end the method does nothing.
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL) Then
                ' If the connection cannot be opened, the method returns silently without logging.
                If (NTFSManagerCommon.mGlob.OpenDBConnectionEx(objConnection, strConnectionString) = False) Then Exit Sub

                ' These two databases hold only server and domain tables, so the rest of the
                ' upgrade does not apply to them.
                If (strDBFileName = "DomainList" Or strDBFileName = "ServerList") Then
                    If (SqlObjectExists(objConnection, strPrefix & "tblServers")) Then
                        ' CanQueryColumn gets the connection string and bracketed names, while
                        ' SqlObjectExists gets the open connection and an unbracketed name.
                        If (Not CanQueryColumn(strConnectionString, "[" & strPrefix & "tblServers]", "[Server Type]")) Then
                            ' The trailing 128 is ADO's adExecuteNoRecords option, so the DDL runs
                            ' without building a recordset.
                            objConnection.execute("alter table [" & strPrefix & "tblServers] Add [Server Type] nvarchar(15)", , 128)
                        End If
                    End If
                    If (SqlObjectExists(objConnection, strPrefix & "tblDomains")) Then
                        ' This ALTER COLUMN runs on every call while the table exists. Re-altering
                        ' to the same type leaves the column as it is.
                        objConnection.execute("ALTER TABLE [" & strPrefix & "tblDomains] ALTER COLUMN [Domain Name] nvarchar(255)")
                    End If
                    If (SqlObjectExists(objConnection, strPrefix & "tblServers")) Then
                        objConnection.execute("ALTER TABLE [" & strPrefix & "tblServers] ALTER COLUMN [Domain Name] nvarchar(255)")
                        objConnection.execute("ALTER TABLE [" & strPrefix & "tblServers] ALTER COLUMN [Host Name] nvarchar(255)")
                    End If
                    ' Closing here is followed by the Finally block, which then receives Nothing.
                    objConnection.Close()
                    objConnection = Nothing
                    Exit Sub
                End If

                ' Create-if-missing keeps the upgrade repeatable; an existing table is left with
                ' whatever columns it already has.
                If (Not SqlObjectExists(objConnection, strPrefix & "tbltCustomList")) Then
                    objConnection.execute("Create table [" & strPrefix & "tbltCustomList] (TaskName nvarchar(255), ReportID nvarchar(50), [NodeText] nvarchar (255), [NodeTag] nvarchar(50))", , 128)
                End If


                If (Not SqlObjectExists(objConnection, strPrefix & "tblHostsListForObjectEnum")) Then
                    objConnection.execute("Create Table [" & strPrefix & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , 128)
                End If

                If (Not SqlObjectExists(objConnection, strPrefix & "tblSharedFoldersList")) Then
                    objConnection.execute("Create Table [" & strPrefix & "tblSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] Bit,[DomainName] nvarchar(255))", , 128)
                End If


                If (Not SqlObjectExists(objConnection, strPrefix & "tblAccountsList")) Then
                    objConnection.execute("Create Table [" & strPrefix & "tblAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , 128)
                End If

                'folder/share permissions related
                If (Not SqlObjectExists(objConnection, strPrefix & "tblFolderPermReportLevelOptions")) Then
                    objConnection.execute("Create Table [" & strPrefix & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , 128)
                End If

                'scheduling ta related
                If (SqlObjectExists(objConnection, strPrefix & "tblScheduleMain")) Then
                    ' The column is added only when the table exists and a query on the column
                    ' fails, which avoids a duplicate-column error.
                    If (Not CanQueryColumn(strConnectionString, "[" & strPrefix & "tblScheduleMain]", "[TaskType]")) Then
                        objConnection.execute("alter table [" & strPrefix & "tblScheduleMain] Add [TaskType] nvarchar(50)", , 128)
                    End If
                End If


                If (SqlObjectExists(objConnection, strPrefix & "tblSchedules")) Then
                    If (Not CanQueryColumn(strConnectionString, "[" & strPrefix & "tblSchedules]", "[Option]")) Then
                        objConnection.execute("alter table [" & strPrefix & "tblSchedules] Add [Option] nvarchar(50)", , 128)
                    End If
                End If


                'domain summary related
                boolUpdated = False

                ' boolUpdated records whether any of the three tables below had to be created.
                ' That marks a database still on the older layout whose data must be migrated.
                If (Not SqlObjectExists(objConnection, strPrefix & "tblDomainSummaryHostsList")) Then
                    boolUpdated = True
                    objConnection.execute("Create table [" & strPrefix & "tblDomainSummaryHostsList] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , 128)
                End If
                If (Not SqlObjectExists(objConnection, strPrefix & "tblDomainScanOption")) Then
                    boolUpdated = True
                    objConnection.execute("Create table [" & strPrefix & "tblDomainScanOption] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Scan Option] Integer)", , 128)
                End If

                'schedule tasks related
                If (Not SqlObjectExists(objConnection, strPrefix & "tblScheduledReports")) Then
                    boolUpdated = True
                    objConnection.execute("Create Table [" & strPrefix & "tblScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , 128)
                End If
                ' Migration happens only on the run that creates a new table. On later runs all
                ' three tables exist, boolUpdated stays False, and the Else branch widens columns
                ' instead.
                If (boolUpdated = True) Then
                    'check whether the occasion to move datas from the domscanoption and dom summaryhostslist are needed

                    MoveDomainScanSettingsToNewTable(strConnectionString, "[" & strPrefix & "tblDomScanOption]", "[" & strPrefix & "tblDomainScanOption]", strPrefix)
                    ' The source table uses the older "DomSummary" naming and the target the newer
                    ' "DomainSummary" naming; both are passed bracketed with the prefix.
                    MoveDomainScanHostsListToNewTable(strConnectionString, "[" & strPrefix & "tblDomSummaryHostsList]", "[" & strPrefix & "tblDomainSummaryHostsList]", strPrefix)
                    ' The three moves run before RebuildSchedules, which receives the same
                    ' connection string and prefix.
                    MoveScheduledReportsToNewTable(strConnectionString, "[" & strPrefix & "tblScheduleMast]", "[" & strPrefix & "tblScheduledReports]", strPrefix)
                    RebuildSchedules(strConnectionString, strPrefix)
                    'change the old format to new format
                    If (SqlObjectExists(objConnection, strPrefix & "tblCriteria1")) Then
                        'check criteria value OS type (ex: Windows 2000 Server)  and OS type (e.g. Windows 2000 Server)
                        objConnection.execute("Update [" & strPrefix & "tblcriteria1] set criteria1 = " & DatabaseModule.Quotes("OS type (e.g. Windows 2000 Server)") & " where criteria1 = " & DatabaseModule.Quotes("OS type (ex: Windows 2000 Server)"), , 128)
                        'check criteria value Server type (ex: Domain Controller, Member Server)  and Server type (e.g. Domain Controller, Member Server)
                        objConnection.execute("update [" & strPrefix & "tblcriteria1] set criteria1 = " & DatabaseModule.Quotes("Server type (e.g. Domain Controller, Member Server)") & " where criteria1 = " & DatabaseModule.Quotes("Server type (ex: Domain Controller, Member Server)"), , 128)
                    End If
                Else
                    ' Reached when all three tables already existed, so only the column widths are
                    ' adjusted.
                    If (SqlObjectExists(objConnection, strPrefix & "tblDomainSummaryHostsList")) Then
                        objConnection.execute("ALTER TABLE [" & strPrefix & "tblDomainSummaryHostsList] ALTER COLUMN [Domain Name] nvarchar(255)")
                        objConnection.execute("ALTER TABLE [" & strPrefix & "tblDomainSummaryHostsList] ALTER COLUMN [Host Name] nvarchar(255)")
                    End If
                    If (SqlObjectExists(objConnection, strPrefix & "tblDomainScanOption")) Then
                        objConnection.execute("ALTER TABLE [" & strPrefix & "tblDomainScanOption] ALTER COLUMN [Domain Name] nvarchar(255)")
                    End If
                End If


                'version 1.4 changes

                'tips related
                If (Not SqlObjectExists(objConnection, strPrefix & "tblTipSetting")) Then
                    ' Tables grouped under later version headings are still created on any run
                    ' where they are missing, so older databases receive every table in one pass.
                    objConnection.execute("Create Table [" & strPrefix & "tblTipSetting]       ([ShowTips] nvarchar(1))", , 128)
                End If

                'custom property related
                If (Not SqlObjectExists(objConnection, strPrefix & "tblCustomPropertySettings")) Then
                    objConnection.execute("Create Table [" & strPrefix & "tblCustomPropertySettings] ([Property Name] nvarchar(50), [Property Value] nvarchar(50))", , 128)
                End If

                'account filter related
                If (Not SqlObjectExists(objConnection, strPrefix & "tblCriteria1")) Then
                    ' tblCriteria1 is created only after the value rewrite above, so that rewrite
                    ' touches only a pre-existing table.
                    objConnection.execute("Create table [" & strPrefix & "tblCriteria1] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria1] nvarchar (255))", , 128)
                End If

                If (Not SqlObjectExists(objConnection, strPrefix & "tblCriteria2")) Then
                    objConnection.execute("Create table [" & strPrefix & "tblCriteria2] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria2] nvarchar (255))", , 128)
                End If


                'changes on version 2.1
                If (Not SqlObjectExists(objConnection, strPrefix & "tblReportHostInputSettings")) Then
                    objConnection.execute("Create table [" & strPrefix & "tblReportHostInputSettings] ([Domain Name] nvarchar(255), [TaskName] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , 128)
                End If

                ' Unlike the earlier column checks, this one is not preceded by SqlObjectExists.
                ' An exception from execute goes straight to the Catch block, and every step after
                ' it is then skipped.
                If (Not CanQueryColumn(strConnectionString, "[" & strPrefix & "tblSchedules]", "[Host Input Option]")) Then
                    objConnection.execute("ALTER TABLE [" & strPrefix & "tblSchedules] ADD [Host Input Option] Integer", , 128)
                End If

                'self indexing related
                If SqlObjectExists(objConnection, strPrefix & "tblFilter") Then
                    ' Widens Host Name so host values match the nvarchar(255) used by the other
                    ' tables above.
                    objConnection.execute("ALTER TABLE [" & strPrefix & "tblFilter] ALTER COLUMN [Host Name] nvarchar(255)")
                End If

                'changes for CustomView
                If SqlObjectExists(objConnection, strPrefix & "tblCustomView") Then
                    ' Same widening for the custom view table, applied only when that table
                    ' exists.
                    objConnection.execute("ALTER TABLE [" & strPrefix & "tblCustomView] ALTER COLUMN [Host Name] nvarchar(255)")
                End If

            End If
        Catch ex As Exception
            ' Err.Number and Err.Description reflect the caught exception. Nothing is rethrown, so
            ' the caller cannot tell that the upgrade stopped part-way.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckNewTablesSQL")
        Finally
            ' Also runs after the early Exit Sub statements, including the one before any
            ' connection was opened, when objConnection is still Nothing.
            NTFSManagerCommon.mGlob.CloseDBConnectionEx(objConnection)
            objConnection = Nothing
        End Try
    End Sub


End Class
