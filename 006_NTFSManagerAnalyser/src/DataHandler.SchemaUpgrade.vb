' Upgrades an ADO/Jet database file in place so that older files gain the tables and columns the
' rest of DataHandler expects. UpgradeSchema keeps one connection open for its DDL statements,
' while TableExists and ColumnExists each probe the file on their own. Table creation and column
' additions are guarded by those checks, so running the routine again on a current file skips
' them. DomainList and ServerList reports only get a column added and name columns widened; every
' other report type gets the full set of task, schedule and settings tables. When any of three
' newer tables is created, helper routines are then called with each older table name and its
' newer counterpart.
Option Strict Off
Option Explicit On
Imports NTFSManagerCommon
Imports Data

Partial Public Class DataHandler

#Region "Essentials"


    ''' <summary>
    ''' Probes for a column by selecting it. The result starts as True and only the one error code
    ''' checked in the handler turns it False, so any other failure reports the column as present
    ''' and callers skip adding it. ColumnName is placed raw into the SQL, so names with spaces must
    ''' arrive bracketed, as in "[Server Type]".
    ''' </summary>
    Private Function ColumnExists(ByVal DBPath As String, ByRef TableName As String, ByRef ColumnName As String) As Boolean
        On Error GoTo ErrHandler

        Dim Connection As Object = Nothing
        Dim rsTemp As Object = Nothing

        ColumnExists = True

        ' With an MDB back end and an empty path there is nothing to open, so the default True is
        ' returned without probing.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB AndAlso Len(DBPath) = 0 Then
            Exit Function
        End If

        Connection = CreateObject("ADODB.Connection")
        rsTemp = CreateObject("ADODB.Recordset")
        Connection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DBPath)
        ' Cursor type 3 and lock type 2 are ADO's static cursor and pessimistic lock. Opening the
        ' recordset is the whole test; no rows are read.
        rsTemp.Open("Select " & ColumnName & " from " & TableName, Connection, 3, 2)

        rsTemp.Close()
        Connection.Close()
        Connection = Nothing
        rsTemp = Nothing

        Exit Function
