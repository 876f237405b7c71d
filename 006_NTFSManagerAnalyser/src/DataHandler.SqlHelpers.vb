' Maps resource names to per-machine SQL Server database names, creates and seeds support tables,
' and checks whether tables, objects or columns exist. All database work goes through late-bound
' ADO and ADOX COM objects held as Object, which needs Option Strict Off. SeedPrimaryKeyList2,
' MakeDefaultSQLTables and SqlObjectExists use a connection the caller has already opened and
' leave it open. TableExists2 and CanQueryColumn take a database name, open their own connection
' through OpenDBConnectionEx and close it before returning.
Option Strict Off
Option Explicit On

Imports NTFSManagerCommon
Imports Data

Partial Public Class DataHandler

    Public Const MODULE_NAME As String = "NTFSMANAGER-Manager-DataHandler"

    ''' <summary>
    ''' Picks a base name from the resource and appends "-" and the machine name, so "Reports" on a
    ''' computer named HOST gives "NTFSAUDITORBR-HOST". Resources with no database, including
    ''' unknown ones, give an empty string.
    ''' </summary>
    Public Function SQLDbName(ByVal AStr_Resource As String) As String

        ' "." stands for the current resource in GStr_Resource. The parameter is ByVal, so the
        ' caller's variable is not changed.
        If AStr_Resource = "." Then
            AStr_Resource = GStr_Resource
        End If

        Select Case AStr_Resource
            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                SQLDbName = "NTFSAUDITORInfo"
            Case "DomainList", "ServerList"
                SQLDbName = "NTFSAUDITORMainDB"
            Case "Domains"
                SQLDbName = "NTFSAUDITORDom"
            Case "Resources", "Shares and Resources"
                SQLDbName = "NTFSAUDITORResource"
            Case "Reports"
                SQLDbName = "NTFSAUDITORBR"
            Case "TempScheduleInfo"
                SQLDbName = "NTFSSecurityAuditortmpSchduleInfo"
            Case "Enumerator"
                SQLDbName = "NTFSAUDITOREnumeration"
            Case "EvalSettings"
                SQLDbName = "NTFSAUDITOREval"
            Case "Archive"
                SQLDbName = "NTFSAUDITORArchive"
            Case "Power Search"
                SQLDbName = ""
            Case "Permission Manager"
                SQLDbName = "" 'No DB Used
            Case "ViewReport.dat"
                SQLDbName = "" 'No DB Used
            Case Else
                SQLDbName = "" 'No DB Used
        End Select

        ' The suffix is added only when a base name was chosen, so callers can still test for an
        ' empty result to mean that no database is used.
        If Not String.IsNullOrEmpty(SQLDbName) Then
            SQLDbName = SQLDbName & "-" & My.Computer.Name
        End If
    End Function

    ''' <summary>
    ''' Fills tblPrimaryKeyList with default rows only when the table is completely empty, so
    ''' calling it again does not add duplicates. If even one row exists, nothing is inserted, even
    ''' when some of these defaults are absent. Each insert supplies twelve values by position: the
    ''' view or report name, a category, then up to ten column names padded with empty strings. The
    ''' table must already exist with exactly twelve columns.
    ''' </summary>
    Private Sub SeedPrimaryKeyList2(ByRef ObjSqlConnection As Object)

        Dim ObjRecordset As Object = CreateObject("ADODB.Recordset")
        Call ObjRecordset.Open("Select * from tblPrimaryKeyList", _
                   ObjSqlConnection, DatabaseModule.CursorKind.adOpenForwardOnly, DatabaseModule.LockKind.adLockOptimistic)
        ' EOF and BOF are both true only when the query returned no rows.
        If (ObjRecordset.EOF And ObjRecordset.BOF) Then
            'Make entries
            ObjSqlConnection.Execute("insert into tblPrimaryKeyList values ('Domains-Shares','Standard','Host Name','Share Name','Path','User Name','Security','','','','','')", , mGlob.adExecuteNoRecords)
            'insert for others
            ObjSqlConnection.Execute("insert into tblPrimaryKeyList values ('Shares and Resources-Shares','Server','Share Name','Path','','','','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.Execute("insert into tblPrimaryKeyList values ('Shares and Resources-Current Sessions','Server','Client','User','','','','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.Execute("insert into tblPrimaryKeyList values ('Shares and Resources-Open Files','Server','Share Name','Folder/File Path','Folder/File Name','','','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.Execute("insert into tblPrimaryKeyList values ('Shares and Resources-Others','Server','Resource Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.Execute("insert into tblPrimaryKeyList values ('Shares and Resources-Printers','Server','Printer Name','Share Name','','','','','','','','')", , mGlob.adExecuteNoRecords)

            'Built-in
            ObjSqlConnection.Execute("insert into tblPrimaryKeyList values ('List of permissions for specific users and groups on folders','Built-in','Folderpath','b','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.Execute("insert into tblPrimaryKeyList values ('List of permissions for folders','Built-in','Folderpath','','','','','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.Execute("insert into tblPrimaryKeyList values ('List of all permissions for folders (Inherited & Explicit)','Built-in','Folderpath','b','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.Execute("insert into tblPrimaryKeyList values ('List of permissions for specific users and groups on files','Built-in','Folder/File Path','b','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.Execute("insert into tblPrimaryKeyList values ('List of permissions for files','Built-in','Folder/File Path','','','','','','','','','')", , mGlob.adExecuteNoRecords)

            'permission manager
            ObjSqlConnection.Execute("insert into tblPrimaryKeyList values ('List of effective permissions for users and groups on folders','Built-in','Folder Path','Sub-Folders','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.Execute("insert into tblPrimaryKeyList values ('List of effective permissions for users and groups on files','Built-in','Folder/File Path','','','','','','','','','')", , mGlob.adExecuteNoRecords)

            ObjSqlConnection.Execute("insert into tblPrimaryKeyList values ('List of effective permissions for specific users and groups on folders','Built-in','Folder Path','Sub-Folders','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.Execute("insert into tblPrimaryKeyList values ('List of effective permissions for specific users and groups on files','Built-in','Folder/File Path','Folder/File Name','Folder/File Type','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','')", , mGlob.adExecuteNoRecords)

            ObjSqlConnection.Execute("insert into tblPrimaryKeyList values ('List of Shares','Built-in','Domain/Server','Share Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.Execute("insert into tblPrimaryKeyList values ('List of Shares with permissions','Built-in','Domain/Server','Share Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.Execute("insert into tblPrimaryKeyList values ('List of printers','Built-in','Domain/Server','Printer Name','c','d','','','','','','')", , mGlob.adExecuteNoRecords)

        End If

        ' The recordset is closed on both paths, whether or not rows were inserted.
        Call ObjRecordset.Close()
        ObjRecordset = Nothing
    End Sub

    ''' <summary>
    ''' Creates the error, status and comparison tables on the given open connection. All three
    ''' statements share one Try block. If one fails, for example because the table already exists,
    ''' the remaining statements are skipped and only the failure is logged.
    ''' </summary>
    Public Sub MakeDefaultSQLTables(ByRef ObjSqlConnection As Object, ByVal stDBName As String)
        Try
            'Add table for report dlg
            ObjSqlConnection.Execute("Create Table [tblError]  (Src nvarchar(255), ReportName nvarchar(255), ErrorNumber bigint, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , mGlob.adExecuteNoRecords)

            ObjSqlConnection.Execute("Create Table [tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2),[ReportDate] nvarchar(100))", , mGlob.adExecuteNoRecords)

            'Add here table for export
            ObjSqlConnection.Execute("Create Table [tblComparison] (Category nvarchar(255), Property nvarchar(255), Value1 nvarchar(max), Value2 nvarchar(max), Value3 nvarchar(max), Value4 nvarchar(max), Value5 nvarchar(max), Value6 nvarchar(max), Sno Integer)", , mGlob.adExecuteNoRecords)
        Catch ex As Exception
            ' Inside a Catch block, VB sets Err from the caught exception, so Err.Number and
            ' Err.Description describe the failed statement.
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeDefaultSQLTables")
        End Try

    End Sub

    ''' <summary>
    ''' Returns False at once for an empty database name or when the connection cannot be opened.
    ''' Otherwise it binds an ADOX catalog to a new connection and scans every entry whose Type is
    ''' "TABLE", which leaves out views and system tables. The loop keeps running after a match, and
    ''' the result is only whether any table had the given name.
    ''' </summary>
    Private Function TableExists2(ByVal database As String, ByRef tableName As String) As Boolean
        Dim ado As Object = Nothing
        Dim objTable As Object = Nothing
        Dim sBlnFound As Boolean = False
        Dim tables As Object = Nothing

        If Len(database) = 0 Then
            Exit Function
        End If
        ado = CreateObject("ADOX.Catalog")
        objTable = CreateObject("ADOX.Table")
        If OpenDBConnectionEx(tables, database) = True Then
            ado.ActiveConnection = tables
            For Each objTable In ado.Tables
                If objTable.Type = "TABLE" Then
                    If objTable.Name = tableName Then
                        sBlnFound = True

                    End If
                End If
            Next
            ado = Nothing
            objTable = Nothing
            ' Only the connection opened here is closed, and only when opening it succeeded.
            Call tables.Close()
            tables = Nothing
        End If
        Return sBlnFound
    End Function

    ''' <summary>
    ''' Counts rows in sys.objects with the given name, so a match can be any schema-scoped object,
    ''' such as a view, procedure or constraint, not only a table. The name passes through
    ''' DatabaseModule.Quotes before it is joined into the query. The caller's connection is used
    ''' and left open.
    ''' </summary>
    Private Function SqlObjectExists(ByVal pConn As Object, ByRef pStrTab As String) As Boolean

        Dim pRs As Object = Nothing
        Dim stSelectQuery As String
        Dim pBool As Boolean = False

        pRs = CreateObject("ADODB.Recordset")

        stSelectQuery = "Select count(*) as FldCount from sys.objects where name = " & DatabaseModule.Quotes(pStrTab)
        pRs = pConn.Execute(stSelectQuery)

        ' A State of zero means the recordset is closed. In that case no count was read and the
        ' function returns False.
        If pRs.state Then
            If pRs.fields("FldCount").Value = 0 Then
                pBool = False
            ElseIf pRs.fields("FldCount").Value > 0 Then
                pBool = True
            End If
            Call pRs.Close()
        End If
        pRs = Nothing
        Return pBool

    End Function

    ''' <summary>
    ''' Tests a column by running "Select field from table" on a new connection. Names are joined
    ''' into the SQL unquoted, so they must be valid as written, with brackets if they contain
    ''' spaces. The result starts as True and becomes False only when the connection fails to open
    ''' or the query raises the FIELD_NOT_EXIST error. Any other error still returns True.
    ''' </summary>
    Private Function CanQueryColumn(ByVal database As String, ByRef sTableName As String, ByRef sFieldName As String) As Boolean
        On Error GoTo ErrHandler
        Dim dbconn As Object = Nothing
        Dim rs As Object = Nothing

        CanQueryColumn = True

        If OpenDBConnectionEx(dbconn, database) = True Then
            Call OpenRecordsetEx(dbconn, rs, "Select " & sFieldName & " from " & sTableName)
        Else
            CanQueryColumn = False
        End If

        ' State is checked before Close because a recordset or connection that failed to open may
        ' exist but be closed.
        If Not rs Is Nothing Then
            If rs.State <> 0 Then
                Call rs.Close()
            End If
        End If
        If Not dbconn Is Nothing Then
            If dbconn.State <> 0 Then
                Call dbconn.Close()
            End If
        End If

        dbconn = Nothing
        rs = Nothing

        Exit Function

' On Error GoTo jumps here past the normal cleanup, so the close-and-release steps are repeated
' below for whichever objects were created before the error.
ErrHandler:

        Const FIELD_NOT_EXIST As Integer = -2147217904
        ' Only this one error code clears the result, so an unrelated failure, such as a missing
        ' table or a permission error, reports the column as queryable.
        If Err.Number = FIELD_NOT_EXIST Then
            CanQueryColumn = False
        End If

        If Not rs Is Nothing Then
            If rs.State <> 0 Then
                Call rs.Close()
            End If
            rs = Nothing
        End If

        If Not dbconn Is Nothing Then
            If dbconn.State <> 0 Then
                Call dbconn.Close()
            End If
            dbconn = Nothing
        End If
    End Function


End Class
