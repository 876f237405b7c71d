' Copies a task's permission-report settings from one database to another through late-bound ADO
' objects. Four same-named tables are read from the source connection and written into the target
' connection: report-level options, accounts, shared folders and hosts for object enumeration. A
' source type of "Temp" reads only the rows of the given task and first empties the target tables.
' Any other type reads every source row and first deletes only that task's rows in the target. The
' options and hosts tables are always copied, while accounts and folders are copied only when
' their flags are set, and any error is logged before the cleanup closes what is still open.
Imports My.Resources
Imports Pelvera.Windows.Application
Imports Pelvera.Windows.Print
Imports Pelvera.NTFSManager.DomainScanner
Imports Pelvera.NTFSManager.Common
Imports Pelvera.NTFSManager.AccountInfo
Imports Pelvera.NTFSManager.Analyzer
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports NTFSManagerCommon

Imports System
Imports System.Management
Imports System.ComponentModel
Imports System.DirectoryServices
Imports Pelvera.DirectoryServices
Namespace ReportScheduling
Partial Module DomainTreeHelpers
    ''' <summary>
    ''' Rows are written with a TaskName column only when strTaskName is non-empty. With an empty
    ''' name, every insert leaves TaskName out of its column list. The ByRef arguments are only read
    ''' here.
    ''' </summary>
    Private Sub CopyPermissionsReportSettings(ByRef strSourceType As String, ByRef strSourceDB As String, ByRef strTargetDB As String, Optional ByVal strTaskName As String = "", Optional ByVal blnCopyAccounts As Boolean = False, Optional ByVal blnCopyFolders As Boolean = False)
        ' Any runtime error jumps to L1, which logs it and resumes at the cleanup in L0, so the
        ' rest of the copy is skipped. Deletes and inserts already executed stay in the target
        ' because no transaction is opened here.
        On Error GoTo L1
        Dim cn, cn1, rs, rs1 As Object
        ' Clearing all four variables first lets the cleanup at L0 test for Nothing even when a
        ' CreateObject call fails part-way.
        cn = Nothing
        cn1 = Nothing
        rs = Nothing
        rs1 = Nothing
        cn = CreateObject("ADODB.Connection")
        cn1 = CreateObject("ADODB.Connection")
        ' rs is reused for every source query in turn, while rs1 is created later and only for the
        ' folder copy.
        rs = CreateObject("ADODB.Recordset")
        Dim strAccountsSrcTable, strAccountsTable, strFolderSrcTable, strFolderTable, strEnumObjSrcTable, strscriptTableEnumObj, strConfSrcTable, strConfConfTable As String
        ' The opens are nested: if the source does not open nothing is done, and if the target
        ' does not open only the source is closed.
        If OpenConnection(cn, strSourceDB) Then
            If OpenConnection(cn1, strTargetDB) Then
                ' Source and target use identical table names, but each side keeps its own
                ' variable.
                strAccountsSrcTable = "tblAccountsList"
                strAccountsTable = strAccountsSrcTable
                strFolderSrcTable = "tblSharedFoldersList"
                strFolderTable = strFolderSrcTable
                strEnumObjSrcTable = "tblHostsListForObjectEnum"
                strscriptTableEnumObj = strEnumObjSrcTable
                strConfSrcTable = "tblFolderPermReportLevelOptions"
                strConfConfTable = strConfSrcTable
                Dim strAccountsSelectQry, strFoldersSelqry, strscriptSelqryTableEnumObj, strConfsSelqry As String
                ' For "Temp", source reads are limited to the task, for example task "Nightly"
                ' reads only rows whose TaskName matches "Nightly". All rows of the four target
                ' tables are then removed, whatever their task.
                If strSourceType = "Temp" Then
                    strAccountsSelectQry = "Select * from " & strAccountsSrcTable & " Where [TaskName] = " & Quotes(strTaskName)
                    strFoldersSelqry = "Select * from " & strFolderSrcTable & " Where [TaskName] = " & Quotes(strTaskName)
                    strscriptSelqryTableEnumObj = "Select * from " & strEnumObjSrcTable & " Where [TaskName] = " & Quotes(strTaskName)
                    strConfsSelqry = "SELECT * FROM " & strConfSrcTable & " WHERE [TaskName] = " & Quotes(strTaskName)

                    ' These deletes run before anything is read, so a failure in a later step
                    ' leaves the target cleared but not refilled.
                    cn1.Execute("Delete from " & strAccountsTable, , mGlob.adExecuteNoRecords)
                    cn1.Execute("Delete from " & strFolderTable, , mGlob.adExecuteNoRecords)
                    cn1.Execute("Delete from " & strscriptTableEnumObj, , mGlob.adExecuteNoRecords)
                    cn1.Execute("DELETE FROM " & strConfConfTable, , mGlob.adExecuteNoRecords)
                Else
                    ' Otherwise the whole source table is copied under this task, and only the
                    ' target rows already tagged with the task are removed, so rows of other tasks
                    ' survive.
                    strAccountsSelectQry = "Select * from " & strAccountsSrcTable
                    strFoldersSelqry = "Select * from " & strFolderSrcTable
                    strscriptSelqryTableEnumObj = "Select * from " & strEnumObjSrcTable
                    strConfsSelqry = "SELECT * FROM " & strConfSrcTable
                    cn1.Execute("Delete from " & strAccountsTable & " Where [TaskName] =" & Quotes(strTaskName), , mGlob.adExecuteNoRecords)
                    cn1.Execute("Delete from " & strFolderTable & " Where [TaskName] =" & Quotes(strTaskName), , mGlob.adExecuteNoRecords)
                    cn1.Execute("Delete from " & strscriptTableEnumObj & " Where [TaskName] =" & Quotes(strTaskName), , mGlob.adExecuteNoRecords)
                    cn1.Execute("DELETE FROM " & strConfConfTable & " WHERE [TaskName] = " & Quotes(strTaskName), , mGlob.adExecuteNoRecords)
                End If
                ' The options copy runs on every call, independent of the two flags.
                If OpenRecordSet(rs, strConfsSelqry, cn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) = True Then
                    While Not rs.EOF
                        ' The same emptiness test is repeated for each row, and it decides whether
                        ' TaskName is part of the insert.
                        If Not (ISEmpty(strTaskName)) Then
                            ' Each value is wrapped by Quotes and joined into the SQL text rather
                            ' than passed as a parameter.
                            cn1.Execute("Insert into " & strConfConfTable & "([TaskName],[ReportID],[Hide Identical Permissions],[Include Membership],[Include SID]) values(" & Quotes(strTaskName) & "," & Quotes(rs("ReportID").value) & "," & Quotes(rs("Hide Identical Permissions").value) & "," & Quotes(rs("Include Membership").value) & "," & Quotes(rs("Include SID").value) & ")")
                        Else
                            cn1.Execute("Insert into " & strConfConfTable & "([ReportID],[Hide Identical Permissions],[Include Membership],[Include SID]) values(" & Quotes(rs("ReportID").value) & "," & Quotes(rs("Hide Identical Permissions").value) & "," & Quotes(rs("Include Membership").value) & "," & Quotes(rs("Include SID").value) & ")")
                        End If
                        rs.MoveNext()
                    End While
                    ' rs is closed after each loop so it can be reopened for the next table.
                    rs.Close()
                End If
                ' Accounts are copied only on request.
                If blnCopyAccounts Then
                    If OpenRecordSet(rs, strAccountsSelectQry, cn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) = True Then
                        While Not rs.EOF
                            Dim strHostName As String = String.Empty
                            ' A DBNull server name is turned into Nothing before it is quoted; the
                            ' ReportID and account name values are passed as read.
                            If Not IsDBNull(rs("ServerName").value) Then
                                strHostName = rs("ServerName").value
                            Else
                                strHostName = Nothing
                            End If
                            If Not (ISEmpty(strTaskName)) Then
                                cn1.Execute("Insert into " & strAccountsTable & "([TaskName],[ReportID],[ServerName],[Account Name]) values(" & Quotes(strTaskName) & "," & Quotes(rs("ReportID").value) & "," & Quotes(strHostName) & "," & Quotes(rs("Account Name").value) & ")")
                            Else
                                cn1.Execute("Insert into " & strAccountsTable & "([ReportID],[ServerName],[Account Name]) values(" & Quotes(rs("ReportID").value) & "," & Quotes(strHostName) & "," & Quotes(rs("Account Name").value) & ")")
                            End If
                            rs.MoveNext()
                        End While
                        rs.Close()
                    End If
                End If
                If blnCopyFolders Then
                    ' Folders are copied through an updatable target recordset instead of INSERT
                    ' text, so each field keeps its own type and null values move across
                    ' unchanged.
                    rs1 = CreateObject("ADODB.Recordset")
                    If OpenRecordSet(rs, strFoldersSelqry, cn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) = True Then
                        ' The WHERE 1=2 filter matches no rows, so the recordset gives the target
                        ' table's columns and serves only for AddNew.
                        If OpenRecordSet(rs1, "SELECT * FROM " & strFolderTable & " WHERE 1=2", cn1, CursorType.adOpenForwardOnly, LockType.adLockOptimistic) = True Then
                            While Not rs.EOF
                                rs1.AddNew()
                                ' The two branches copy the same six fields and differ only in
                                ' setting TaskName.
                                If Not (ISEmpty(strTaskName)) Then
                                    rs1("TaskName").Value = strTaskName
                                    rs1("ReportID").Value = rs("ReportID").Value
                                    rs1("ServerName").Value = rs("ServerName").Value
                                    rs1("Folder Path").Value = rs("Folder Path").Value
                                    rs1("Folder Level").Value = rs("Folder Level").Value
                                    rs1("Include subFolders").Value = rs("Include subFolders").Value
                                    rs1("DomainName").Value = rs("DomainName").Value
                                    rs1.Update()
                                Else
                                    rs1("ReportID").Value = rs("ReportID").Value
                                    rs1("ServerName").Value = rs("ServerName").Value
                                    rs1("Folder Path").Value = rs("Folder Path").Value
                                    rs1("Folder Level").Value = rs("Folder Level").Value
                                    rs1("Include subFolders").Value = rs("Include subFolders").Value
                                    rs1("DomainName").Value = rs("DomainName").Value
                                    rs1.Update()
                                End If
                                rs.MoveNext()
                            End While
                            ' The target recordset is closed before the source recordset that fed
                            ' it.
                            CloseRecordset(rs1, True)
                        End If
                        rs.Close()
                    End If
                End If
                ' The hosts copy always runs and picks one of three column lists for each row.
                If OpenRecordSet(rs, strscriptSelqryTableEnumObj, cn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) = True Then
                    While Not rs.EOF
                        If Not (ISEmpty(strTaskName)) Then
                            ' A null ProfileName gives the short form, which also drops HostOption
                            ' even if it holds a value. A non-null HostOption writes both columns,
                            ' and otherwise only ProfileName is added.
                            If IsDBNull(rs("ProfileName").value) Then
                                cn1.Execute("Insert into " & strscriptTableEnumObj & "([TaskName],[Host Name],[Report Name],[Enum Object Type]) values(" & Quotes(strTaskName) & "," & Quotes(rs("Host Name").value) & "," & Quotes(rs("Report Name").value) & "," & Quotes(rs("Enum Object Type").value) & ")")
                            ElseIf Not IsDBNull(rs("HostOption").value) Then
                                ' In the task branch every value is converted with ToString before
                                ' quoting. In the branch without a task, only HostOption is
                                ' converted.
                                cn1.Execute("Insert into " & strscriptTableEnumObj & "([TaskName],[Host Name],[Report Name],[Enum Object Type],[HostOption],[ProfileName]) values(" & Quotes(strTaskName) & "," & Quotes(rs("Host Name").value.ToString) & "," & Quotes(rs("Report Name").value.ToString) & "," & Quotes(rs("Enum Object Type").value.ToString) & "," & Quotes(rs("HostOption").value.ToString) & "," & Quotes(rs("ProfileName").value.ToString) & ")")
                            Else
                                cn1.Execute("Insert into " & strscriptTableEnumObj & "([TaskName],[Host Name],[Report Name],[Enum Object Type],[ProfileName]) values(" & Quotes(strTaskName) & "," & Quotes(rs("Host Name").value.ToString) & "," & Quotes(rs("Report Name").value.ToString) & "," & Quotes(rs("Enum Object Type").value.ToString) & "," & Quotes(rs("ProfileName").value.ToString) & ")")
                            End If
                        Else
                            If IsDBNull(rs("ProfileName").value) Then
                                cn1.Execute("Insert into " & strscriptTableEnumObj & "([Host Name],[Report Name],[Enum Object Type]) values(" & Quotes(rs("Host Name").value) & "," & Quotes(rs("Report Name").value) & "," & Quotes(rs("Enum Object Type").value) & ")")
                            ElseIf Not IsDBNull(rs("HostOption").value) Then
                                cn1.Execute("Insert into " & strscriptTableEnumObj & "([Host Name],[Report Name],[Enum Object Type],[HostOption],[ProfileName]) values(" & Quotes(rs("Host Name").value) & "," & Quotes(rs("Report Name").value) & "," & Quotes(rs("Enum Object Type").value) & "," & Quotes(rs("HostOption").value.ToString) & "," & Quotes(rs("ProfileName").value) & ")")
                            Else
                                cn1.Execute("Insert into " & strscriptTableEnumObj & "([Host Name],[Report Name],[Enum Object Type],[ProfileName]) values(" & Quotes(rs("Host Name").value) & "," & Quotes(rs("Report Name").value) & "," & Quotes(rs("Enum Object Type").value) & "," & Quotes(rs("ProfileName").value) & ")")
                            End If
                        End If
                        rs.MoveNext()
                    End While
                    CloseRecordset(rs, True)
                End If
                ' The target connection is closed before the source connection.
                CloseConnection(cn1)
            End If
            CloseConnection(cn)
        End If
L0:
        ' L0 runs on both the normal and the error path. Each variable that still refers to an
        ' object is passed to its close helper.
        If rs IsNot Nothing Then CloseRecordset(rs, True)
        If rs1 IsNot Nothing Then CloseRecordset(rs1, True)
        If cn IsNot Nothing Then CloseConnection(cn)
        If cn1 IsNot Nothing Then CloseConnection(cn1)
        Exit Sub
L1:
        ' Logs the error number and description with fixed module and routine labels. Resume L0
        ' then clears the error and continues with the cleanup.
        WriteToLog(Err.Number, Err.Description, "mGlob", "MoveSettingsInfoOfPermissionsReportForTask")
        Resume L0
    End Sub
End Module
End Namespace
