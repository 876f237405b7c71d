' Copies the saved settings of a permissions report task from a source database (tempdbName) into
' a target database (strOriginaDBPath). Four tables are involved: account exceptions, shared
' folders, hosts for object enumeration and report level options. The target is cleared first and
' then refilled row by row from the source. A bOriginaDBName of "Temp" limits the source to the
' named task and empties the target tables. Any other value copies every source row and removes
' only the target rows of that task. Errors are logged and routed to one cleanup block that closes
' whatever is still open.
Imports System.Security.Permissions
Imports System.Management
Imports System.Data.SqlClient
Imports System.IO
Imports System.Data.OleDb
Imports Pelvera.NTFSManager.Common
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports Pelvera.NTFSManager.DomainScanner
Imports Pelvera.NTFSManager.Analyser
Imports Pelvera.Windows.Management
Imports Pelvera.Windows.Application.ActiveDirectory
Imports Pelvera.Windows.Application
Imports Microsoft.VisualBasic.PowerPacks

Namespace ReportScheduling
Partial Module DomainTreeHelpers
    ''' <summary>
    ''' bOriginaDBName is a mode flag compared with "Temp", not a path. strTaskName, when not empty,
    ''' both filters the source in "Temp" mode and is written into each copied row's TaskName
    ''' column. The two Boolean switches decide whether the account list and the shared folder list
    ''' are copied at all.
    ''' </summary>
    Private Sub MoveSettingsInfoOfPermissionsReportForTaskSQL(ByRef bOriginaDBName As String, ByRef tempdbName As String, ByRef strOriginaDBPath As String, Optional ByVal strTaskName As String = "",
                                                             Optional ByVal ExceptionPathfileinfo As Boolean = False,
                                                             Optional ByVal SharedFolderInfoOflocalDrive As Boolean = False)
        ' From here on, any runtime error jumps to err1, which logs it and resumes at Exit1, so
        ' the cleanup there also runs after a partial copy.
        On Error GoTo err1
        Dim rstExceptionPathsListSaveTo As Object = Nothing
        Dim conOriginaDBName As Object = Nothing
        Dim rs As Object = Nothing
        Dim rs2 As Object = Nothing
        ' The source connection is held in a variable named like a recordset. Every read below
        ' goes through it, and every write goes through conOriginaDBName. Nothing is copied unless
        ' both connections open.
        If OpenDBConnectionEx(rstExceptionPathsListSaveTo, tempdbName) Then
            If OpenDBConnectionEx(conOriginaDBName, strOriginaDBPath) Then

                ' These four bracketed table names are used on both sides, so source and target
                ' must share the same table and column layout.
                Dim strSaveTo_ExceptionPathsListObjectTable As String = "[InfotblAccountsList]"
                Dim strSaveTo_SharedFolderPathsListObjectTable As String = "[InfotblSharedFoldersList]"
                Dim strSaveTo_HostListObjectTable As String = "[InfotblHostsListForObjectEnum]"
                Dim strSaveTo_TemplatesOptionTable As String = "[InfotblFolderPermReportLevelOptions]"


                'get the rows from the DB
                Dim tmpstr As String
                Dim tempRecordstr As String
                Dim tempRecordlocaldriveinfo As String
                Dim tempRecordtemplates As String


                tmpstr = "Select * from " & strSaveTo_ExceptionPathsListObjectTable
                tempRecordstr = "Select * from " & strSaveTo_SharedFolderPathsListObjectTable
                tempRecordlocaldriveinfo = "Select * from " & strSaveTo_HostListObjectTable
                tempRecordtemplates = "SELECT * FROM " & strSaveTo_TemplatesOptionTable


                ' With strTaskName "Weekly", the account query becomes "Select * from
                ' [InfotblAccountsList] Where [TaskName] = " followed by Quotes("Weekly"). The
                ' four target tables are then emptied completely, not just for that task.
                If bOriginaDBName = "Temp" Then
                    tmpstr = tmpstr & " Where [TaskName] = " & Quotes(strTaskName)
                    tempRecordstr = tempRecordstr & " Where [TaskName] = " & Quotes(strTaskName)
                    tempRecordlocaldriveinfo = tempRecordlocaldriveinfo & " Where [TaskName] = " & Quotes(strTaskName)
                    tempRecordtemplates = tempRecordtemplates & " WHERE [TaskName] = " & Quotes(strTaskName)

                    conOriginaDBName.Execute("Delete from " & strSaveTo_ExceptionPathsListObjectTable, , mGlob.adExecuteNoRecords)
                    conOriginaDBName.Execute("Delete from " & strSaveTo_SharedFolderPathsListObjectTable, , mGlob.adExecuteNoRecords)
                    conOriginaDBName.Execute("Delete from " & strSaveTo_HostListObjectTable, , mGlob.adExecuteNoRecords)
                    conOriginaDBName.Execute("DELETE FROM " & strSaveTo_TemplatesOptionTable, , mGlob.adExecuteNoRecords)
                Else
                    tmpstr = tmpstr
                    tempRecordstr = tempRecordstr
                    tempRecordlocaldriveinfo = tempRecordlocaldriveinfo
                    tempRecordtemplates = tempRecordtemplates

                    ' In this branch the source queries keep no filter, so every source row is
                    ' copied. Only the target rows whose TaskName matches are deleted beforehand,
                    ' so other tasks' settings in the target survive.
                    conOriginaDBName.Execute("Delete from " & strSaveTo_ExceptionPathsListObjectTable & " Where [TaskName] =" & Quotes(strTaskName), , mGlob.adExecuteNoRecords)
                    conOriginaDBName.Execute("Delete from " & strSaveTo_SharedFolderPathsListObjectTable & " Where [TaskName] =" & Quotes(strTaskName), , mGlob.adExecuteNoRecords)
                    conOriginaDBName.Execute("Delete from " & strSaveTo_HostListObjectTable & " Where [TaskName] =" & Quotes(strTaskName), , mGlob.adExecuteNoRecords)

                    conOriginaDBName.Execute("DELETE FROM " & strSaveTo_TemplatesOptionTable & " WHERE [TaskName] = " & Quotes(strTaskName), , mGlob.adExecuteNoRecords)
                End If


                ' Report level options are copied whenever the source recordset opens, regardless
                ' of the two Boolean switches.
                If OpenRecordsetEx(rstExceptionPathsListSaveTo, rs, tempRecordtemplates) Then
                    Do While Not rs.EOF

                        ' An empty task name drops the TaskName column from the insert, so the
                        ' copied row takes whatever the target table supplies for it.
                        If ISEmpty(strTaskName) = False Then
                            conOriginaDBName.Execute("Insert into " & strSaveTo_TemplatesOptionTable & "([TaskName],[ReportID],[Hide Identical Permissions],[Include Membership],[Include SID]) values(" & Quotes(strTaskName) & "," & Quotes(rs("ReportID").value) & "," & Quotes(rs("Hide Identical Permissions").value) & "," & Quotes(rs("Include Membership").value) & "," & Quotes(rs("Include SID").value) & ")")
                        Else
                            conOriginaDBName.Execute("Insert into " & strSaveTo_TemplatesOptionTable & "([ReportID],[Hide Identical Permissions],[Include Membership],[Include SID]) values(" & Quotes(rs("ReportID").value) & "," & Quotes(rs("Hide Identical Permissions").value) & "," & Quotes(rs("Include Membership").value) & "," & Quotes(rs("Include SID").value) & ")")
                        End If
                        rs.MoveNext()
                    Loop

                    rs.Close()
                End If

                ' The account list is copied only when the caller asks for it. Its target rows
                ' were still deleted above, so passing False leaves this table without the task's
                ' rows.
                If ExceptionPathfileinfo = True Then
                    If OpenRecordsetEx(rstExceptionPathsListSaveTo, rs, tmpstr) Then
                        Do While Not rs.EOF
                            Dim tempServername As String = String.Empty
                            ' A DBNull server name is replaced by Nothing before it reaches
                            ' Quotes, so Quotes never gets a DBNull for this column. Account Name
                            ' is passed as read.
                            If Not IsDBNull(rs("ServerName").value) = True Then
                                tempServername = rs("ServerName").value
                            Else
                                tempServername = Nothing
                            End If


                            If ISEmpty(strTaskName) = False Then
                                conOriginaDBName.Execute("Insert into " & strSaveTo_ExceptionPathsListObjectTable & "([TaskName],[ReportID],[ServerName],[Account Name]) values(" & Quotes(strTaskName) & "," & Quotes(rs("ReportID").value) & "," & Quotes(tempServername) & "," & Quotes(rs("Account Name").value) & ")")
                            Else

                                conOriginaDBName.Execute("Insert into " & strSaveTo_ExceptionPathsListObjectTable & "([ReportID],[ServerName],[Account Name]) values(" & Quotes(rs("ReportID").value) & "," & Quotes(tempServername) & "," & Quotes(rs("Account Name").value) & ")")
                            End If

                            rs.MoveNext()
                        Loop

                        rs.Close()
                    End If
                End If


                ' The same rule applies to shared folders: their target rows were already deleted
                ' above, and they are refilled only when this switch is True.
                If SharedFolderInfoOflocalDrive = True Then
                    If OpenRecordsetEx(rstExceptionPathsListSaveTo, rs, tempRecordstr) Then
                        ' WHERE 1=2 matches no rows, which yields an empty recordset that carries
                        ' the target table's columns. The loop can then use AddNew and Update
                        ' instead of building insert strings, so folder paths are not quoted by
                        ' hand.
                        If OpenRecordsetEx(conOriginaDBName, rs2, "SELECT * FROM " & strSaveTo_SharedFolderPathsListObjectTable & " WHERE 1=2") Then
                            Do While Not rs.EOF
                                rs2.AddNew


                                ' Both branches copy the same six columns. The only difference is
                                ' that TaskName is set when a task name was given.
                                If ISEmpty(strTaskName) = False Then
                                    rs2("TaskName").Value = strTaskName
                                    rs2("ReportID").Value = rs("ReportID").Value
                                    rs2("ServerName").Value = rs("ServerName").Value
                                    rs2("Folder Path").Value = rs("Folder Path").Value
                                    rs2("Folder Level").Value = rs("Folder Level").Value
                                    rs2("Include subFolders").Value = rs("Include subFolders").Value
                                    rs2("DomainName").Value = rs("DomainName").Value

                                    rs2.Update()
                                Else
                                    rs2("ReportID").Value = rs("ReportID").Value
                                    rs2("ServerName").Value = rs("ServerName").Value
                                    rs2("Folder Path").Value = rs("Folder Path").Value
                                    rs2("Folder Level").Value = rs("Folder Level").Value
                                    rs2("Include subFolders").Value = rs("Include subFolders").Value
                                    rs2("DomainName").Value = rs("DomainName").Value
                                    rs2.Update()
                                End If

                                rs.MoveNext()
                            Loop
                            ' rs2 is closed here with CloseRecordset, a different helper from the
                            ' CloseRecordsetEx used for rs elsewhere.
                            CloseRecordset(rs2, True)
                        End If

                        rs.Close()
                    End If
                End If


                ' Host rows are copied whenever the source recordset opens. Which optional columns
                ' go into the insert depends on which source fields are null.
                If OpenRecordsetEx(rstExceptionPathsListSaveTo, rs, tempRecordlocaldriveinfo) Then
                    Do While Not rs.EOF

                        If ISEmpty(strTaskName) = False Then
                            ' If ProfileName is null, only the three base columns are written and
                            ' HostOption is not read. If ProfileName is set, it is written too,
                            ' and HostOption is added only when it also holds a value.
                            If IsDBNull(rs("ProfileName").value) = True Then
                                conOriginaDBName.Execute("Insert into " & strSaveTo_HostListObjectTable & "([TaskName],[Host Name],[Report Name],[Enum Object Type]) values(" & Quotes(strTaskName) & "," & Quotes(rs("Host Name").value) & "," & Quotes(rs("Report Name").value) & "," & Quotes(rs("Enum Object Type").value) & ")")
                            Else
                                If Not IsDBNull(rs("HostOption").value) Then
                                    ' In the task-named branch every value goes through ToString
                                    ' before Quotes. The unnamed branch below converts only
                                    ' HostOption this way.
                                    conOriginaDBName.Execute("Insert into " & strSaveTo_HostListObjectTable & "([TaskName],[Host Name],[Report Name],[Enum Object Type],[HostOption],[ProfileName]) values(" & Quotes(strTaskName) & "," & Quotes(rs("Host Name").value.ToString()) & "," & Quotes(rs("Report Name").value.ToString()) & "," & Quotes(rs("Enum Object Type").value.ToString()) & "," & Quotes(rs("HostOption").value.ToString()) & "," & Quotes(rs("ProfileName").value.ToString()) & ")")
                                Else
                                    conOriginaDBName.Execute("Insert into " & strSaveTo_HostListObjectTable & "([TaskName],[Host Name],[Report Name],[Enum Object Type],[ProfileName]) values(" & Quotes(strTaskName) & "," & Quotes(rs("Host Name").value.ToString()) & "," & Quotes(rs("Report Name").value.ToString()) & "," & Quotes(rs("Enum Object Type").value.ToString()) & "," & Quotes(rs("ProfileName").value.ToString()) & ")")
                                End If
                            End If

                        Else
                            If IsDBNull(rs("ProfileName").value) = True Then
                                conOriginaDBName.Execute("Insert into " & strSaveTo_HostListObjectTable & "([Host Name],[Report Name],[Enum Object Type]) values(" & Quotes(rs("Host Name").value) & "," & Quotes(rs("Report Name").value) & "," & Quotes(rs("Enum Object Type").value) & ")")
                            Else
                                If Not IsDBNull(rs("HostOption").value) Then
                                    conOriginaDBName.Execute("Insert into " & strSaveTo_HostListObjectTable & "([Host Name],[Report Name],[Enum Object Type],[HostOption],[ProfileName]) values(" & Quotes(rs("Host Name").value) & "," & Quotes(rs("Report Name").value) & "," & Quotes(rs("Enum Object Type").value) & "," & Quotes(rs("HostOption").value.ToString()) & "," & Quotes(rs("ProfileName").value) & ")")
                                Else
                                    conOriginaDBName.Execute("Insert into " & strSaveTo_HostListObjectTable & "([Host Name],[Report Name],[Enum Object Type],[ProfileName]) values(" & Quotes(rs("Host Name").value) & "," & Quotes(rs("Report Name").value) & "," & Quotes(rs("Enum Object Type").value) & "," & Quotes(rs("ProfileName").value) & ")")
                                End If
                            End If
                        End If

                        rs.MoveNext()
                    Loop
                    ' The host recordset is closed with CloseRecordsetEx, whereas the earlier
                    ' loops called rs.Close directly.
                    CloseRecordsetEx(rs)

                End If

                ' The target connection is closed before the source, in the reverse order of
                ' opening.
                CloseDBConnectionEx(conOriginaDBName)
            End If
            CloseDBConnectionEx(rstExceptionPathsListSaveTo)
        End If


' This cleanup is reached both after a normal run and after err1. Each object that is not Nothing
' is passed to its close helper, so recordsets or connections left open by an error midway are
' still released.
Exit1:
        If Not rs Is Nothing Then
            CloseRecordsetEx(rs)
        End If
        If Not rs2 Is Nothing Then
            CloseRecordsetEx(rs2)
        End If
        If Not rstExceptionPathsListSaveTo Is Nothing Then
            CloseDBConnectionEx(rstExceptionPathsListSaveTo)
        End If
        If Not conOriginaDBName Is Nothing Then
            CloseDBConnectionEx(conOriginaDBName)
        End If
        Exit Sub

err1:
        ' The error number and description are logged under the module name "mGlob" and this
        ' method's name. The error is not passed on, so the caller cannot tell a failed copy from
        ' a completed one.
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "MoveSettingsInfoOfPermissionsReportForTaskSQL")
        ' Resume Exit1 clears the error state and continues at the cleanup block instead of
        ' returning straight away.
        Resume Exit1
    End Sub
End Module
End Namespace