ErrHandler:


        ' Only this error number marks the column as missing; for every other error the value
        ' stays True.
        If Err.Number = -2147217904 Then
            ColumnExists = False
        End If


        ' State 0 is ADO's closed state. Closing only objects that are still open keeps the
        ' cleanup from raising a second error inside the handler.
        If Not (rsTemp Is Nothing) Then
            If rsTemp.State <> 0 Then rsTemp.Close()
            rsTemp = Nothing
        End If


        If Not (Connection Is Nothing) Then
            If (Connection.State <> 0) Then
                Connection.Close()
            End If
            Connection = Nothing
        End If

    End Function

    ''' <summary>
    ''' Brings the database at DBPath up to the current layout. If a statement fails, the connection
    ''' is closed and the error raises to the caller.
    ''' </summary>
    Private Sub UpgradeSchema(ByRef DBPath As String, ByRef ReportType As String)
        ' The ALTER COLUMN widening statements are not guarded by a size check. They run whenever
        ' their table exists, so a repeated upgrade re-applies only those.
        On Error GoTo ErrHandler
        Dim AddNewTable As Boolean
        Dim command As Object = Nothing

        command = CreateObject("ADODB.Connection")
        command.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DBPath)

        ' List reports touch only the server and domain tables. This branch closes the connection
        ' itself because the close at the end sits inside the Else branch.
        If ReportType = "DomainList" Or ReportType = "ServerList" Then

            If TableExists(DBPath, "tblServers") Then
                If Not ColumnExists(DBPath, "tblServers", "[Server Type]") Then
                    command.Execute("alter table tblServers Add [Server Type] Text(15)", , mGlob.adExecuteNoRecords)
                End If
            End If

            If TableExists(DBPath, "tblDomains") Then
                ' This runs on every call while the table exists, setting the column to 255
                ' characters whatever its current size.
                command.Execute("ALTER TABLE [tblDomains] ALTER COLUMN [Domain Name] Text(255)")
            End If

            If TableExists(DBPath, "tblServers") Then
                command.Execute("ALTER TABLE [tblServers] ALTER COLUMN [Domain Name] Text(255)")
                command.Execute("ALTER TABLE [tblServers] ALTER COLUMN [Host Name] Text(255)")
            End If

            command.Close()
            command = Nothing
        Else

            Dim NowADate As Boolean

            ' NowADate is reused as a plain flag holding each TableExists result in turn.
            NowADate = TableExists(DBPath, "tbltCustomList")
            If (Not NowADate) Then
                command.Execute("Create table tbltCustomList (TaskName Text(255), ReportID Text(50), [NodeText] Text (255), [NodeTag] Text(50))", , mGlob.adExecuteNoRecords)
            End If

            NowADate = TableExists(DBPath, "tblHostsListForObjectEnum")
            If (Not NowADate) Then
                command.Execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , mGlob.adExecuteNoRecords)
            End If

            NowADate = TableExists(DBPath, "tblSharedFoldersList")
            If (Not NowADate) Then
                command.Execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255))", , mGlob.adExecuteNoRecords)
            End If

            NowADate = TableExists(DBPath, "tblAccountsList")
            If (Not NowADate) Then
                command.Execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , mGlob.adExecuteNoRecords)
            End If

            NowADate = TableExists(DBPath, "tblFolderPermReportLevelOptions")
            If (Not NowADate) Then
                command.Execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Membership] Text(3),[Include SID] Text(3))", , mGlob.adExecuteNoRecords)
            End If

            If TableExists(DBPath, "tblScheduleMain") Then
                ' The column is added only when the table is already there. A file without
                ' tblScheduleMain gets neither the table nor the column here.
                If Not ColumnExists(DBPath, "tblScheduleMain", "[TaskType]") Then
                    command.Execute("alter table tblScheduleMain Add [TaskType] Text(50)", , mGlob.adExecuteNoRecords)
                End If
            End If

            If TableExists(DBPath, "tblSchedules") Then
                If Not ColumnExists(DBPath, "tblSchedules", "[Option]") Then
                    command.Execute("alter table tblSchedules Add [Option] Text(50)", , mGlob.adExecuteNoRecords)
                End If
            End If

            'Add New Table
            AddNewTable = False

            'Checks whether the Table exists

            'For Version 4.0

            NowADate = TableExists(DBPath, "tblDomainSummaryHostsList")

            ' AddNewTable records that at least one of the three newer tables was created in this
            ' call, which is what triggers the data moves further down.
            If (Not NowADate) Then
                AddNewTable = True
                command.Execute("Create table tblDomainSummaryHostsList ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Host Name] Text(255))", , mGlob.adExecuteNoRecords)

            End If

            NowADate = TableExists(DBPath, "tblDomainScanOption")

            If (Not NowADate) Then
                AddNewTable = True

                command.Execute("Create table tblDomainScanOption ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Scan Option] Integer)", , mGlob.adExecuteNoRecords)

            End If

            '----------------------------------------------------------------------------------
            'Added for NTFSMng 2.2 - To Store scheduled report export settings for the task
            NowADate = TableExists(DBPath, "tblScheduledReports")

            If (Not NowADate) Then
                AddNewTable = True

                command.Execute("Create Table [tblScheduledReports] " & " ([TaskName] Text(255), [Report Name] Text(55), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [Print] Text(1), [Printer] Text(255), [File Name] Text(255), [Report Title] Text(255),[Email] text(6),[Email Format] text(6),[To Address] memo,[From Address] memo,[Mail Subject] Text(255),[Mail Body] memo,[SMTP Server] text(50),[Is Zip] text(6),[Display Name] memo)", , mGlob.adExecuteNoRecords)

            End If
            '----------------------------------------------------------------------------

            If AddNewTable Then
                ' The target tables are known to exist by now because the checks above create any
                ' that were missing. RebuildSchedules runs after the three copy helpers. For
                ' example, a file lacking only tblScheduledReports sets AddNewTable after that
                ' single CREATE, and all four calls below still run.
                MoveDomainScanSettingsToNewTable(DBPath, "tblDomScanOption", "tblDomainScanOption")
                MigrateHostScanSettings(DBPath, "tblDomSummaryHostsList", "tblDomainSummaryHostsList")
                ScheduleReportTasks(DBPath, "tblScheduleMast", "tblScheduledReports")
                RebuildSchedules(DBPath)

                ' The criteria wording is rewritten before tblCriteria1 is created further down.
                ' On a file without that table the update is skipped, and the table is then
                ' created empty.
                If TableExists(DBPath, "tblCriteria1") Then
                command.Execute("Update tblcriteria1 set criteria1 = " & _
                DatabaseModule.Quotes("OS type (e.g. Windows 2000 Server)") & " where criteria1 = " & DatabaseModule.Quotes("OS type (ex: Windows 2000 Server)"), , mGlob.adExecuteNoRecords)

                command.Execute("update tblcriteria1 set criteria1 = " & _
                 DatabaseModule.Quotes("Server type (e.g. Domain Controller, Member Server)") & " where criteria1 = " & _
                  DatabaseModule.Quotes("Server type (ex: Domain Controller, Member Server)"), , mGlob.adExecuteNoRecords)
                End If
            Else
                'Upgrade from 2.0 to 2.1

                If TableExists(DBPath, "tblDomainSummaryHostsList") Then
                    ' When none of the three tables was created, the file already has them, so
                    ' only their name columns are widened.
                    command.Execute("ALTER TABLE [tblDomainSummaryHostsList] ALTER COLUMN [Domain Name] Text(255)")
                    command.Execute("ALTER TABLE [tblDomainSummaryHostsList] ALTER COLUMN [Host Name] Text(255)")
                End If

                If TableExists(DBPath, "tblDomainScanOption") Then
                    command.Execute("ALTER TABLE [tblDomainScanOption] ALTER COLUMN [Domain Name] Text(255)")
                End If

            End If

            '------------------------------------------------------------------------------

            'Register hive key history
            NowADate = TableExists(DBPath, "tblRegKeyHistory")
            ' From here on, tables are created for every non-list report type regardless of
            ' AddNewTable.
            If (Not NowADate) Then
                command.Execute("Create Table [tblRegKeyHistory] ([SNo] Number, [Key Root] Number, [Key Name] Memo)", , mGlob.adExecuteNoRecords)
            End If

            'Tips Setting
            NowADate = TableExists(DBPath, "tblTipSetting")
            If (Not NowADate) Then
                command.Execute("Create Table [tblTipSetting]       ([ShowTips] Text(1))", , mGlob.adExecuteNoRecords)
            End If

            NowADate = TableExists(DBPath, "tblCustomPropertySettings")
            If (Not NowADate) Then
                command.Execute("Create Table [tblCustomPropertySettings] ([Property Name] Text(50), [Property Value] Text(50))", , mGlob.adExecuteNoRecords)
            End If

            'The Most Required Keys
            NowADate = TableExists(DBPath, "tblUsefulKeys")
            If (Not NowADate) Then
                command.Execute("create table [tblUsefulKeys] ([Key Name] Text(255))", , mGlob.adExecuteNoRecords)
            End If

            NowADate = TableExists(DBPath, "tblCriteria1")
            If (Not NowADate) Then
                command.Execute("Create table tblCriteria1 (TaskName Text(255), ReportID Text(50), [Criteria1] Text (255))", , mGlob.adExecuteNoRecords)
            End If

            NowADate = TableExists(DBPath, "tblCriteria2")
            If (Not NowADate) Then
                command.Execute("Create table tblCriteria2 (TaskName Text(255), ReportID Text(50), [Criteria2] Text (255))", , mGlob.adExecuteNoRecords)
            End If

            'Relates the host input source with the report name
            NowADate = TableExists(DBPath, "tblReportHostInputSettings")
            If (Not NowADate) Then
                command.Execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [TaskName] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , mGlob.adExecuteNoRecords)
            End If

            ' Unlike the earlier column checks, this one has no TableExists guard. The ALTER runs
            ' only when ColumnExists maps its probe error to False.
            If Not ColumnExists(DBPath, "tblSchedules", "[Host Input Option]") Then
                command.Execute("ALTER TABLE tblSchedules ADD [Host Input Option] Number", , mGlob.adExecuteNoRecords)
            End If

            If TableExists(DBPath, "tblFilter") Then
                ' Host Name is widened to 255 characters on every call where tblFilter exists,
                ' matching the other host name columns.
                command.Execute("ALTER TABLE [tblFilter] ALTER COLUMN [Host Name] Text(255)")

            End If

            If TableExists(DBPath, "tblCustomView") Then
                command.Execute("ALTER TABLE [tblCustomView] ALTER COLUMN [Host Name] Text(255)")

            End If

            ' Every change in this branch has run on this one connection, and it is closed only
            ' after the last one.
            command.Close()
            command = Nothing
        End If
        Exit Sub
ErrHandler:
        ' The error is captured before any cleanup, so the exception thrown is the original
        ' failure. The connection is closed first so it is not left open when control returns to
        ' the caller.
        Dim failure As Exception = Err.GetException()
        If Not (command Is Nothing) Then
            If command.State <> 0 Then command.Close()
            command = Nothing
        End If
        Throw failure
    End Sub


#End Region

End Class
