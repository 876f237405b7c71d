' Stand-in for ADODB.Connection (COM ProgId "ADODB.Connection"). A Jet connection string's Data
' Source names a file that is kept as a SQLite database (through Mono.Data.Sqlite); a SQL Server
' provider has no server here, so Open fails as ADO does when the server cannot be reached.

Namespace ADODB

    <ComVisible(True), ProgId("ADODB.Connection")>
    Public Class Connection

        Private mConnectionString As String = ""
        Private mProvider As String = "MSDASQL"
        Private mDb As SqliteConnection

        Public Property CursorLocation As Integer = 2

        Public Property ConnectionString As String
            Get
                Return mConnectionString
            End Get
            Set(ByVal value As String)
                If mDb IsNot Nothing Then Throw JetSql.Fail(JetSql.AD_E_ILLEGALOPERATION, "Operation is not allowed when the object is open.")
                mConnectionString = If(value, "")
                Dim keys = JetSql.ParseConnectionString(mConnectionString)
                If keys.ContainsKey("Provider") Then mProvider = keys("Provider")
            End Set
        End Property

        Public Property Provider As String
            Get
                Return mProvider
            End Get
            Set(ByVal value As String)
                If mDb IsNot Nothing Then Throw JetSql.Fail(JetSql.AD_E_ILLEGALOPERATION, "Operation is not allowed when the object is open.")
                mProvider = If(value, "")
            End Set
        End Property

        ''' <summary>adStateClosed (0) or adStateOpen (1).</summary>
        Public ReadOnly Property State As Integer
            Get
                Return If(mDb Is Nothing, 0, 1)
            End Get
        End Property

        ''' <summary>The SQLite database file behind an open connection.</summary>
        Friend ReadOnly Property Db As SqliteConnection
            Get
                If mDb Is Nothing Then Throw JetSql.Fail(JetSql.AD_E_OBJECTCLOSED, "Operation is not allowed when the object is closed.")
                Return mDb
            End Get
        End Property

        Public Sub Open(Optional ByVal ConnectionString As Object = Nothing, Optional ByVal UserID As Object = Nothing, Optional ByVal Password As Object = Nothing, Optional ByVal Options As Integer = -1)
            If mDb IsNot Nothing Then Throw JetSql.Fail(JetSql.AD_E_ILLEGALOPERATION, "Operation is not allowed when the object is open.")
            If ConnectionString IsNot Nothing AndAlso Not TypeOf ConnectionString Is Reflection.Missing AndAlso CStr(ConnectionString).Length > 0 Then
                Me.ConnectionString = CStr(ConnectionString)
            End If
            Dim keys = JetSql.ParseConnectionString(mConnectionString)
            If JetSql.IsSqlServerProvider(mProvider) Then
                Throw JetSql.Fail(JetSql.E_FAIL, "[DBNETLIB][ConnectionOpen (Connect()).]SQL Server does not exist or access denied.")
            End If
            Dim path As String = Nothing
            If Not keys.TryGetValue("Data Source", path) Then keys.TryGetValue("", path)
            If String.IsNullOrEmpty(path) Then
                Throw JetSql.Fail(JetSql.E_FAIL, "[Microsoft][ODBC Driver Manager] Data source name not found and no default driver specified")
            End If
            path = JetSql.FindFile(path)
            Dim ext As String = Nothing
            If keys.TryGetValue("Extended Properties", ext) AndAlso ext.Trim().StartsWith("text", StringComparison.OrdinalIgnoreCase) Then
                mDb = OpenTextFolder(path.TrimEnd("\"c, "/"c))
                Return
            End If
            If Not IO.File.Exists(path) Then
                Throw JetSql.Fail(JetSql.E_FAIL, "Could not find file '" & path & "'.")
            End If
            JetSql.EnsureFunctions()
            Dim cn As SqliteConnection = Nothing
            Try
                ' SQLite takes a file shorter than its 100-byte header for an empty database; Jet does not.
                If New IO.FileInfo(path).Length < 100 Then Throw New IO.InvalidDataException()
                cn = JetSql.OpenFile(path)
                Using check As SqliteCommand = cn.CreateCommand()
                    check.CommandText = "SELECT count(*) FROM sqlite_master"
                    check.ExecuteScalar()
                End Using
            Catch ex As Exception
                If cn IsNot Nothing Then cn.Dispose()
                Throw JetSql.Fail(JetSql.E_FAIL, "Unrecognized database format '" & path & "'.")
            End Try
            mDb = cn
        End Sub

        ' Jet's text driver (Extended Properties 'text;HDR=Yes'): Data Source is a folder and each *.csv or
        ' *.txt in it a table named by its file name. The first line gives the column names (a blank one is
        ' NoName, a repeated one takes a number); every value is text, an empty one Null.
        Private Shared Function OpenTextFolder(ByVal folder As String) As SqliteConnection
            If Not IO.Directory.Exists(folder) Then Throw JetSql.Fail(JetSql.E_FAIL, "'" & folder & "' is not a valid path.")
            JetSql.EnsureFunctions()
            Dim cn As SqliteConnection = JetSql.OpenFile(":memory:")
            Dim conn As New Connection() With {.mDb = cn}
            For Each file As String In IO.Directory.GetFiles(folder)
                Dim kind As String = IO.Path.GetExtension(file).ToLowerInvariant()
                If kind <> ".csv" AndAlso kind <> ".txt" Then Continue For
                Using reader As New Microsoft.VisualBasic.FileIO.TextFieldParser(file)
                    reader.SetDelimiters(",")
                    Dim names As New List(Of String)
                    For Each h As String In If(reader.ReadFields(), New String() {})
                        Dim name As String = If(h.Length = 0, "NoName", h)
                        Dim k As Integer = 0
                        While names.Exists(Function(x) String.Equals(x, name, StringComparison.OrdinalIgnoreCase))
                            k += 1
                            name = If(h.Length = 0, "NoName", h) & k
                        End While
                        names.Add(name)
                    Next
                    If names.Count = 0 Then Continue For
                    Dim table As String = "[" & IO.Path.GetFileName(file) & "]"
                    conn.NonQuery("CREATE TABLE " & table & " ([" & String.Join("] TEXT COLLATE NOCASE, [", names) & "] TEXT COLLATE NOCASE)", Nothing)
                    Dim insert As String = "INSERT INTO " & table & " VALUES (" & String.Join(", ", Enumerable.Repeat("?", names.Count)) & ")"
                    While Not reader.EndOfData
                        Dim fields As String() = reader.ReadFields()
                        Dim values(names.Count - 1) As Object
                        For i As Integer = 0 To names.Count - 1
                            values(i) = If(i < fields.Length AndAlso fields(i).Length > 0, fields(i), CObj(DBNull.Value))
                        Next
                        conn.NonQuery(insert, values)
                    End While
                End Using
            Next
            Return cn
        End Function

        Public Sub Close()
            If mDb Is Nothing Then Throw JetSql.Fail(JetSql.AD_E_OBJECTCLOSED, "Operation is not allowed when the object is closed.")
            mDb.Dispose()
            mDb = Nothing
        End Sub

        ''' <summary>
        ''' Runs a statement. Row-returning statements give an open, forward-only, read-only
        ''' Recordset; others give a closed one. RecordsAffected receives the changed row count.
        ''' Options adExecuteNoRecords (128) gives Nothing.
        ''' </summary>
        Public Function Execute(ByVal CommandText As String, Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
            Return Run(CommandText, Nothing, RecordsAffected, Options)
        End Function

        Friend Function Run(ByVal commandText As String, ByVal parameters As IList(Of Object), ByRef recordsAffected As Object, ByVal options As Integer) As Recordset
            Dim sql As String = JetSql.Translate(commandText)
            Dim rs As New Recordset()
            rs.CursorLocation = CursorLocation
            Dim into As Match = SelectInto.Match(If(sql, ""))
            If sql Is Nothing Then
                recordsAffected = 0
            ElseIf into.Success Then
                recordsAffected = RunSelectInto(into, parameters)
            ElseIf Recordset.ReturnsRows(sql) Then
                rs.Load(Me, commandText, 0, 1, parameters)
                recordsAffected = -1
            Else
                recordsAffected = NonQuery(sql, parameters)
            End If
            If options <> -1 AndAlso (options And 128) <> 0 Then Return Nothing
            Return rs
        End Function

        ' Jet's SELECT ... INTO target [IN 'file'] FROM ...: makes the table (in the other file with IN) and fills it.
        Private Shared ReadOnly SelectInto As New Regex( _
            "^\s*SELECT\s+(?<cols>.+?)\s+INTO\s+(?<target>\[[^\]]+\]|[A-Za-z_]\w*)(?:\s+IN\s+'(?<file>(?:[^']|'')*)')?\s+(?<rest>FROM\b.*)$", _
            RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        Private Function RunSelectInto(ByVal m As Match, ByVal parameters As IList(Of Object)) As Integer
            Dim source As String = "SELECT " & m.Groups("cols").Value & " " & m.Groups("rest").Value
            Dim target As String = m.Groups("target").Value
            Dim file As String = JetSql.FindFile(m.Groups("file").Value.Replace("''", "'"))
            If file.Length > 0 Then
                If Not IO.File.Exists(file) Then Throw JetSql.Fail(JetSql.E_FAIL, "Could not find file '" & file & "'.")
                NonQuery("ATTACH DATABASE ? AS jetin", New Object() {file})
                target = "jetin." & target
            End If
            Try
                Dim defs As New List(Of String)
                Try
                    Using cmd As SqliteCommand = NewCommand(source, parameters)
                        Using r As SqliteDataReader = cmd.ExecuteReader()
                            For i As Integer = 0 To r.FieldCount - 1
                                Dim declared As String = r.GetDataTypeName(i)
                                Dim baseType As String = JetSql.BaseType(declared)
                                Dim collate As String = If(baseType = "TEXT" OrElse baseType = "LONGTEXT", " COLLATE NOCASE", "")
                                defs.Add("[" & r.GetName(i) & "] " & declared & collate)
                            Next
                        End Using
                    End Using
                Catch ex As SqliteException
                    Throw JetSql.FromSqlite(ex)
                End Try
                NonQuery("CREATE TABLE " & target & " (" & String.Join(", ", defs) & ")", Nothing)
                Return NonQuery("INSERT INTO " & target & " " & source, parameters)
            Finally
                If file.Length > 0 Then NonQuery("DETACH DATABASE jetin", Nothing)
            End Try
        End Function

        ''' <summary>adSchemaTables (20): TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, TABLE_TYPE, DESCRIPTION.</summary>
        Public Function OpenSchema(ByVal Schema As Integer, Optional ByVal Restrictions As Object = Nothing, Optional ByVal SchemaID As Object = Nothing) As Recordset
            If Schema <> 20 Then Throw JetSql.Fail(-2146825037, "Object or provider is not capable of performing requested operation.")
            Dim rs As New Recordset()
            rs.CursorLocation = CursorLocation
            rs.Load(Me, "SELECT NULL AS TABLE_CATALOG, NULL AS TABLE_SCHEMA, name AS TABLE_NAME, " & _
                "CASE WHEN type = 'view' THEN 'VIEW' WHEN name LIKE 'sqlite!_%' ESCAPE '!' THEN 'SYSTEM TABLE' ELSE 'TABLE' END AS TABLE_TYPE, " & _
                "NULL AS DESCRIPTION FROM sqlite_master WHERE type IN ('table', 'view') ORDER BY TABLE_TYPE, TABLE_NAME", 0, 1, Nothing)
            Return rs
        End Function

        Friend Function NonQuery(ByVal sql As String, ByVal parameters As IList(Of Object)) As Integer
            Try
                Using cmd As SqliteCommand = NewCommand(sql, parameters)
                    Return cmd.ExecuteNonQuery()
                End Using
            Catch ex As SqliteException
                Throw JetSql.FromSqlite(ex)
            End Try
        End Function

        Friend Function NewCommand(ByVal sql As String, ByVal parameters As IList(Of Object)) As SqliteCommand
            Dim cmd As SqliteCommand = Db.CreateCommand()
            cmd.CommandText = sql
            If parameters IsNot Nothing Then
                For Each p As Object In parameters
                    cmd.Parameters.Add(New SqliteParameter() With {.Value = JetSql.Plain(p)})
                Next
            End If
            Return cmd
        End Function

    End Class

End Namespace
