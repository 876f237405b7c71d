' Brings the SQL Server schedule schema up to date and creates the per-run result tables.
' UpgradeScheduleTables opens its own connection through mGlob and uses TableExists2 and
' CanQueryColumn to decide which CREATE or ALTER statements to send. If it creates any of three
' replacement tables, it copies data from the older tables and rebuilds the schedules.
' MakeDefaultScheduleSQLTables works on a connection the caller already holds and creates error,
' status and comparison tables whose names start with a timestamp prefix.
Imports NTFSManagerCommon
Imports Data

Partial Public Class DataHandler


    Private Sub UpgradeScheduleTables(ByRef strDBName As String, ByRef ConnectionString As String, ByVal TimeStampName As String)

        Dim objSqlConnection As Object = Nothing
        Dim blnNewScheduleTables As Boolean

        Try

            ' Only the SQL back end is handled here; with any other back end the method opens
            ' nothing and returns.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' If the connection cannot be opened the method returns quietly, and the Finally
                ' block still runs.
                If Not mGlob.OpenDBConnectionEx(objSqlConnection, strDBName) Then Exit Sub
                ' Here ConnectionString is compared with fixed words rather than used as a
                ' connection string. "DomainList" and "ServerList" only patch tblServers and
                ' tblDomains, then close and leave before the schedule tables are checked.
                If ConnectionString = "DomainList" Or ConnectionString = "ServerList" Then
                    If TableExists2(strDBName, "tblServers") = True Then
                        ' The column is added only when CanQueryColumn reports that a query on it
                        ' fails. The option 128 passed to Execute tells ADO not to build a
                        ' recordset for the statement.
                        If CanQueryColumn(strDBName, "tblServers", "[Server Type]") = False Then objSqlConnection.Execute("alter table tblServers Add [Server Type] nvarchar(15)", , 128)
                    End If
                    If TableExists2(strDBName, "tblDomains") = True Then
                        ' ALTER COLUMN is sent on every run without first reading the current
                        ' width, so running it again gives the same result.
                        objSqlConnection.Execute("ALTER TABLE [tblDomains] ALTER COLUMN [Domain Name] nvarchar(255)")
                    End If
                    If TableExists2(strDBName, "tblServers") = True Then
                        objSqlConnection.Execute("ALTER TABLE [tblServers] ALTER COLUMN [Domain Name] nvarchar(255)")
                        objSqlConnection.Execute("ALTER TABLE [tblServers] ALTER COLUMN [Host Name] nvarchar(255)")
                    End If
                    objSqlConnection.Close()
                    objSqlConnection = Nothing
                    Exit Sub
                End If

                ' Each table is created only when TableExists2 does not find it, so these
                ' statements can run again on a database that is already up to date.
                If Not TableExists2(strDBName, "tbltCustomList") Then objSqlConnection.Execute("Create table tbltCustomList (TaskName nvarchar(255), ReportID nvarchar(50), [NodeText] nvarchar (255), [NodeTag] nvarchar(50))", , 128)
                If Not TableExists2(strDBName, "tblHostsListForObjectEnum") Then objSqlConnection.Execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , 128)
                If Not TableExists2(strDBName, "tblSharedFoldersList") Then objSqlConnection.Execute("Create Table [tblSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] Bit,[DomainName] nvarchar(255))", , 128)
                If Not TableExists2(strDBName, "tblAccountsList") Then objSqlConnection.Execute("Create Table [tblAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , 128)
                If Not TableExists2(strDBName, "tblFolderPermReportLevelOptions") Then objSqlConnection.Execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , 128)
                If TableExists2(strDBName, "tblScheduleMain") Then
                    If Not CanQueryColumn(strDBName, "tblScheduleMain", "[TaskType]") Then objSqlConnection.Execute("alter table tblScheduleMain Add [TaskType] nvarchar(50)", , 128)
                End If

                If TableExists2(strDBName, "tblSchedules") = True Then
                    If CanQueryColumn(strDBName, "tblSchedules", "[Option]") = False Then objSqlConnection.Execute("alter table tblSchedules Add [Option] nvarchar(50)", , 128)
                End If

                ' The flag is set when any of the next three tables is new, which marks a database
                ' that still has its data in the older tables.
                blnNewScheduleTables = False
                If Not TableExists2(strDBName, "tblDomainSummaryHostsList") Then
                    blnNewScheduleTables = True
                    objSqlConnection.Execute("Create table tblDomainSummaryHostsList ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , 128)
                End If
                If Not TableExists2(strDBName, "tblDomainScanOption") Then
                    blnNewScheduleTables = True
                    objSqlConnection.Execute("Create table tblDomainScanOption ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Scan Option] Integer)", , 128)
                End If
                If Not TableExists2(strDBName, "tblScheduledReports") Then
                    blnNewScheduleTables = True
                    objSqlConnection.Execute("Create Table [tblScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , 128)
                End If

                If blnNewScheduleTables = True Then
                    ' Data is copied in a fixed order: domain scan settings, domain hosts, then
                    ' scheduled reports. RebuildSchedules runs after all three copies. The older
                    ' table names appear only here as sources.
                    MoveDomainScanSettingsToNewTable(strDBName, "tblDomScanOption", "tblDomainScanOption", "")
                    MoveDomainScanHostsListToNewTable(strDBName, "tblDomSummaryHostsList", "tblDomainSummaryHostsList", "")
                    MoveScheduledReportsToNewTable(strDBName, "tblScheduleMast", "tblScheduledReports", "")
                    RebuildSchedules(strDBName, "")
                    If TableExists2(strDBName, "tblCriteria1") = True Then
                        ' Old criteria text is rewritten to the new wording, from "ex:" to "e.g.",
                        ' only where the stored value matches the old text exactly.
                        ' DatabaseModule.Quotes builds the SQL literals. This runs only in the
                        ' migration branch.
                        objSqlConnection.Execute("Update tblcriteria1 set criteria1 = " & DatabaseModule.Quotes("OS type (e.g. Windows 2000 Server)") & " where criteria1 = " & DatabaseModule.Quotes("OS type (ex: Windows 2000 Server)"), , 128)
                        objSqlConnection.Execute("update tblcriteria1 set criteria1 = " & DatabaseModule.Quotes("Server type (e.g. Domain Controller, Member Server)") & " where criteria1 = " & DatabaseModule.Quotes("Server type (ex: Domain Controller, Member Server)"), , 128)
                    End If
                Else
                    ' When the tables already existed they are not migrated again; only their name
                    ' columns are widened to 255.
                    If TableExists2(strDBName, "tblDomainSummaryHostsList") = True Then
                        objSqlConnection.Execute("ALTER TABLE [tblDomainSummaryHostsList] ALTER COLUMN [Domain Name] nvarchar(255)")
                        objSqlConnection.Execute("ALTER TABLE [tblDomainSummaryHostsList] ALTER COLUMN [Host Name] nvarchar(255)")
                    End If
                    If TableExists2(strDBName, "tblDomainScanOption") = True Then
                        objSqlConnection.Execute("ALTER TABLE [tblDomainScanOption] ALTER COLUMN [Domain Name] nvarchar(255)")
                    End If
                End If

                ' These tables are created after the migration branch, so on a new database they
                ' do not exist while the copy steps run.
                If Not TableExists2(strDBName, "tblRegKeyHistory") Then objSqlConnection.Execute("Create Table [tblRegKeyHistory] ([SNo] Integer, [Key Root] Integer, [Key Name] nvarchar(max))", , 128)
                If Not TableExists2(strDBName, "tblTipSetting") Then objSqlConnection.Execute("Create Table [tblTipSetting]       ([ShowTips] nvarchar(1))", , 128)
                If Not TableExists2(strDBName, "tblCustomPropertySettings") Then objSqlConnection.Execute("Create Table [tblCustomPropertySettings] ([Property Name] nvarchar(50), [Property Value] nvarchar(50))", , 128)
                If Not TableExists2(strDBName, "tblUsefulKeys") Then objSqlConnection.Execute("create table [tblUsefulKeys] ([Key Name] nvarchar(255))", , 128)
                If Not TableExists2(strDBName, "tblCriteria1") Then objSqlConnection.Execute("Create table tblCriteria1 (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria1] nvarchar (255))", , 128)
                If Not TableExists2(strDBName, "tblCriteria2") Then objSqlConnection.Execute("Create table tblCriteria2 (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria2] nvarchar (255))", , 128)

                If Not TableExists2(strDBName, "tblReportHostInputSettings") Then objSqlConnection.Execute("Create table [tblReportHostInputSettings] ([Domain Name] nvarchar(255), [TaskName] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , 128)
                ' The Host Input Option column is added to tblSchedules whenever CanQueryColumn
                ' says a query on it fails.
                If Not CanQueryColumn(strDBName, "tblSchedules", "[Host Input Option]") Then
                    objSqlConnection.Execute("ALTER TABLE tblSchedules ADD [Host Input Option] Integer", , 128)
                End If

                If TableExists2(strDBName, "tblFilter") Then
                    objSqlConnection.Execute("ALTER TABLE [tblFilter] ALTER COLUMN [Host Name] nvarchar(255)")
                End If

                If TableExists2(strDBName, "tblCustomView") Then
                    objSqlConnection.Execute("ALTER TABLE [tblCustomView] ALTER COLUMN [Host Name] nvarchar(255)")
                End If
            End If
        Catch ex As Exception
            ' All statements share one Try, so the first failure skips every later step. The error
            ' is logged under the name "CheckScheduleNewTablesSQL", not the method's own name.
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckScheduleNewTablesSQL")
        Finally
            ' This runs on every exit path, including the early Exit Sub calls. On those paths the
            ' connection may already be Nothing.
            Call mGlob.CloseDBConnectionEx(objSqlConnection)
            objSqlConnection = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' The caller opens and owns ObjSqlConnection; this method never closes it. Each table is
    ''' created only when SqlObjectExists does not find the prefixed name, so calling it again for
    ''' the same TimeStampName changes nothing.
    ''' </summary>
    Public Sub MakeDefaultScheduleSQLTables(ByRef ObjSqlConnection As Object, ByVal strDBName As String, ByVal TimeStampName As String)
        Try

            If Not SqlObjectExists(ObjSqlConnection, TimeStampName & "tblError") Then
                ' Any "]" in the prefix is doubled so that the bracketed identifier stays valid.
                ' For example, the prefix "R1]" gives "[R1]]tblError]". The existence check before
                ' it uses the prefix as it was passed in.
                ObjSqlConnection.Execute("Create Table [" & Replace(TimeStampName, "]", "]]") & "tblError]  (Src nvarchar(255), ReportName nvarchar(255), ErrorNumber bigint, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , 128)
            End If
            If Not SqlObjectExists(ObjSqlConnection, TimeStampName & "tblStatus") Then
                ObjSqlConnection.Execute("Create Table [" & Replace(TimeStampName, "]", "]]") & "tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2),[ReportDate] nvarchar(100))", , 128)
            End If

            ' tblComparison holds up to six values per Category and Property row, and Sno is
            ' stored with each row.
            If Not SqlObjectExists(ObjSqlConnection, TimeStampName & "tblComparison") Then
                ObjSqlConnection.Execute("Create Table [" & Replace(TimeStampName, "]", "]]") & "tblComparison] (Category nvarchar(255), Property nvarchar(255), Value1 nvarchar(max), Value2 nvarchar(max), Value3 nvarchar(max), Value4 nvarchar(max), Value5 nvarchar(max), Value6 nvarchar(max), Sno Integer)", , 128)
            End If

        Catch ex As Exception
            ' A failure is logged and not raised, so when tables are missing the caller finds out
            ' only later, when it uses them.
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeDefaultScheduleSQLTables")
        End Try

    End Sub

End Class
