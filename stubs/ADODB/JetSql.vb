' Stand-in for the Microsoft Jet engine behind ADODB: turns the Jet SQL the product gives into
' SQLite SQL, converts values between Jet's types and what SQLite stores, raises ADO's errors,
' and adds the Jet functions (Now, UCase, LCase) that SQLite lacks.

Namespace ADODB

    Friend Module JetSql

        ' HRESULTs ADO reports for the cases the product tells apart.
        Friend Const E_FAIL As Integer = -2147467259
        Friend Const DB_E_PARAMNOTOPTIONAL As Integer = -2147217904
        Friend Const DB_E_NOTABLE As Integer = -2147217865
        Friend Const DB_E_ERRORSINCOMMAND As Integer = -2147217900
        Friend Const DB_E_ERRORSOCCURRED As Integer = -2147217887
        Friend Const AD_E_ITEMNOTFOUND As Integer = -2146825023     ' Err.Number 3265
        Friend Const AD_E_ILLEGALOPERATION As Integer = -2146825069 ' Err.Number 3219
        Friend Const AD_E_OBJECTCLOSED As Integer = -2146824584     ' Err.Number 3704
        Friend Const AD_E_NOCURRENTRECORD As Integer = -2146825267  ' Err.Number 3021
        Friend Const AD_E_NOTUPDATABLE As Integer = -2146825037     ' Err.Number 3251

        Friend Const DateFormat As String = "yyyy-MM-dd HH:mm:ss"

        Private ReadOnly Registered As Boolean = RegisterFunctions()

        Friend Function Fail(ByVal hresult As Integer, ByVal message As String) As COMException
            Return New COMException(message, hresult)
        End Function

        ''' <summary>
        ''' A member of an ADO/ADOX collection by name (in any case) or ordinal; a missing one raises
        ''' ADO's error 3265.
        ''' </summary>
        Friend Function FindItem(Of T)(ByVal items As IList(Of T), ByVal nameOfItem As Func(Of T, String), ByVal Index As Object) As T
            If TypeOf Index Is String Then
                For Each candidate As T In items
                    If String.Equals(nameOfItem(candidate), CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return candidate
                Next
            ElseIf Index IsNot Nothing AndAlso IsNumeric(Index) AndAlso CInt(Index) >= 0 AndAlso CInt(Index) < items.Count Then
                Return items(CInt(Index))
            End If
            Throw Fail(AD_E_ITEMNOTFOUND, "Item cannot be found in the collection corresponding to the requested name or ordinal.")
        End Function

        ''' <summary>Turns an SQLite failure into the error ADO over Jet gives for the same case.</summary>
        Friend Function FromSqlite(ByVal ex As Exception) As Exception
            If TypeOf ex Is COMException Then Return ex
            Dim msg As String = ex.Message
            Dim p As Integer = msg.IndexOf("no such column:", StringComparison.OrdinalIgnoreCase)
            If p >= 0 Then Return Fail(DB_E_PARAMNOTOPTIONAL, "No value given for one or more required parameters.")
            p = msg.IndexOf("no such table:", StringComparison.OrdinalIgnoreCase)
            If p >= 0 Then
                Dim name As String = msg.Substring(p + 14).Trim()
                Return Fail(DB_E_NOTABLE, "The Microsoft Jet database engine cannot find the input table or query '" & name & "'.  Make sure it exists and that its name is spelled correctly.")
            End If
            If msg.IndexOf("syntax error", StringComparison.OrdinalIgnoreCase) >= 0 Then Return Fail(DB_E_ERRORSINCOMMAND, "Syntax error in SQL statement. (" & msg.Replace("SQLite error", "").Replace(vbLf, " ").Trim() & ")")
            Return Fail(E_FAIL, msg.Replace("SQLite error", "").Replace(vbLf, " ").Trim())
        End Function

        ''' <summary>Reads "Key=Value;..." into a case-insensitive table; quoted values keep their ';'.</summary>
        Friend Function ParseConnectionString(ByVal text As String) As Dictionary(Of String, String)
            Dim result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            If String.IsNullOrEmpty(text) Then Return result
            Dim i As Integer = 0
            While i < text.Length
                Dim eq As Integer = text.IndexOf("="c, i)
                If eq < 0 Then
                    If text.Substring(i).Trim().Length > 0 Then result("") = text.Substring(i).Trim()
                    Exit While
                End If
                Dim key As String = text.Substring(i, eq - i).Trim()
                Dim j As Integer = eq + 1
                While j < text.Length AndAlso text(j) = " "c
                    j += 1
                End While
                Dim value As String
                If j < text.Length AndAlso (text(j) = "'"c OrElse text(j) = """"c) Then
                    Dim q As Char = text(j)
                    Dim k As Integer = text.IndexOf(q, j + 1)
                    If k < 0 Then k = text.Length
                    value = text.Substring(j + 1, k - j - 1)
                    i = text.IndexOf(";"c, Math.Min(k, text.Length))
                    If i < 0 Then i = text.Length Else i += 1
                Else
                    Dim k As Integer = text.IndexOf(";"c, j)
                    If k < 0 Then k = text.Length
                    value = text.Substring(j, k - j).Trim()
                    i = k + 1
                End If
                If key.Length > 0 Then result(key) = value
            End While
            Return result
        End Function

        ''' <summary>True for the providers that reach a SQL Server (sqloledb, SQLNCLI, MSOLEDBSQL, SQL Native Client).</summary>
        Friend Function IsSqlServerProvider(ByVal provider As String) As Boolean
            Dim p As String = If(provider, "").ToUpperInvariant()
            Return p.StartsWith("SQLOLEDB") OrElse p.StartsWith("SQLNCLI") OrElse p.StartsWith("MSOLEDBSQL") OrElse p.Contains("SQL SERVER") OrElse p.Contains("SQL NATIVE")
        End Function

        ''' <summary>The file or folder a path names, found whatever the case of its names, as Jet on Windows finds it; the path as given when there is none.</summary>
        Friend Function FindFile(ByVal path As String) As String
            If String.IsNullOrEmpty(path) OrElse IO.File.Exists(path) OrElse IO.Directory.Exists(path) Then Return path
            Dim dir As String = IO.Path.GetDirectoryName(path)
            If String.IsNullOrEmpty(dir) Then Return path
            dir = FindFile(dir)
            If IO.Directory.Exists(dir) Then
                For Each entry As String In IO.Directory.EnumerateFileSystemEntries(dir)
                    If String.Equals(IO.Path.GetFileName(entry), IO.Path.GetFileName(path), StringComparison.OrdinalIgnoreCase) Then Return entry
                Next
            End If
            Return path
        End Function

        Friend Function OpenFile(ByVal path As String) As SqliteConnection
            Dim b As New SqliteConnectionStringBuilder()
            b.DataSource = path
            b.Pooling = False
            Dim cn As New SqliteConnection(b.ConnectionString)
            cn.Open()
            Return cn
        End Function

        ' ----------------------------------------------------------------------------------
        ' SQL translation
        ' ----------------------------------------------------------------------------------

        ''' <summary>
        ''' Jet SQL to SQLite SQL: "strings" become 'strings', #dates# become ISO text, &amp;
        ''' becomes ||, True/False become -1/0, DISTINCTROW becomes DISTINCT, TOP n becomes LIMIT n,
        ''' and column types in CREATE/ALTER TABLE take the names this stand-in reads back.
        ''' Returns Nothing for statements SQLite need not run (ALTER COLUMN: SQLite keeps any size).
        ''' </summary>
        Friend Function Translate(ByVal sql As String) As String
            If sql Is Nothing Then Return Nothing
            Dim words As New List(Of String)
            Dim sb As New StringBuilder(sql.Length + 16)
            Dim ddl As Boolean = False
            ' In CREATE/ALTER TABLE: 1 = a column name comes next, 2 = its type comes next.
            Dim ddlState As Integer = 0
            Dim topCount As String = Nothing
            Dim i As Integer = 0
            Dim n As Integer = sql.Length
            Dim depth As Integer = 0
            While i < n
                Dim c As Char = sql(i)
                If c = "'"c Then
                    Dim j As Integer = i + 1
                    While j < n
                        If sql(j) = "'"c Then
                            If j + 1 < n AndAlso sql(j + 1) = "'"c Then
                                j += 2
                                Continue While
                            End If
                            Exit While
                        End If
                        j += 1
                    End While
                    sb.Append(sql, i, Math.Min(j, n - 1) - i + 1)
                    If j >= n Then sb.Append("'"c)
                    i = j + 1
                ElseIf c = """"c Then
                    Dim j As Integer = i + 1
                    Dim lit As New StringBuilder()
                    While j < n
                        If sql(j) = """"c Then
                            If j + 1 < n AndAlso sql(j + 1) = """"c Then
                                lit.Append(""""c)
                                j += 2
                                Continue While
                            End If
                            Exit While
                        End If
                        lit.Append(sql(j))
                        j += 1
                    End While
                    sb.Append("'"c).Append(lit.ToString().Replace("'", "''")).Append("'"c)
                    i = j + 1
                ElseIf c = "["c Then
                    Dim j As Integer = sql.IndexOf("]"c, i + 1)
                    If j < 0 Then j = n - 1
                    sb.Append(sql, i, j - i + 1)
                    i = j + 1
                    If ddlState = 1 Then ddlState = 2
                ElseIf c = "#"c Then
                    Dim j As Integer = sql.IndexOf("#"c, i + 1)
                    Dim d As Date
                    If j > i AndAlso j - i < 40 AndAlso TryJetDate(sql.Substring(i + 1, j - i - 1), d) Then
                        sb.Append("'"c).Append(d.ToString(DateFormat, CultureInfo.InvariantCulture)).Append("'"c)
                        i = j + 1
                    Else
                        sb.Append(c)
                        i += 1
                    End If
                ElseIf c = "*"c AndAlso words.Count = 1 AndAlso words(0) = "DELETE" Then
                    ' Jet's DELETE * FROM t is SQLite's DELETE FROM t.
                    i += 1
                ElseIf c = "&"c Then
                    sb.Append(" || ")
                    i += 1
                ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                    Dim j As Integer = i
                    While j < n AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "_"c)
                        j += 1
                    End While
                    Dim w As String = sql.Substring(i, j - i)
                    Dim u As String = w.ToUpperInvariant()
                    words.Add(u)
                    If words.Count = 2 AndAlso (words(0) = "CREATE" OrElse words(0) = "ALTER") AndAlso u = "TABLE" Then ddl = True
                    If ddl AndAlso words(0) = "ALTER" AndAlso words.Count >= 4 AndAlso words(words.Count - 2) = "ALTER" AndAlso u = "COLUMN" Then Return Nothing
                    If ddlState = 2 Then
                        ' A column type: copy any (size) before the collation Jet's text compare needs.
                        Dim suffix As String = ""
                        sb.Append(ColumnType(u, w, suffix))
                        Dim k As Integer = j
                        While k < n AndAlso Char.IsWhiteSpace(sql(k))
                            k += 1
                        End While
                        If k < n AndAlso sql(k) = "("c Then
                            Dim e As Integer = sql.IndexOf(")"c, k)
                            If e < 0 Then e = n - 1
                            sb.Append(sql, k, e - k + 1)
                            j = e + 1
                        End If
                        sb.Append(suffix)
                        ddlState = 0
                    ElseIf ddlState = 1 Then
                        sb.Append(w)
                        If u <> "COLUMN" Then ddlState = 2
                    ElseIf u = "TRUE" Then
                        sb.Append("-1")
                    ElseIf u = "FALSE" Then
                        sb.Append("0")
                    ElseIf u = "DISTINCTROW" Then
                        sb.Append("DISTINCT")
                    ElseIf u = "TOP" AndAlso depth = 0 AndAlso topCount Is Nothing AndAlso words.Count <= 3 AndAlso words(0) = "SELECT" Then
                        Dim k As Integer = j
                        While k < n AndAlso Char.IsWhiteSpace(sql(k))
                            k += 1
                        End While
                        Dim s As Integer = k
                        While k < n AndAlso Char.IsDigit(sql(k))
                            k += 1
                        End While
                        If k > s Then
                            topCount = sql.Substring(s, k - s)
                            j = k
                        Else
                            sb.Append(w)
                        End If
                    Else
                        sb.Append(w)
                        If ddl AndAlso words(0) = "ALTER" AndAlso u = "ADD" Then ddlState = 1
                    End If
                    i = j
                Else
                    If c = "("c Then
                        depth += 1
                        If ddl AndAlso words(0) = "CREATE" AndAlso depth = 1 Then ddlState = 1
                    ElseIf c = ")"c Then
                        depth -= 1
                    ElseIf c = ","c AndAlso ddl AndAlso depth = 1 AndAlso words(0) = "CREATE" Then
                        ddlState = 1
                    End If
                    sb.Append(c)
                    i += 1
                End If
            End While
            Dim result As String = sb.ToString()
            If topCount IsNot Nothing Then result = result.TrimEnd().TrimEnd(";"c) & " LIMIT " & topCount
            Return result
        End Function

        ''' <summary>Jet column type names to the declared types this stand-in stores and reads.</summary>
        Private Function ColumnType(ByVal upper As String, ByVal original As String, ByRef suffix As String) As String
            Select Case upper
                Case "MEMO", "NOTE", "LONGTEXT", "LONGCHAR", "NTEXT", "HYPERLINK"
                    suffix = " COLLATE NOCASE"
                    Return "LONGTEXT"
                Case "TEXT", "VARCHAR", "NVARCHAR", "CHAR", "NCHAR", "STRING", "ALPHANUMERIC", "CHARACTER"
                    suffix = " COLLATE NOCASE"
                    Return "TEXT"
                Case "DATETIME", "DATE", "TIME", "SMALLDATETIME", "TIMESTAMP"
                    Return "JETDATETIME"
                Case "YESNO", "BIT", "LOGICAL", "LOGICAL1", "BOOLEAN", "BOOL"
                    Return "JETYESNO"
                Case "CURRENCY", "MONEY"
                    Return "JETCURRENCY"
                Case "GUID", "UNIQUEIDENTIFIER"
                    Return "JETGUID"
                Case "COUNTER", "AUTOINCREMENT"
                    Return "INTEGER PRIMARY KEY AUTOINCREMENT"
                Case "NUMBER", "FLOAT", "DOUBLE"
                    Return "DOUBLE"
                Case "SINGLE", "REAL"
                    Return "SINGLEREAL"
                Case "LONG", "INTEGER", "INT"
                    Return "INTEGER"
                Case Else
                    Return original
            End Select
        End Function

        ''' <summary>Dates as Jet writes them between #: month/day/year, or ISO.</summary>
        Private Function TryJetDate(ByVal text As String, ByRef value As Date) As Boolean
            Dim t As String = text.Trim()
            If t.Length = 0 OrElse Not Char.IsDigit(t(0)) Then Return False
            Return Date.TryParse(t, CultureInfo.GetCultureInfo("en-US"), DateTimeStyles.AllowWhiteSpaces, value)
        End Function

        ' ----------------------------------------------------------------------------------
        ' Values
        ' ----------------------------------------------------------------------------------

        ''' <summary>The ADO DataTypeEnum value Jet reports for a declared column type.</summary>
        Friend Function AdoType(ByVal declared As String, ByVal sample As Object) As Integer
            Dim d As String = BaseType(declared)
            Select Case d
                Case "" : Return TypeFromValue(sample)
                Case "LONGTEXT" : Return 203
                Case "JETDATETIME" : Return 7
                Case "JETYESNO" : Return 11
                Case "JETCURRENCY" : Return 6
                Case "JETGUID" : Return 72
                Case "INTEGER", "LONG", "INT", "COUNTER", "AUTOINCREMENT" : Return 3
                Case "SHORT", "SMALLINT", "INT2" : Return 2
                Case "BYTE", "TINYINT" : Return 17
                Case "SINGLEREAL", "SINGLE" : Return 4
                Case "DOUBLE", "FLOAT", "NUMBER" : Return 5
                Case "DECIMAL", "NUMERIC" : Return 131
                Case "BINARY", "VARBINARY" : Return 128
                Case "LONGBINARY", "OLEOBJECT", "IMAGE", "BLOB", "GENERAL" : Return 205
                Case Else : Return 202
            End Select
        End Function

        Private Function TypeFromValue(ByVal v As Object) As Integer
            If TypeOf v Is Integer OrElse TypeOf v Is Long Then Return 3
            If TypeOf v Is Double Then Return 5
            If TypeOf v Is Date Then Return 7
            If TypeOf v Is Boolean Then Return 11
            If TypeOf v Is Byte() Then Return 205
            Return 202
        End Function

        Friend Function BaseType(ByVal declared As String) As String
            If String.IsNullOrEmpty(declared) Then Return ""
            Dim d As String = declared.Trim().ToUpperInvariant()
            Dim k As Integer = d.IndexOfAny(New Char() {"("c, " "c})
            If k >= 0 Then d = d.Substring(0, k)
            Return d
        End Function

        ''' <summary>A value as SQLite gave it, turned into the type Jet gives for the column.</summary>
        Friend Function FromStore(ByVal declared As String, ByVal raw As Object) As Object
            If raw Is Nothing OrElse TypeOf raw Is DBNull Then Return DBNull.Value
            Try
                Select Case BaseType(declared)
                    Case "JETDATETIME"
                        If TypeOf raw Is String Then
                            Dim d As Date
                            If Date.TryParseExact(CStr(raw), New String() {DateFormat, "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss"}, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
                            If Date.TryParse(CStr(raw), d) Then Return d
                            Return raw
                        End If
                        If TypeOf raw Is Date Then Return raw
                        Return Date.FromOADate(Convert.ToDouble(raw, CultureInfo.InvariantCulture))
                    Case "JETYESNO"
                        Return ToJetBool(raw) <> 0
                    Case "JETCURRENCY", "DECIMAL", "NUMERIC"
                        Return Convert.ToDecimal(raw, CultureInfo.InvariantCulture)
                    Case "INTEGER", "LONG", "INT", "COUNTER", "AUTOINCREMENT"
                        Return Convert.ToInt32(raw, CultureInfo.InvariantCulture)
                    Case "SHORT", "SMALLINT", "INT2"
                        Return Convert.ToInt16(raw, CultureInfo.InvariantCulture)
                    Case "BYTE", "TINYINT"
                        Return Convert.ToByte(raw, CultureInfo.InvariantCulture)
                    Case "SINGLEREAL", "SINGLE"
                        Return Convert.ToSingle(raw, CultureInfo.InvariantCulture)
                    Case "DOUBLE", "FLOAT", "NUMBER"
                        Return Convert.ToDouble(raw, CultureInfo.InvariantCulture)
                    Case "", "JETGUID", "LONGBINARY", "OLEOBJECT", "IMAGE", "BLOB", "GENERAL", "BINARY", "VARBINARY"
                        If TypeOf raw Is Long AndAlso CLng(raw) >= Integer.MinValue AndAlso CLng(raw) <= Integer.MaxValue Then Return CInt(raw)
                        Return raw
                    Case Else
                        If TypeOf raw Is Byte() Then Return raw
                        Return Convert.ToString(raw, CultureInfo.InvariantCulture)
                End Select
            Catch ex As FormatException
                Return raw
            Catch ex As InvalidCastException
                Return raw
            Catch ex As OverflowException
                Return raw
            End Try
        End Function

        ''' <summary>A value the product gives, turned into what SQLite stores for the column type.</summary>
        Friend Function ToStore(ByVal declared As String, ByVal value As Object) As Object
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return DBNull.Value
            Select Case BaseType(declared)
                Case "JETDATETIME"
                    If TypeOf value Is Date Then Return CDate(value).ToString(DateFormat, CultureInfo.InvariantCulture)
                    If TypeOf value Is String Then
                        Dim d As Date
                        If Date.TryParse(CStr(value), d) OrElse Date.TryParse(CStr(value), CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then
                            Return d.ToString(DateFormat, CultureInfo.InvariantCulture)
                        End If
                        Throw Fail(DB_E_ERRORSOCCURRED, "Multiple-step operation generated errors. Check each status value.")
                    End If
                    If IsNumeric(value) Then Return Date.FromOADate(Convert.ToDouble(value)).ToString(DateFormat, CultureInfo.InvariantCulture)
                    Return value
                Case "JETYESNO"
                    Return ToJetBool(value)
                Case "", "JETGUID", "LONGBINARY", "OLEOBJECT", "IMAGE", "BLOB", "GENERAL", "BINARY", "VARBINARY"
                    Return Plain(value)
                Case "INTEGER", "LONG", "INT", "COUNTER", "AUTOINCREMENT", "SHORT", "SMALLINT", "INT2", "BYTE", "TINYINT", _
                     "SINGLEREAL", "SINGLE", "DOUBLE", "FLOAT", "NUMBER", "JETCURRENCY", "DECIMAL", "NUMERIC"
                    If TypeOf value Is Boolean Then Return If(CBool(value), -1, 0)
                    If TypeOf value Is String Then
                        If CStr(value).Trim().Length = 0 Then Return DBNull.Value
                        If Not IsNumeric(value) Then Throw Fail(DB_E_ERRORSOCCURRED, "Multiple-step operation generated errors. Check each status value.")
                        Return CDbl(value)
                    End If
                    Return Plain(value)
                Case Else
                    If TypeOf value Is Byte() Then Return value
                    Return CStr(value)
            End Select
        End Function

        ''' <summary>Values bound without a column type (parameters): Jet's True is -1, dates are ISO text.</summary>
        Friend Function Plain(ByVal value As Object) As Object
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return DBNull.Value
            If TypeOf value Is Boolean Then Return If(CBool(value), -1, 0)
            If TypeOf value Is Date Then Return CDate(value).ToString(DateFormat, CultureInfo.InvariantCulture)
            If TypeOf value Is Char Then Return value.ToString()
            Return value
        End Function

        Private Function ToJetBool(ByVal v As Object) As Integer
            If TypeOf v Is Boolean Then Return If(CBool(v), -1, 0)
            If TypeOf v Is String Then
                Dim s As String = CStr(v).Trim()
                If String.Equals(s, "True", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(s, "Yes", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(s, "On", StringComparison.OrdinalIgnoreCase) Then Return -1
                If s.Length = 0 OrElse String.Equals(s, "False", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(s, "No", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(s, "Off", StringComparison.OrdinalIgnoreCase) Then Return 0
                If IsNumeric(s) Then Return If(CDbl(s) <> 0, -1, 0)
                Throw Fail(DB_E_ERRORSOCCURRED, "Multiple-step operation generated errors. Check each status value.")
            End If
            Return If(Convert.ToDouble(v, CultureInfo.InvariantCulture) <> 0, -1, 0)
        End Function

        ' ----------------------------------------------------------------------------------
        ' Jet functions SQLite lacks
        ' ----------------------------------------------------------------------------------

        Private Function RegisterFunctions() As Boolean
            SqliteFunction.RegisterFunction(GetType(JetNow))
            SqliteFunction.RegisterFunction(GetType(JetUCase))
            SqliteFunction.RegisterFunction(GetType(JetLCase))
            Return True
        End Function

        Friend Sub EnsureFunctions()
            If Not Registered Then RegisterFunctions()
        End Sub

    End Module

    <SqliteFunction(Name:="NOW", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Friend Class JetNow
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return Date.Now.ToString(JetSql.DateFormat, CultureInfo.InvariantCulture)
        End Function
    End Class

    <SqliteFunction(Name:="UCASE", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class JetUCase
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If args(0) Is Nothing OrElse TypeOf args(0) Is DBNull Then Return DBNull.Value
            Return Convert.ToString(args(0), CultureInfo.InvariantCulture).ToUpper()
        End Function
    End Class

    <SqliteFunction(Name:="LCASE", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class JetLCase
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If args(0) Is Nothing OrElse TypeOf args(0) Is DBNull Then Return DBNull.Value
            Return Convert.ToString(args(0), CultureInfo.InvariantCulture).ToLower()
        End Function
    End Class

End Namespace
