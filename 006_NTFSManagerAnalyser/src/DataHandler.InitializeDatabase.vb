' Makes sure a Jet database file has every table the task features use. It opens a late-bound ADO
' connection to the file and creates each missing table with a fixed column layout. For three
' tables that may already exist, it adds a single column when that column is absent. Each step
' runs in order on one connection, which is closed when the work ends or when any statement
' throws. Running it again creates only what is still missing and leaves existing tables and their
' rows as they are.
Imports System.Data.OleDb

Partial Public Class DataHandler

    ''' <summary>
    ''' The parameter is placed after "Data Source=" in the provider string, so it must be the
    ''' database file path rather than a full connection string. The same value is passed to
    ''' TableExists and ColumnExists, which look the tables up on their own instead of using
    ''' objConn.
    ''' </summary>
    Private Sub InitializeDatabase(ByVal _connectionString As String)
        ' Declared without a type, so objConn is an Object and every Open, Execute and Close call
        ' on it is late-bound through COM.
        Dim objConn
        objConn = CreateObject("ADODB.Connection")
        ' Open runs before the Try, so if opening fails the Finally block is never reached and
        ' Close is not called on a connection that never opened.
        objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _connectionString)
        Try

        ' Each block follows the same rule: it creates the table only when TableExists reports it
        ' missing. The column list of an existing table is never compared with the layout written
        ' here.
        If Not TableExists(_connectionString, "tblManagerCAPReports") Then
            ' adExecuteNoRecords tells ADO that the statement returns no rows, which fits these
            ' DDL statements.
            objConn.execute("Create Table [tblManagerCAPReports] ([Folder/File Path] TEXT(255), [CAP Name] Memo)", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
        End If
        If Not TableExists(_connectionString, "tblCopyHostsListForObjectEnum") Then
            objConn.execute("Create Table [tblCopyHostsListForObjectEnum] ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
        End If
        If Not TableExists(_connectionString, "tblCopyReportHostInputSettings") Then
            objConn.execute("Create table [tblCopyReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
        End If
        If Not TableExists(_connectionString, "tblCopySourceFoldersList") Then
            ' The source and target folder tables have identical columns, so a change to one
            ' layout usually needs the same change to the other.
            objConn.execute("Create Table [tblCopySourceFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
        End If
        If Not TableExists(_connectionString, "tblCopyTargetFoldersList") Then
            objConn.execute("Create Table [tblCopyTargetFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
        End If
        If Not TableExists(_connectionString, "tblCopySearchReports") Then
            objConn.Execute("Create Table [tblCopySearchReports] ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[SourceShareProfile] Text(255),[TargetShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
        End If
        If Not TableExists(_connectionString, "tblCopySelectedApplyRules") Then
            ' When the table is missing, this layout already includes IncludeDescendants. The
            ' later check for that column therefore only changes a table that was created without
            ' it.
            objConn.execute("Create Table [tblCopySelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [IncludeDescendants] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3),[AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3),[SelectAll] nvarchar(3),[SelectExplicitOnly] nvarchar(3),[ExcludeExplicitOnly] nvarchar(3),[SelectInheritOnly] nvarchar(3),[ExcludeInheritOnly] nvarchar(3))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
        End If
        If Not TableExists(_connectionString, "tblCopyShareIndex") Then
            objConn.execute("Create Table [tblCopyShareIndex] ([TaskName] Text(255), [ReportID] Text(255), ServerName TEXT(255), [ShareIndex] Integer, [DomainName] TEXT(255))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
        End If
        If Not TableExists(_connectionString, "tblCopyAccountIndex") Then
            ' The account index table uses the same columns as the share index table, including
            ' the column named ShareIndex.
            objConn.execute("Create Table [tblCopyAccountIndex] ([TaskName] Text(255), [ReportID] Text(255), ServerName TEXT(255), [ShareIndex] Integer, [DomainName] TEXT(255))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
        End If
        If Not TableExists(_connectionString, "tblCopySelectedAccounts") Then
            objConn.execute("Create Table [tblCopySelectedAccounts] ([TaskName] Text(255), [Account Name] Text(255), [Access Type] Text(50), [Rights] Text(255), [IsInherited] Text(50), [ApplyTo] Text(50),[AccountSID] Text(255),[IFlg] Text(50),[PFlg] Text(50))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
        End If
        If Not TableExists(_connectionString, "tblCopyCheckedAccounts") Then
            objConn.execute("Create Table [tblCopyCheckedAccounts] ([TaskName] Text(255), [Account Name] Text(255), [Access Type] Text(20), [Rights] Text(255), [IsInherited] Text(50), [ApplyTo] Text(50),[AccountSID] Text(255),[IFlg] Text(50),[PFlg] Text(50), [Index] Integer, [ReportID] Text(50))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
        End If
        If Not TableExists(_connectionString, "tblApplyCAPSearchReports") Then
            ' The apply-CAP and revoke-CAP report tables below have the same four columns.
            objConn.Execute("Create Table [tblApplyCAPSearchReports] ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[ShareProfile] Text(255))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
        End If
        If Not TableExists(_connectionString, "tblCentralPolicyDetails") Then
            objConn.execute("Create Table [tblCentralPolicyDetails] ([TaskName] text(255), [Policy Name] Text(255), [Selected Policy] Text(255))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
        End If

        If Not TableExists(_connectionString, "tblApplyCAPSharedFoldersList") Then
            objConn.execute("Create Table [tblApplyCAPSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Include subFolders] nvarchar(3), [Include Files] nvarchar(3), ReportID Text(50),[DomainName] text(255))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
        End If


        If Not TableExists(_connectionString, "tblRevokeCAPSearchReports") Then
            objConn.Execute("Create Table [tblRevokeCAPSearchReports] ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[ShareProfile] Text(255))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
        End If

        If Not TableExists(_connectionString, "tblRevokeCentralPolicyDetails") Then
            objConn.execute("Create Table [tblRevokeCentralPolicyDetails] ([TaskName] text(255), [Policy Name] Text(255), [Selected Policy] Text(255))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
        End If

        If Not TableExists(_connectionString, "tblRevokeCAPSharedFoldersList") Then
            objConn.execute("Create Table [tblRevokeCAPSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Include subFolders] nvarchar(3), [Include Files] nvarchar(3), ReportID Text(50),[DomainName] text(255))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
        End If
        If Not TableExists(_connectionString, "tblRevokeCAPOptions") Then
            objConn.execute("Create Table [tblRevokeCAPOptions]    ([TaskName] nvarchar(255), [RevokeCAP] nvarchar(3), [RevokeSpecifiedCAP] nvarchar(3))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
        End If
        'bug 51506 - table to store apply rules of grant tasks
        If TableExists(_connectionString, "tblGrantSelectedApplyRules") Then
            ' The column name is passed with its brackets. If the table exists but lacks the
            ' column, ALTER TABLE adds it so that older database files gain the new field without
            ' being rebuilt.
            If Not ColumnExists(_connectionString, "tblGrantSelectedApplyRules", "[IncludeDescendants]") Then
                objConn.execute("alter table tblGrantSelectedApplyRules Add [IncludeDescendants] Text(3)", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            End If
        Else
            ' A new table gets IncludeDescendants in its initial layout, so it needs no ALTER.
            objConn.execute("Create Table [tblGrantSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
        End If
        'bug 52902 Copy grant-inheritence task is failing while execution time
        If TableExists(_connectionString, "tblCopySelectedApplyRules") Then
            ' In most cases the table exists by now, because it was created earlier in this method
            ' if it was missing. This branch mainly adds IncludeDescendants to a table that was
            ' built without it.
            If Not ColumnExists(_connectionString, "tblCopySelectedApplyRules", "[IncludeDescendants]") Then
                objConn.execute("alter table tblCopySelectedApplyRules Add [IncludeDescendants] Text(3)", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            End If
        Else
            objConn.execute("Create Table [tblCopySelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3),[IncludeDescendants] nvarchar(3),[AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3),[SelectAll] nvarchar(3),[SelectExplicitOnly] nvarchar(3),[ExcludeExplicitOnly] nvarchar(3),[SelectInheritOnly] nvarchar(3),[ExcludeInheritOnly] nvarchar(3))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
        End If
        'BUG 48102
        If TableExists(_connectionString, "tblRevokeSharedFoldersList") Then
            If Not ColumnExists(_connectionString, "tblRevokeSharedFoldersList", "[Include Files]") Then
                ' The added column is YesNo, the same type it has in the CREATE statement below,
                ' so old and new files end up with the same column type.
                objConn.execute("alter table tblRevokeSharedFoldersList Add [Include Files] YesNo", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            End If
        Else
            objConn.execute("Create Table [tblRevokeSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, [Include Files] YesNo, ReportID Text(50),[DomainName] text(255))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
        End If
        Finally
            ' Close runs whether the statements succeed or throw. If one statement fails, any
            ' tables after it are not created on this run and the exception passes to the caller.
            ' A later call picks up the rest, because each step checks first.
            objConn.Close()
        End Try
    End Sub

End Class
